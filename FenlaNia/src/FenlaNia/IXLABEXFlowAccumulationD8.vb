' Implements an ArcGIS geoprocessing tool that turns a D8 flow direction raster into a flow
' accumulation raster. The framework reads the descriptive properties, calls Validate as parameter
' values change, and then calls Execute once. Validate rebuilds the two parameter definitions,
' checks the input's pixel type, and copies the input's extent and spatial reference onto the
' output description. Execute reopens the input and confirms it is a D8 grid. It then handles an
' existing output according to OverwriteOutput, checks the licence, calls ETS_stpExecuteFlowAccum,
' builds pyramids and writes log entries. The fields pInv and pInvarr are shared scratch state
' that each of those two methods overwrites before use.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster

Namespace FenlaNia
Public Class IXLABEXFlowAccumulationD8
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Holds the most recently unpacked parameter value; Validate and Execute each reassign it
    ''' before reading it, so nothing carries over between calls.
    ''' </summary>
    Private pInv As IGPValue
    ''' <summary>
    ''' Holds the parameter definitions during Validate but the runtime parameter values during
    ''' Execute, because each method assigns it on entry.
    ''' </summary>
    Private pInvarr As IArray
    Private m_gpUtilities As GPUtilities = New GPUtilities

#Region "Properties"
    ''' <summary>
    ''' The setter ignores its value, so the answer always comes from ETS_IsGEPInstalled at the time
    ''' it is read.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return RasterTools.ArcGisHelpers.ETS_IsGEPInstalled()
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "Generate Flow Accumulation (D8)"
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' The tool name object is looked up by the fixed ID 84 in NameFactory.
            Dim arg As Integer = 84
            Return CType(RasterTools.NameFactory.IXLABEX_ToolByID(arg), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1040
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help file is expected beside the application's executable, in DirectoryPath.
            Return My.Application.Info.DirectoryPath & "\GEP.chm"
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "p_flow_accumulation.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "ETS_FlowAccumulationD8"
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' No custom renderer is supplied, so the framework uses its default display for the output.
    ''' </summary>
    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return RasterTools.LookupTables2.ETS_IsGeoStatSpatialAnalystInstalled()
    End Function

    ''' <summary>
    ''' Builds a new array on every read, in the order input and then output. Validate and Execute
    ''' address parameters by index 0 and 1, so this order must not change.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim pParamarr As IArray
                pParamarr = New ESRI.ArcGIS.esriSystem.Array

                ' Input Flow Direction
                Dim pParameter As IGPParameterEdit = New GPParameter
                pParameter.DataType = New DERasterDatasetType
                ' Only the last DataType assignment remains on the parameter, so the input is
                ' typed as a raster layer.
                pParameter.DataType = New GPRasterLayerType
                pParameter.Value = New DERasterDataset
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = "Input Flow Direction Raster"
                pParameter.Enabled = True
                pParameter.Name = "flow_direction_input"
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamarr.Add(pParameter)

                ' Output Flow Accumulation
                Dim pParamOut As IGPParameterEdit
                pParamOut = New GPParameter
                pParamOut.DataType = New DERasterDatasetType
                pParamOut.Value = New DERasterDataset
                pParamOut.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParamOut.DisplayName = "Output Flow Accumulation Raster"
                pParamOut.Enabled = True
                pParamOut.Name = "Flow_Accumulation_Output"
                pParamOut.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamarr.Add(pParamOut)


                ParameterInfo = pParamarr

            Catch
                ' When building fails, Nothing is returned; Validate then fails on pInvarr.Count
                ' and reports through its own Catch.
                ParameterInfo = Nothing
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Returns messages whose indexes line up with the parameters, so errors are placed with
    ''' ReplaceError at the parameter's index and severity 2.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pDEGeoDSIn As IDEGeoDataset
        Dim pDEGeoDSOut As IDEGeoDataset
        Dim pGPParameter As IGPParameter
        Dim pGPParamValue As IGPParameter
        Dim pGPValue As IGPValue
        Dim pRasterLayerIn As IRasterLayer = Nothing
        Dim pRasterIn As IRaster = Nothing
        Dim pRDS2In As IRasterDataset2 = Nothing
        Dim pGDS As IGeoDataset
        Dim pEnvIn As IEnvelope = Nothing
        Dim pSpatRefIn As ISpatialReference = Nothing
        Dim pDSOut As IDataset = Nothing
        Dim str As String
        Dim pGPMessage As IGPMessage
        Dim strInMem As String = String.Empty
        Dim pPixelType As Short
        Dim isManaged As Boolean
        'Create the GPMessages
        Dim gpMessages As IGPMessages = New GPMessagesClass()


        Try
            ' The parameter definitions are rebuilt on every validation.
            pInvarr = ParameterInfo


            'Have geoprocessor do basic validation
            gpMessages = CType(m_gpUtilities, IGPUtilities).InternalValidate(pInvarr, paramvalues, updateValues, True, envMgr)

            ' The index is taken from the definitions, and the same index is used to read
            ' paramvalues and the messages.
            For pParamIdx = 0 To (pInvarr.Count - 1)
                pGPParameter = CType(pInvarr.Element(pParamIdx), IGPParameter)
                pGPParamValue = CType(paramvalues.Element(pParamIdx), IGPParameter)
                ' Unpacking resolves variables to their underlying values before the checks below.
                pInv = m_gpUtilities.UnpackGPValue(pGPParamValue)
                pGPMessage = gpMessages.GetMessage(pParamIdx)


                ' Empty values are left alone, so an empty input leaves pEnvIn and pSpatRefIn as
                ' Nothing, and those Nothing values are then written onto the output.
                If pInv.IsEmpty Then
                Else

                    ' Index 0 is always handled before index 1 in this loop, which is what lets
                    ' the output branch reuse pEnvIn and pSpatRefIn from the input.
                    If pParamIdx = 0 Then
                        'First parameter is the input raster

                        'Attempt to fix  dataElement without name error 
                        Dim strDataElementName As String = pInv.GetAsText
                        ' The resource 49799 cleanup is applied to the input only when it exists,
                        ' but to the output in every case.
                        If m_gpUtilities.Exists(pInv) Then
                            If strDataElementName.Contains(RasterTools.EmbeddedResources.GetString(49799)) Then
                                strDataElementName = RasterTools.WorkspaceTypeResolver.ETG_DeleteInMemoryPath(strDataElementName)
                                ' The cleaned text is written back into the value itself; the
                                ' message returned by SetAsText is not added to gpMessages.
                                pGPMessage = pInv.SetAsText(strDataElementName)
                            End If

                            ' Raster layer values are opened as a raster layer and raster dataset values as a
                            ' raster dataset. Both paths end with pRasterIn set for the extent and
                            ' pixel-type checks.
                            If pInv.DataType.Name = "GPRasterLayerType" Then
                                pRasterLayerIn = CType(m_gpUtilities.OpenDataset(pInv), IRasterLayer)
                                pRasterIn = RasterTools.RasterOperations.ETG_OpenRasterFromLayer(pRasterLayerIn)
                            ElseIf pInv.DataType.Name = "DERasterDatasetType" Then
                                pRDS2In = CType(m_gpUtilities.OpenDataset(pInv), IRasterDataset2)
                                pRasterIn = pRDS2In.CreateFullRaster
                            End If

                            'Extent/Spatial Reference
                            pGDS = CType(pRasterIn, IGeoDataset)
                            pEnvIn = pGDS.Extent
                            pSpatRefIn = pGDS.SpatialReference

                            ' ETG_GetPixelType fills pPixelType; its returned string is not used
                            ' here.
                            str = RasterTools.RasterOperations.ETG_GetPixelType(pRasterIn, pPixelType)
                            ' Only codes 4 through 9 pass; for example, a code of 3 or 10 replaces
                            ' the input's message with an error.
                            If pPixelType > 3 And pPixelType < 10 Then
                            Else
                                gpMessages.ReplaceError(pParamIdx, 2, pGPParameter.Name & " input parameter must have a 32-bit integer pixel type for value grid.")
                            End If
                        Else   ' Dataset does not yet exist
                            ' An input that does not exist yet is still a data element
                            ' description, so its declared extent and spatial reference can be
                            ' read directly.
                            pDEGeoDSIn = CType(pInv, IDEGeoDataset)
                            pEnvIn = pDEGeoDSIn.Extent
                            pSpatRefIn = pDEGeoDSIn.SpatialReference
                        End If

                    ElseIf pParamIdx = 1 Then
                        'Second parameter is the output raster

                        Dim bIsManaged As Boolean
                        Dim strType As String = String.Empty
                        Dim strName As String = String.Empty
                        Dim strPath As String = String.Empty
                        Dim strReason As String
                        ' isManaged is reset on every pass, while bIsManaged is set to True just
                        ' before the call; both are then read after ETG_IsValidRasterName returns.
                        isManaged = False

                        Dim strDataElementName As String = pInv.GetAsText
                        If strDataElementName.Contains(RasterTools.EmbeddedResources.GetString(49799)) Then
                            strDataElementName = RasterTools.WorkspaceTypeResolver.ETG_DeleteInMemoryPath(strDataElementName)
                            pGPMessage = pInv.SetAsText(strDataElementName)
                        End If
                        bIsManaged = True
                        ' strType, strName and strPath are passed in empty; only strReason and the
                        ' two flags are read afterwards.
                        strReason = RasterTools.TempRasterManager.ETG_IsValidRasterName(strDataElementName, strType, strName, strPath, isManaged, bIsManaged)
                        ' Any result other than the success text is a failure reason. It is
                        ' reported only when isManaged or bIsManaged is False afterwards;
                        ' otherwise validation goes on.
                        If strReason <> RasterTools.g_strSuccess Then
                            If Not isManaged Then
                                gpMessages.ReplaceError(pParamIdx, 2, pGPParameter.DisplayName & strReason)
                                ' Leaving the loop skips the packing below, so the output
                                ' description keeps its previous extent and band count.
                                Exit For
                            ElseIf Not bIsManaged Then
                                gpMessages.ReplaceError(pParamIdx, 2, pGPParameter.DisplayName & RasterTools.EmbeddedResources.GetString(51285))
                                Exit For
                            End If
                        End If

                        ' A clone of the value receives the input's extent and spatial reference
                        ' and a single band, and is then packed back into the output parameter.
                        pDEGeoDSOut = CType(CType(pInv, IClone).Clone(), IDEGeoDataset)
                        pDEGeoDSOut.Extent = pEnvIn
                        pDEGeoDSOut.SpatialReference = pSpatRefIn
                        CType(pDEGeoDSOut, IDERasterDataset).BandCount = 1

                        pGPValue = CType(pDEGeoDSOut, IGPValue)
                        m_gpUtilities.PackGPValue(pGPValue, pGPParamValue)
                    End If
                End If
            Next

            Validate = gpMessages
        Catch ex As Exception
            ' Any exception returns the messages gathered so far plus one error built from
            ' Err.Description.
            gpMessages.AddError(2, "Error in Validate: " & Err.Description & "  ")
            Validate = gpMessages
            Exit Function
        End Try
    End Function


    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pRasterLayerIn As IRasterLayer = Nothing
        Dim pRasterIn As IRasterDataset2 = Nothing
        Dim pRasterOut As IRasterDataset2
        Dim pGPParameter As IGPParameter

        Try

            'Store the IArray object as a module scope variable, so it can be used in the GPValue and FunctionName property procedures
            pInvarr = paramvalues

            'Wake up Extension - use extension of other geoprocessing tools
            RasterTools.ArcGisHelpers.ETS_WakeUpExtension()

            'Get Flow Direction Raster
            pGPParameter = CType(pInvarr.Element(0), IGPParameter) ' cast the object stored at the 1st element of the array to IGPParameter, assign to pGPParameter  
            pInv = pGPParameter.Value ' get the Parameter Value from pGPParameter's Value property
            ' A value can arrive as a GP variable, which must be unpacked before its DataType is
            ' read.
            If TypeOf pInv Is IGPVariable Then pInv = m_gpUtilities.UnpackGPValue(pInv)

            ' Layers are resolved to their raster dataset and dataset elements are opened
            ' directly. Any other type stops Execute with an error before any output is touched.
            Select Case pInv.DataType.Name
                Case "GPRasterLayerType"
                    pRasterLayerIn = CType(m_gpUtilities.OpenDataset(pInv), IRasterLayer)
                    pRasterIn = RasterTools.RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayerIn)
                Case "DERasterDatasetType"
                    pRasterIn = CType(m_gpUtilities.OpenDataset(pInv), IRasterDataset2)
                Case Else
                    message.AddError(2, pGPParameter.Name & " input parameter is not recognized as a Raster type")
                    Exit Sub

            End Select

            ' The D8 check runs only when a dataset was obtained; a Nothing dataset goes straight
            ' on to the output handling.
            If Not pRasterIn Is Nothing Then
                If Not RasterTools.GridHelpers.ETG_IsFlowDirD8(pRasterIn) Then
                    message.AddError(2, pGPParameter.Name & " input parameter must contain D8 Flow Direction Raster.  " & vbCrLf)
                    Exit Sub
                End If
            End If

            ' Get Output Flow Accumulation Raster
            pGPParameter = CType(pInvarr.Element(1), IGPParameter) ' cast the object stored at the 2nd element of the array to IGPParameter, assign to pGPParameter  
            pInv = pGPParameter.Value ' get the Parameter Value from pGPParameter's Value property
            If TypeOf pInv Is IGPVariable Then pInv = m_gpUtilities.UnpackGPValue(pInv)
            Dim strFlowAccumulation As String = pInv.GetAsText

            'Get the geoprocessor settings
            Dim pGEPSettings As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)
            ' An existing output is deleted only when OverwriteOutput is set. Otherwise Execute
            ' stops with an error, so an existing raster is never overwritten silently.
            If m_gpUtilities.Exists(pInv) Then

                If pGEPSettings.OverwriteOutput Then
                    message.AddWarning(strFlowAccumulation & " output raster already exists.  Overwritting exiting raster.")

                    ' Delete output raster if it exists.
                    m_gpUtilities.Delete(pInv)

                Else
                    message.AddError(2, strFlowAccumulation & " output raster already exists.  Provide new output or set OverwriteOutput GP Environment.  ")
                    Exit Sub
                End If
            End If

            'Check the license
            If 2 * RasterTools.LookupTables.SecondaryIndexes(5) + RasterTools.LookupTables.SecondaryIndexes(2) + RasterTools.LookupTables.SecondaryIndexes(9) <> 10 Then
                RasterTools.ArcGisHelpers.ETS_ShowMessage(RasterTools.EmbeddedResources.GetString(137))
                Exit Sub
            End If
            ' The second check passes the result of ETS_GetLicenseInfo to ETS_IsLicenseValid and
            ' stops the same way on failure.
            If Not RasterTools.LookupTables2.ETS_IsLicenseValid(RasterTools.LookupTables2.ETS_GetLicenseInfo()) Then
                RasterTools.ArcGisHelpers.ETS_ShowMessage(RasterTools.EmbeddedResources.GetString(137))
                Exit Sub
            End If

            'Create Flow Accumulation output
            Dim strError As String = RasterTools.EmbeddedResources.GetString(50592)
            Dim pRasterPyramid2 As IRasterPyramid2
            Dim pRasterPyramid As IRasterPyramid
            RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50647), DisplayName, True)
            ' The output name is taken as text from the output parameter and handed to the routine
            ' that creates the raster.
            pRasterOut = RasterTools.ModuleFlags2.ETS_stpExecuteFlowAccum(pRasterIn, strFlowAccumulation, strError)
            If pRasterOut Is Nothing Then
                message.AddError(2, RasterTools.EmbeddedResources.GetString(50660) & DisplayName & strError)
                RasterTools.LogFile.ET_WriteLogEntry(RasterTools.ArcGisHelpers.ET_GetVerString() & RasterTools.EmbeddedResources.GetString(50695) & strError, DisplayName, True)
                ' The failure path writes the same closing log entry as the success path at the
                ' end of Execute.
                RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50712), RasterTools.EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            'Build pyramids
            If Left(RasterTools.ArcGisHelpers.ETS_GetArcGISVersion(), 2) = RasterTools.EmbeddedResources.GetString(51486) Then
                pRasterPyramid2 = CType(pRasterOut, IRasterPyramid2)
                If Not pRasterPyramid2.Present Then pRasterPyramid2.Create()
            Else
                pRasterPyramid = CType(pRasterOut, IRasterPyramid)
                If Not pRasterPyramid.Present Then pRasterPyramid.Create()
            End If

            RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50781), DisplayName, True)
            RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50712), RasterTools.EmbeddedResources.GetString(3394), False)
        Catch
            ' Any exception, including one from pyramid building after the output was created, is
            ' reported as a single error using Err.Description.
            message.AddError(2, DisplayName & ": Error in execute function: " & Err.Description)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Returns a new instance on each call, so the fields pInv and pInvarr are not shared across
    ''' tool instances.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXFlowAccumulationD8()
    End Function
End Class 'IXLABEXFlowAccumulationD8
End Namespace
