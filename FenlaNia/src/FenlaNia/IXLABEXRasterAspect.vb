' Wraps a raster aspect calculation as an ArcGIS geoprocessing tool with one input elevation
' raster (a layer or a dataset) and one output raster. ParameterInfo builds the two parameter
' definitions. Validate runs them through GPUtilities. It then checks the input's pixel type and
' copies the input's extent and spatial reference onto a single-band output data element. Execute
' unpacks the same two values, handles an existing output, and checks licensing. It then calls
' ModuleFlags.ETG_Raster_Aspect and builds pyramids on the result. Validate and Execute share the
' GPUtilities instance and the z_ValuePackaged scratch field.
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster

Imports VB = Microsoft.VisualBasic
Imports FenlaNia
Imports ETClasses
Imports ETESRI
Imports ETErrorHandler
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXRasterAspect
    Implements IGPFunction, IGPToolBackground
    ''' <summary>
    ''' Scratch slot for the unpacked value currently being handled; Validate and Execute both
    ''' overwrite it per parameter, so nothing read from it survives between calls.
    ''' </summary>
    Dim z_ValuePackaged As IGPValue
    ''' <summary>
    ''' Parameter definitions, filled lazily on the first Validate call and indexed in step with the
    ''' paramvalues array passed in.
    ''' </summary>
    Dim z_ParamRecordSet As IArray
    ''' <summary>
    ''' Created once per tool instance and used by Validate and Execute for unpacking, existence
    ''' checks, opening, deleting and packing values.
    ''' </summary>
    Dim z_GPUtilities As IGPUtilities

    Public Sub New()
        z_GPUtilities = New GPUtilitiesClass
    End Sub
    ''' <summary>
    ''' The getter defers to ArcGisHelpers; the setter discards the assigned value, so the framework
    ''' cannot change this setting.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.GetRunInBackground()
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Aspect"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.ET_FunctionName(50), IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 700
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return MyServicesModule.Application.Info.DirectoryPath & "\Help\ETGeoWizards_Help.chm"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "ETSRaster_Aspect.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return "ETSRasterAspect"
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
        Return LookupTables2.ETSLicense()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim pOutArray As IArray
                ' Element order here fixes the indexes used elsewhere: 0 is the input elevation
                ' raster and 1 is the output raster.
                pOutArray = New ESRI.ArcGIS.esriSystem.Array
                Dim pParam As IGPParameterEdit
                '0
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameter
                pParam.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerType
                pParam.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input Elevation Raster"
                pParam.Enabled = True
                pParam.Name = "in_elevation_raster"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pOutArray.Add(pParam)

                '1
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameter
                pParam.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                pParam.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "Output Flow Direction Raster"
                pParam.Enabled = True
                pParam.Name = "out_aspect_raster"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pOutArray.Add(pParam)

                Return pOutArray
            Catch
                Return Nothing

            End Try
        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim pPointType As Short
        Dim i As Integer
        Dim pDEGeoDataset As IDEGeoDataset
        Dim pDataset As IDataset
        Dim pEnvelope As IEnvelope
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pGeoDataset As IGeoDataset
        Dim pSRF As ISpatialReference
        Dim pMessage As IGPMessage
        Dim pMessages As IGPMessages = New GPMessages
        Dim pParamRecord As IGPParameter
        Dim pParamValue As IGPParameter
        Dim pRaster As IRaster
        Dim pRasterDataset As IRasterDataset2
        Dim pLayer2D As IRasterLayer
        Dim pProjectionDefRaster As String = String.Empty
        pRasterDataset = Nothing
        pLayer2D = Nothing
        pRaster = Nothing
        pDataset = Nothing
        pEnvelope = Nothing
        pSRF = Nothing
        Dim strValidPixel As String
        Try
            ' The parameter definitions are built once and reused on later Validate calls.
            If z_ParamRecordSet Is Nothing Then
                z_ParamRecordSet = IGPFunction_ParameterInfo
            End If
            ' InternalValidate yields one message per parameter, so the loop below can address
            ' each one by the same index i through GetMessage and ReplaceError.
            pMessages = z_GPUtilities.InternalValidate(z_ParamRecordSet, paramvalues, updateValues, True, envMgr)

            For i = 0 To z_ParamRecordSet.Count - 1
                pParamRecord = z_ParamRecordSet.Element(i)
                pParamValue = paramvalues.Element(i)
                z_ValuePackaged = z_GPUtilities.UnpackGPValue(pParamValue)
                pMessage = pMessages.GetMessage(i)

                ' An empty value gets no checks; if the input is empty, pEnvelope and pSRF stay
                ' Nothing and are copied that way onto the output.
                If z_ValuePackaged.IsEmpty = True Then
                ElseIf i = 0 Then
                    'Checks to see if the dataset is there
                    Dim pInField As String = z_ValuePackaged.GetAsText

                    '1) First, checks to make sure that if a raster is being used that it has 32 bit pixel values
                    If z_GPUtilities.Exists(z_ValuePackaged) Then
                        ' A path containing "$" is scrubbed and written back into the value before
                        ' the dataset is opened; the message returned by SetAsText is not
                        ' inspected.
                        If pInField.Contains("$") Then
                            pInField = WorkspaceTypeResolver.ET_cString_Scrub(pInField)
                            Dim pGPMessage As IGPMessage = z_ValuePackaged.SetAsText(pInField)
                        End If
                        ' The branch follows the unpacked value's own type name: a layer goes
                        ' through a helper to reach its raster, and a dataset supplies its full
                        ' raster directly.
                        Select Case z_ValuePackaged.DataType.Name
                            Case "GPRasterLayerType"
                                pLayer2D = z_GPUtilities.OpenDataset(z_ValuePackaged)
                                pRaster = RasterOperations.ETG_OpenRasterFromLayer(pLayer2D)
                            Case "DERasterDatasetType"
                                pRasterDataset = z_GPUtilities.OpenDataset(z_ValuePackaged)
                                pRaster = pRasterDataset.CreateFullRaster()
                            Case Else
                                pMessages.ReplaceError(i, 2, pParamRecord.Name & " is not a Raster")
                                ' Skips the extent and pixel checks for this parameter, so the
                                ' output later receives whatever extent and spatial reference were
                                ' set before.
                                Continue For
                        End Select
                        pGeoDataset = pRaster
                        pEnvelope = pGeoDataset.Extent
                        pSRF = pGeoDataset.SpatialReference
                        strValidPixel = RasterOperations.ETG_GetPixelType(pRaster, pPointType)
                        ' The pixel type code comes back through pPointType; for example, a code
                        ' of 9 or 99 is rejected, while 10 passes.
                        If (pPointType <= 9) Or (pPointType = 99) Then
                            pMessages.ReplaceError(i, 2, pParamRecord.Name & " must be a Raster with 32 bit pixel values.")
                        End If
                    Else
                        ' When the input does not exist yet, extent and spatial reference are
                        ' taken from the data element itself rather than from an opened raster.
                        pDEGeoDataset = z_ValuePackaged
                        pEnvelope = pDEGeoDataset.Extent
                        pSRF = pDEGeoDataset.SpatialReference
                    End If
                ElseIf i = 1 Then
                    Dim strOutRaster As String = String.Empty
                    Dim strOutDirectory As String = String.Empty
                    Dim strOutRasterName As String = String.Empty
                    Dim blnWorkspaceRasterName As Boolean = False
                    Dim strOutRasterValue As String = z_ValuePackaged.GetAsText

                    If strOutRasterValue.Contains("$") Then
                        strOutRasterValue = WorkspaceTypeResolver.ET_cString_Scrub(strOutRasterValue)
                        Dim pGPMessage As IGPMessage = z_ValuePackaged.SetAsText(strOutRasterValue)
                    End If
                    Dim blnPathIsValid As Boolean = True
                    Dim strReplaceError As String = TempRasterManager.ETG_IsValidRasterName(strOutRasterValue, strOutDirectory, strOutRasterName, strOutRaster, blnWorkspaceRasterName, blnPathIsValid)

                    ' The helper returns ETG_VALID_RASTER when the name is valid; otherwise
                    ' it returns error text, which is appended to the display name. A workspace
                    ' raster name with a valid path is not flagged here, so it still falls through
                    ' to packing the output.
                    If (strReplaceError <> ETG_VALID_RASTER) Then
                        If (blnWorkspaceRasterName) Then
                            If (blnPathIsValid = False) Then
                                pMessages.ReplaceError(i, 2, pParamRecord.DisplayName & " invalid raster name.")
                                ' Leaving the loop here also skips packing, so an invalid output
                                ' name leaves the parameter value unchanged.
                                Exit For
                            End If
                        Else
                            pMessages.ReplaceError(i, 2, pParamRecord.DisplayName & strReplaceError)
                            Exit For
                        End If
                    End If
                    'Everything is good, so pack the output value.
                    Dim pReplacePointValue As IClone = z_ValuePackaged
                    pDEGeoDataset = pReplacePointValue.Clone
                    pDEGeoDataset.Extent = pEnvelope
                    pDEGeoDataset.SpatialReference = pSRF
                    Dim pDERasterDataset As IDERasterDataset = pDEGeoDataset
                    ' The element is declared as a one-band raster, so tools downstream in a model
                    ' see a single-band output before Execute runs.
                    pDERasterDataset.BandCount = 1
                    Dim pDataElement As IDataElement = pDERasterDataset
                    Dim pOutValue As IGPValue = pDataElement
                    z_GPUtilities.PackGPValue(pOutValue, pParamValue)
                End If
            Next
            Return pMessages

        Catch
            ' The error is appended to whatever per-parameter messages were already gathered, and
            ' that whole collection is returned.
            pMessages.AddError(2, "Error in Validate function:" & Err.Description & ".")
            Return pMessages
        End Try

    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        'This stuff is pretty standard.
        Dim pRasterAspectDataset As IRasterDataset2
        Dim pParam As IGPParameter
        Dim pRasterDataset As IRasterDataset2
        Dim pLayer2D As IRasterLayer = Nothing
        pRasterDataset = Nothing

        Try
            ' This local hides the field, so Execute reads the caller's values rather than the
            ' cached definitions; indexes 0 and 1 still follow ParameterInfo's order.
            Dim z_ParamRecordSet As IArray = paramvalues

            '***Begin Standard Routines
            ArcGisHelpers.ET_RunAsBackGround()
            '***End Standard Routines

            pParam = z_ParamRecordSet.Element(0)
            z_ValuePackaged = pParam.Value
            ' Values supplied as variables, for example from a model, are unpacked first so
            ' DataType.Name reflects the real raster type.
            If TypeOf z_ValuePackaged Is IGPVariable Then
                z_ValuePackaged = z_GPUtilities.UnpackGPValue(z_ValuePackaged)
            End If
            Select Case z_ValuePackaged.DataType.Name
                Case "GPRasterLayerType"
                    pLayer2D = z_GPUtilities.OpenDataset(z_ValuePackaged)
                    ' A layer input is turned into its raster dataset here, so ETG_Raster_Aspect
                    ' always receives an IRasterDataset2 whichever input type was given.
                    pRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pLayer2D)
                Case "DERasterDatasetType"
                    pRasterDataset = z_GPUtilities.OpenDataset(z_ValuePackaged)
                Case Else
                    message.AddError(2, pParam.Name & " is not a Raster")
                    Exit Sub
            End Select

            pParam = z_ParamRecordSet.Element(1)
            z_ValuePackaged = pParam.Value
            If TypeOf z_ValuePackaged Is IGPVariable Then
                z_ValuePackaged = z_GPUtilities.UnpackGPValue(z_ValuePackaged)
            End If

            'Output Raster Name
            Dim pOutRaster As String = z_ValuePackaged.GetAsText

            ' The environment manager is read as processor settings only to get the overwrite
            ' flag.
            Dim pGP As IGeoProcessorSettings = envMgr
            'Check if the output exists
            If z_GPUtilities.Exists(z_ValuePackaged) = True Then
                'Check the overwrite parameter
                If pGP.OverwriteOutput = True Then
                    message.AddWarning(pOutRaster & " exists.  Deleting...")
                    ' An existing output is deleted before any licensing or processing step, so it
                    ' is gone even if the tool exits later without producing a result.
                    z_GPUtilities.Delete(z_ValuePackaged)
                Else
                    message.AddError(2, pOutRaster & " exists.")
                    Exit Sub
                End If
            End If

            '**Begin Registration Template
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bCheckIn As Boolean = ArcGisHelpers.ET_LicenseCheckin(ET_ParserVariablesInt.ETS_TypeGPLicenses.GPGeoWizard)
                Exit Sub
            End If
            '**End Registration Template

            If Not LookupTables2.ET_IsLicensed(LookupTables2.ET_LicenseCheck()) Then
                ' A failed license check also ends the tool silently after checking the license
                ' back in.
                ArcGisHelpers.ET_LicenseCheckin(ET_ParserVariablesInt.ETS_TypeGPLicenses.GPGeoWizard)
                Exit Sub
            End If

            Dim strMessage As String = ""
            Dim pRP2 As IRasterPyramid2
            Dim pRP As IRasterPyramid

            '***Define Functionality Specific to function
            LogFile.ET_WriteLogEntry("", IGPFunction_DisplayName, True)
            ' The helper returns the new dataset, or Nothing with a reason left in strMessage,
            ' which is used in the error text below.
            pRasterAspectDataset = ModuleFlags.ETG_Raster_Aspect(pRasterDataset, pOutRaster, strMessage)

            If pRasterAspectDataset Is Nothing Then
                ' strMessage is appended straight after the display name with no separator, so any
                ' spacing must come from the helper's text.
                message.AddError(2, "Error processing in " & IGPFunction_DisplayName & strMessage)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & vbCrLf & strMessage, IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry("Processing Complete", "ETS", False)
                Return
            End If
            ' The first two characters of the version string pick the pyramid interface; for
            ' example, "10.x" uses IRasterPyramid2 and any other prefix uses IRasterPyramid.
            ' Pyramids are built only when none are present.
            If (Left(ArcGisHelpers.ET_GetArcGisVersion(), 2) = "10") Then
                pRP2 = pRasterAspectDataset
                If pRP2.Present = False Then pRP2.Create()
            Else
                pRP = pRasterAspectDataset
                If pRP.Present = False Then pRP.Create()
            End If
            LogFile.ET_WriteLogEntry("Completed Successfully." & vbCrLf, IGPFunction_DisplayName, True)

            LogFile.ET_WriteLogEntry("Processing Complete", "ETS", False)
        Catch
            ' Any exception during Execute becomes one error message; an output deleted above is
            ' not restored.
            message.AddError(2, IGPFunction_DisplayName & " function error: " & Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Returns a new tool instance, each with its own GPUtilities and cached definitions.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXRasterAspect()
    End Function
End Class
End Namespace
