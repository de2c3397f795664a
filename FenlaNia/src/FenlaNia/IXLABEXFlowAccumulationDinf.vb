Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster

Namespace FenlaNia
''' <summary>
''' Geoprocessing tool that turns a D-Infinity flow-direction raster into a flow-accumulation raster,
''' optionally seeded by a D8 flow-direction raster above a threshold. Parameters: 0 input, 1 output,
''' 2 optional D8 raster, 3 threshold; Validate and Execute rely on that order.
''' </summary>
Public Class IXLABEXFlowAccumulationDinf
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    Private pInv As IGPValue
    Private pInvarr As IArray
    Private m_gpUtilities As GPUtilities = New GPUtilities

#Region "Properties"
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return RasterTools.ArcGisHelpers.ETS_IsGEPInstalled()
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "Generate Flow Accumulation (D-Infinity)"
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim iArg As Integer = 85
            Return CType(RasterTools.NameFactory.IXLABEX_ToolByID(iArg), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1050
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & "\GEP.chm"
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "p_flow_accumulation_dinf.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "ETS_FlowAccumulationDinf"
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return RasterTools.LookupTables2.ETS_IsGeoStatSpatialAnalystInstalled()
    End Function

    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim pParamarr As IArray = New ESRI.ArcGIS.esriSystem.Array
                pParamarr.Add(NewParam(New GPRasterLayerType, New DERasterDataset, esriGPParameterDirection.esriGPParameterDirectionInput, _
                    "Input D-Infinity Flow Direction Raster", "flow_direction_input", esriGPParameterType.esriGPParameterTypeRequired))
                pParamarr.Add(NewParam(New DERasterDatasetType, New DERasterDataset, esriGPParameterDirection.esriGPParameterDirectionOutput, _
                    "Output Flow Accumulation Raster", "Flow_Accumulation_Output", esriGPParameterType.esriGPParameterTypeRequired))
                pParamarr.Add(NewParam(New GPRasterLayerType, New DERasterDataset, esriGPParameterDirection.esriGPParameterDirectionInput, _
                    "Input D8 Flow Direction Raster", "d8_flow_direction_input", esriGPParameterType.esriGPParameterTypeOptional))
                pParamarr.Add(NewParam(New GPLongType, New GPLong, esriGPParameterDirection.esriGPParameterDirectionInput, _
                    "D8 Threshold (cells)", "d8_threshold", esriGPParameterType.esriGPParameterTypeOptional))
                ParameterInfo = pParamarr
            Catch
                ParameterInfo = Nothing
            End Try
        End Get
    End Property

    Private Function NewParam(ByVal pType As IGPDataType, ByVal pValue As IGPValue, ByVal eDir As esriGPParameterDirection, _
                              ByVal sDisplay As String, ByVal sName As String, ByVal eType As esriGPParameterType) As IGPParameterEdit
        Dim pParameter As IGPParameterEdit = New GPParameter
        pParameter.DataType = pType
        pParameter.Value = pValue
        pParameter.Direction = eDir
        pParameter.DisplayName = sDisplay
        pParameter.Enabled = True
        pParameter.Name = sName
        pParameter.ParameterType = eType
        Return pParameter
    End Function

    ' A layer value opens as its layer and a dataset value as the dataset itself.
    Private Function OpenRaster(ByVal pValue As IGPValue) As IRasterDataset2
        Dim pObj As Object = m_gpUtilities.OpenDataset(pValue)
        If TypeOf pObj Is IRasterLayer Then Return RasterTools.RasterOperations.ETG_RasterDatasetFromLayer(CType(pObj, IRasterLayer))
        Return TryCast(pObj, IRasterDataset2)
    End Function

    Private Function ParamValue(ByVal iIdx As Integer) As IGPValue
        Dim pValue As IGPValue = CType(pInvarr.Element(iIdx), IGPParameter).Value
        If TypeOf pValue Is IGPVariable Then pValue = m_gpUtilities.UnpackGPValue(pValue)
        Return pValue
    End Function

    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pGPParameter As IGPParameter
        Dim pGPParamValue As IGPParameter
        Dim pEnvIn As IEnvelope = Nothing
        Dim pSpatRefIn As ISpatialReference = Nothing
        Dim pGPMessages As IGPMessages = New GPMessagesClass()
        Try
            pInvarr = ParameterInfo
            pGPMessages = CType(m_gpUtilities, IGPUtilities).InternalValidate(pInvarr, paramvalues, updateValues, True, envMgr)

            For iParamIdx = 0 To (pInvarr.Count - 1)
                pGPParameter = CType(pInvarr.Element(iParamIdx), IGPParameter)
                pGPParamValue = CType(paramvalues.Element(iParamIdx), IGPParameter)
                pInv = m_gpUtilities.UnpackGPValue(pGPParamValue)
                If pInv.IsEmpty Then Continue For

                Dim strDataElementName As String = pInv.GetAsText
                If iParamIdx = 0 Then
                    ' The output takes the extent and spatial reference of the input direction raster.
                    If m_gpUtilities.Exists(pInv) Then
                        If strDataElementName.Contains(RasterTools.EmbeddedResources.GetString(49799)) Then
                            pInv.SetAsText(RasterTools.WorkspaceTypeResolver.ETG_DeleteInMemoryPath(strDataElementName))
                        End If
                        Dim pGDS As IGeoDataset = CType(OpenRaster(pInv), IGeoDataset)
                        pEnvIn = pGDS.Extent
                        pSpatRefIn = pGDS.SpatialReference
                    Else
                        Dim pDEGeoDSIn As IDEGeoDataset = CType(pInv, IDEGeoDataset)
                        pEnvIn = pDEGeoDSIn.Extent
                        pSpatRefIn = pDEGeoDSIn.SpatialReference
                    End If
                ElseIf iParamIdx = 1 Then
                    Dim strType As String = String.Empty, strName As String = String.Empty, strPath As String = String.Empty
                    Dim bManaged As Boolean = False
                    Dim bIsManaged As Boolean = True
                    If strDataElementName.Contains(RasterTools.EmbeddedResources.GetString(49799)) Then
                        strDataElementName = RasterTools.WorkspaceTypeResolver.ETG_DeleteInMemoryPath(strDataElementName)
                        pInv.SetAsText(strDataElementName)
                    End If
                    Dim strReason As String = RasterTools.TempRasterManager.ETG_IsValidRasterName(strDataElementName, strType, strName, strPath, bManaged, bIsManaged)
                    If strReason <> RasterTools.g_strSuccess Then
                        If Not bManaged Then
                            pGPMessages.ReplaceError(iParamIdx, 2, pGPParameter.DisplayName & strReason)
                            Exit For
                        ElseIf Not bIsManaged Then
                            pGPMessages.ReplaceError(iParamIdx, 2, pGPParameter.DisplayName & RasterTools.EmbeddedResources.GetString(51285))
                            Exit For
                        End If
                    End If
                    Dim pDEGeoDSOut As IDEGeoDataset = CType(CType(pInv, IClone).Clone(), IDEGeoDataset)
                    pDEGeoDSOut.Extent = pEnvIn
                    pDEGeoDSOut.SpatialReference = pSpatRefIn
                    CType(pDEGeoDSOut, IDERasterDataset).BandCount = 1
                    m_gpUtilities.PackGPValue(CType(pDEGeoDSOut, IGPValue), pGPParamValue)
                ElseIf iParamIdx = 3 Then
                    ' The threshold only counts when it is a positive number of cells.
                    If Not IsNumeric(strDataElementName) OrElse CDbl(strDataElementName) <= 0 Then
                        pGPMessages.ReplaceError(iParamIdx, 2, pGPParameter.DisplayName & " must be a positive whole number.")
                    End If
                End If
            Next

            Validate = pGPMessages
        Catch ex As Exception
            pGPMessages.AddError(2, "Error in Validate: " & Err.Description & "  ")
            Validate = pGPMessages
        End Try
    End Function

    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pRasterIn As IRasterDataset2
        Dim pD8Raster As IRasterDataset2 = Nothing
        Dim iThreshold As Integer = 0
        Dim pRasterOut As IRasterDataset2

        Try
            pInvarr = paramvalues
            RasterTools.ArcGisHelpers.ETS_WakeUpExtension()

            ' Input D-Infinity flow direction raster
            pInv = ParamValue(0)
            pRasterIn = OpenRaster(pInv)
            If pRasterIn Is Nothing Then
                message.AddError(2, CType(pInvarr.Element(0), IGPParameter).Name & " input parameter is not recognized as a Raster type")
                Exit Sub
            End If
            If Not RasterTools.GridHelpers.ETG_IsFlowDirDinf(pRasterIn) Then
                message.AddError(2, CType(pInvarr.Element(0), IGPParameter).Name & " input parameter must contain D-Infinity Flow Direction Raster.  " & vbCrLf)
                Exit Sub
            End If

            ' Output flow accumulation raster
            pInv = ParamValue(1)
            Dim strFlowAccumulation As String = pInv.GetAsText
            Dim pGEPSettings As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)
            If m_gpUtilities.Exists(pInv) Then
                If pGEPSettings.OverwriteOutput Then
                    message.AddWarning(strFlowAccumulation & " output raster already exists.  Overwritting exiting raster.")
                    m_gpUtilities.Delete(pInv)
                Else
                    message.AddError(2, strFlowAccumulation & " output raster already exists.  Provide new output or set OverwriteOutput GP Environment.  ")
                    Exit Sub
                End If
            End If

            ' Optional D8 flow direction raster and its threshold
            pInv = ParamValue(2)
            If Not pInv.IsEmpty Then
                pD8Raster = OpenRaster(pInv)
                If pD8Raster Is Nothing OrElse Not RasterTools.GridHelpers.ETG_IsFlowDirD8(pD8Raster) Then
                    message.AddError(2, CType(pInvarr.Element(2), IGPParameter).Name & " input parameter must contain D8 Flow Direction Raster.  " & vbCrLf)
                    Exit Sub
                End If
                pInv = ParamValue(3)
                If Not pInv.IsEmpty Then iThreshold = CInt(pInv.GetAsText)
            End If

            'Check the license
            If 2 * RasterTools.LookupTables.SecondaryIndexes(5) + RasterTools.LookupTables.SecondaryIndexes(2) + RasterTools.LookupTables.SecondaryIndexes(9) <> 10 Then
                RasterTools.ArcGisHelpers.ETS_ShowMessage(RasterTools.EmbeddedResources.GetString(137))
                Exit Sub
            End If
            If Not RasterTools.LookupTables2.ETS_IsLicenseValid(RasterTools.LookupTables2.ETS_GetLicenseInfo()) Then
                RasterTools.ArcGisHelpers.ETS_ShowMessage(RasterTools.EmbeddedResources.GetString(137))
                Exit Sub
            End If

            'Create Flow Accumulation output
            Dim strError As String = RasterTools.EmbeddedResources.GetString(50592)
            RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50647), DisplayName, True)
            pRasterOut = RasterTools.ModuleFlags2.ETG_GetFlowAccDinf(pRasterIn, strFlowAccumulation, iThreshold, pD8Raster, strError)
            If pRasterOut Is Nothing Then
                message.AddError(2, RasterTools.EmbeddedResources.GetString(50660) & DisplayName & strError)
                RasterTools.LogFile.ET_WriteLogEntry(RasterTools.ArcGisHelpers.ET_GetVerString() & RasterTools.EmbeddedResources.GetString(50695) & strError, DisplayName, True)
                RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50712), RasterTools.EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            'Build pyramids
            If Left(RasterTools.ArcGisHelpers.ETS_GetArcGISVersion(), 2) = RasterTools.EmbeddedResources.GetString(51486) Then
                Dim pRasterPyramid2 As IRasterPyramid2 = CType(pRasterOut, IRasterPyramid2)
                If Not pRasterPyramid2.Present Then pRasterPyramid2.Create()
            Else
                Dim pRasterPyramid As IRasterPyramid = CType(pRasterOut, IRasterPyramid)
                If Not pRasterPyramid.Present Then pRasterPyramid.Create()
            End If

            RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50781), DisplayName, True)
            RasterTools.LogFile.ET_WriteLogEntry(RasterTools.EmbeddedResources.GetString(50712), RasterTools.EmbeddedResources.GetString(3394), False)
        Catch
            message.AddError(2, DisplayName & ": Error in execute function: " & Err.Description)
        End Try
    End Sub
#End Region
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXFlowAccumulationDinf()
    End Function
End Class
End Namespace
