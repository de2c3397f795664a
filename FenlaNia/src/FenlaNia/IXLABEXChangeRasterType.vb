' Defines a geoprocessing tool that copies an input raster into a new raster dataset at a chosen
' cell depth and then builds pyramids on the result. ParameterInfo declares three parameters in a
' fixed order: input raster, output raster, and a value-type string. Validate and Execute both
' read these by index 0, 1 and 2. Validate runs the standard checks, then reads the input raster's
' extent and spatial reference and copies them onto a single-band description of the output.
' Execute resolves each parameter, handles overwrite and licensing, calls
' ModuleFlags.ETG_ChangeRasterType, and reports every failure through the IGPMessages object
' instead of throwing.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Implementing IGPToolBackground as well as IGPFunction lets the host ask whether the tool may run
''' in background processing.
''' </summary>
Public Class IXLABEXChangeRasterType
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Parameter definitions cached on the first Validate call; ParameterInfo and Execute declare
    ''' locals of the same name, so they never touch this field.
    ''' </summary>
    Private pArgArray As IArray
    ''' <summary>
    ''' Scratch value shared by Validate and Execute and overwritten for each parameter, so it
    ''' carries no meaning from one call to the next.
    ''' </summary>
    Private pGPValue As IGPValue
    ''' <summary>
    ''' Single utilities object used to unpack and pack values, test existence, open datasets and
    ''' delete outputs.
    ''' </summary>
    Private gp As GPUtilities = New GPUtilitiesClass

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The setter discards whatever is assigned, so the answer always comes from this
            ' helper.
            Return ArcGisHelpers.ETWYesNo()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Change the Raster Cell Depth"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Return NameFactory.ET_GetFullName(7)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 520
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' Chr(92) is a backslash, so the help file is expected in the application's own
            ' directory.
            Return My.Application.Info.DirectoryPath & Chr(92) & "FenlaNiaHelp.chm"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "ETS_Convert_to_Raster.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return "ETS_ChangeRasterType"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' This check runs when the tool is listed; Execute checks again against the user license
        ' before doing any work.
        Return LookupTables2.ETSisExtensionAuthorized()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            ' Any exception while building the definitions returns Nothing rather than a partly
            ' filled array.
            Try
                'Create the Arg Array to hold the parameters
                Dim pArgArray As IArray = New ArrayClass

                'Define the parameters
                'Parameter 1 (0) - Raster to convert
                Dim pParam As IGPParameterEdit = New GPParameterClass
                pParam.DataType = New DERasterDatasetType
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input Raster"
                pParam.Enabled = True
                pParam.Name = "Input_Raster"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                pArgArray.Add(pParam)

                'Parameter 2 (1) - Output Raster 
                pParam = New GPParameterClass
                pParam.DataType = New DERasterDatasetType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "Output Raster"
                pParam.Enabled = True
                pParam.Name = "Output_Raster"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                pArgArray.Add(pParam)

                'Parameter 4 (2) - Raster Values Type
                pParam = New GPParameterClass
                pParam.DataType = New GPStringType
                pParam.Value = New GPString
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Raster Values Type"
                pParam.Enabled = True
                pParam.Name = "Raster_Values_Type"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                'Define the domain for parameter 4 (2)
                Dim pDomain As IGPCodedValueDomain = New GPCodedValueDomainClass
                ' The domain limits the choice to these five codes, and the chosen text reaches
                ' ETG_ChangeRasterType unchanged as strType.
                pDomain.AddStringCode("1_Bit", "1_Bit")
                pDomain.AddStringCode("4_Bit", "4_Bit")
                pDomain.AddStringCode("8_Bit_Unsigned", "8_Bit_Unsigned")
                pDomain.AddStringCode("8_Bit_Signed", "8_Bit_Signed")
                pDomain.AddStringCode("16_Bit_Unsigned", "16_Bit_Unsigned")
                pParam.Domain = pDomain

                'Add it to the argument array
                pArgArray.Add(pParam)

                ' The order of Add calls fixes the indexes 0, 1 and 2 that Validate and Execute
                ' rely on.
                Return pArgArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate

        Dim pParameter As IGPParameter
        Dim pParamValue As IGPParameter
        Dim ptr As IGPMessage
        Dim pGeoDS As IGeoDataset
        Dim pDEGeo As IDEGeoDataset
        Dim pClone As IClone
        Dim pDE As IDataElement
        Dim pDERaster As IDERasterDataset
        Dim pNewValue As IGPValue
        Dim sGeoEventUID As String
        Dim pFClass As IFeatureClass = Nothing

        Dim pGPmsgs As IGPMessages = New GPMessagesClass
        Dim pRaster As IRaster = Nothing
        Dim pRasterDS As IRasterDataset2 = Nothing
        Dim pDS As IDataset = Nothing
        Dim pEnv As IEnvelope = Nothing
        Dim pLayer As IRasterLayer = Nothing
        Dim pSR As ISpatialReference = Nothing
        Dim PixType As Short
        Dim sInputName As String = String.Empty

        Try
            'Use the InternalValidate from IGPUtilities to set the initial parameter messages. 
            If pArgArray Is Nothing Then pArgArray = IGPFunction_ParameterInfo
            ' InternalValidate returns one message per parameter in the same order as pArgArray,
            ' so GetMessage(x) and ReplaceError(x, ...) refer to the parameter at index x.
            pGPmsgs = gp.InternalValidate(pArgArray, paramvalues, updateValues, True, envMgr)

            ' The loop depends on index 0 being handled before index 1, because pEnv and pSR set
            ' for the input are written onto the output; if the input is empty they stay Nothing.
            For x As Integer = 0 To pArgArray.Count - 1
                pParameter = pArgArray.Element(x)
                pParamValue = paramvalues.Element(x)

                'update parameter that has an update value.  
                pGPValue = gp.UnpackGPValue(pParamValue)

                'Get the gp message for this parameter
                ptr = pGPmsgs.GetMessage(x)

                ' Empty values are skipped, which leaves whatever message InternalValidate gave
                ' that parameter.
                If Not pGPValue.IsEmpty Then
                    'First parameter to check is the Raster to be converted (1)
                    If x = 0 Then
                        sInputName = pGPValue.GetAsText
                        If gp.Exists(pGPValue) Then
                            'Ensure that there are no dots in the path name
                            If sInputName.Contains(".") Then
                                sInputName = WorkspaceTypeResolver.ET_RemoveDots(sInputName)
                                ' The value is rewritten with the helper's result, and ptr takes
                                ' the message returned by SetAsText.
                                ptr = pGPValue.SetAsText(sInputName)
                            End If
                            'It exists so open the data set.
                            Select Case pGPValue.DataType.Name
                                Case cDERasterLayer
                                    pLayer = gp.OpenDataset(pGPValue)
                                    pRaster = RasterOperations.ETG_OpenRasterFromLayer(pLayer)
                                Case cDERasterDataset
                                    pRasterDS = gp.OpenDataset(pGPValue)
                                    pRaster = pRasterDS.CreateFullRaster
                            End Select
                            'Check out the extent , spatial reference and depth of the first raster
                            pGeoDS = pRaster
                            pEnv = pGeoDS.Extent
                            pSR = pGeoDS.SpatialReference
                            'Check the Raster Depth
                            sGeoEventUID = RasterOperations.ETG_GetPixelType(pRaster, PixType)
                            ' Only a pixel type code of 99 turns this parameter's message into a
                            ' severity 2 error; every other code passes.
                            Select Case PixType
                                Case 99
                                    pGPmsgs.ReplaceError(x, 2, pParameter.Name & " - Raster must be 8_Bit_Unsigned type.")
                            End Select
                        Else
                            ' When the input does not exist yet, for example when an earlier model
                            ' step will produce it, extent and spatial reference come from its
                            ' data element description.
                            pDEGeo = pGPValue
                            pEnv = pDEGeo.Extent
                            pSR = pDEGeo.SpatialReference
                        End If
                    ElseIf x = 1 Then
                        'This is the output raster dataset that is to be created 
                        Dim sRName As String = String.Empty
                        Dim sRType As String = String.Empty
                        Dim sErr As String = String.Empty
                        Dim bSendErrMsg As Boolean = False
                        Dim pName As String = pGPValue.GetAsText

                        'Remove any dots from the path name
                        If pName.Contains(".") Then
                            pName = WorkspaceTypeResolver.ET_RemoveDots(pName)
                            pGPValue.SetAsText(pName)
                        End If
                        Dim bBld As Boolean = True
                        ' The name check returns a status string and sets the sRName, sRType,
                        ' sErr, bSendErrMsg and bBld arguments it is given.
                        sGeoEventUID = TempRasterManager.ETG_IsValidRasterName(pName, sRName, sRType, sErr, bSendErrMsg, bBld)
                        ' When the status differs from the resource string: if bSendErrMsg is True
                        ' and bBld is False, a corrected-directory error is posted; if bSendErrMsg
                        ' is False, the status text itself is posted. Either way Exit For leaves
                        ' the output value unpacked. If both flags are True, the code falls
                        ' through with no message.
                        If sGeoEventUID <> EmbeddedResources.GetString(51280) Then
                            If bSendErrMsg = True Then
                                If bBld = False Then
                                    'The path was corrected to be able to build this name so let the
                                    'user know.
                                    pGPmsgs.ReplaceError(x, 2, pParameter.DisplayName & " - Bad Directory Syntax Had To Be Corrected.")
                                    Exit For
                                End If
                            Else
                                pGPmsgs.ReplaceError(x, 2, pParameter.DisplayName & sGeoEventUID)
                                Exit For
                            End If
                        End If
                        ' The value is cloned so a new data element is packed. It carries the
                        ' input's extent and spatial reference and one band, so later model tools
                        ' can read the output's shape before it exists.
                        pClone = pGPValue
                        pDEGeo = pClone.Clone
                        pDEGeo.Extent = pEnv
                        pDEGeo.SpatialReference = pSR
                        pDERaster = pDEGeo
                        pDERaster.BandCount = 1
                        pDE = pDERaster
                        pNewValue = pDE
                        ' Packing writes the described output back into paramvalues, the array the
                        ' host passed in.
                        gp.PackGPValue(pNewValue, pParamValue)
                    End If
                End If
            Next x

            Return pGPmsgs
        Catch
            ' Err.Description comes from the VB Err object and holds the text of the exception
            ' that reached this Catch.
            pGPmsgs.AddError(2, "Error in Validate Sub: " & Err.Description & ".")
            Return pGPmsgs
        End Try
    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Dim pFClass As IFeatureClass = Nothing
        Dim pTin As ITin
        Dim pOutRasterDS As IRasterDataset2
        Dim pParameter As IGPParameter
        Dim pBuildPyramids As IRasterPyramid2
        Dim pBuildPyramids2 As IRasterPyramid
        Dim pLayer As IRasterLayer = Nothing
        Dim pRasterDStemp As IRasterDataset2 = Nothing

        pTin = Nothing
        Try
            'Capture the input raster dataset
            Dim pArgArray As IArray = paramvalues
            ArcGisHelpers.ETWSetAnswerStatus()
            pParameter = pArgArray.Element(0)
            pGPValue = pParameter.Value
            If TypeOf pGPValue Is IGPVariable Then
                'Need to get the values from the variable that comes into being during 
                'for build tool or for each functionality  
                pGPValue = gp.UnpackGPValue(pGPValue)
            End If
            ' Both accepted input types end as an IRasterDataset2. Any other type stops with an
            ' error before the output is touched.
            Select Case pGPValue.DataType.Name
                Case cDERasterLayer
                    pLayer = gp.OpenDataset(pGPValue)
                    pRasterDStemp = RasterOperations.ETG_RasterDatasetFromLayer(pLayer)
                Case cDERasterDataset
                    pRasterDStemp = gp.OpenDataset(pGPValue)
                Case Else
                    message.AddError(2, pParameter.Name & " - Incorrect Input Type.")
                    Exit Sub
            End Select

            'Capture the output raster and test whether it already exists
            pParameter = pArgArray.Element(1)
            pGPValue = pParameter.Value
            If TypeOf pGPValue Is IGPVariable Then
                'Need to get the values from the variable that comes into being during 
                'for build tool or for each functionality  
                pGPValue = gp.UnpackGPValue(pGPValue)
            End If

            Dim sOutRasterDS As String = pGPValue.GetAsText
            Dim pGPenv As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)
            ' Overwrite follows the geoprocessor's OverwriteOutput setting. An existing output is
            ' deleted before the new one is created, so a failure after this point leaves no
            ' output at that path.
            If gp.Exists(pGPValue) = True Then
                If pGPenv.OverwriteOutput = True Then
                    message.AddWarning(sOutRasterDS & " - Overwriting This Output Dataset.")
                    gp.Delete(pGPValue)
                Else
                    message.AddError(2, sOutRasterDS & " - This Output Dataset Already Exists. Use overwrite to replace it.")
                    Exit Sub
                End If
            End If

            'Get the parameter value for the Raster Type String and determine what raster type to write this out to disk at.
            pParameter = pArgArray.Element(2)
            pGPValue = pParameter.Value
            If TypeOf pGPValue Is IGPVariable Then
                'Need to get the values from the variable that comes into being during 
                'for build tool or for each functionality  
                pGPValue = gp.UnpackGPValue(pGPValue)
            End If
            ' The text is one of the five domain codes, for example "8_Bit_Unsigned".
            Dim strType As String = pGPValue.GetAsText

            'Test to ensure a license is available
            If Not LookupTables2.ETSisExtensionAuthorized(LookupTables2.UserLicense()) Then
                Dim didRNA As Boolean
                didRNA = ArcGisHelpers.ReportLicenseUnavailable(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            'Create the output raster
            Dim strErrorMessage As String = EmbeddedResources.GetString(50592)
            LogFile.ET_WriteLogEntry("Build Pyramids", IGPFunction_DisplayName, True)
            pOutRasterDS = ModuleFlags.ETG_ChangeRasterType(pRasterDStemp, sOutRasterDS, strType, strErrorMessage)
            ' Nothing signals failure. An error is added, and a log entry is written with the
            ' version string joined by Chr(59) and Chr(32), that is "; ", to strErrorMessage.
            If pOutRasterDS Is Nothing Then
                message.AddError(2, "Unable to create output TIN. " & IGPFunction_DisplayName)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & Chr(59) & Chr(32) & strErrorMessage, IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry("", EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            'Build pyramids for the output raster
            If Left(ArcGisHelpers.ETG_GetConfig(), 2) = "v2" Then
                pBuildPyramids = CType(pOutRasterDS, IRasterPyramid2)
                If pBuildPyramids.Present = False Then
                    pBuildPyramids.Create()
                End If
            Else
                pBuildPyramids2 = CType(pOutRasterDS, IRasterPyramid)
                If pBuildPyramids2.Present = False Then
                    pBuildPyramids2.Create()
                End If
            End If

            LogFile.ET_WriteLogEntry("Completed Processing", IGPFunction_DisplayName, True)
            LogFile.ET_WriteLogEntry("", EmbeddedResources.GetString(3394), False)
        Catch
            ' Any exception from the steps above becomes a severity 2 error prefixed with the
            ' tool's display name.
            message.AddError(2, IGPFunction_DisplayName & " - " & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Shared factory that hands out a new instance typed as IGPFunction, so callers need not
    ''' reference the class directly.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXChangeRasterType()
    End Function
End Class
End Namespace
