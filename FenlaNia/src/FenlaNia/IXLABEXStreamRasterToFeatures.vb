Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing tool that converts a stream raster, with its D8 flow-direction raster, into a stream
''' polyline feature class and optionally a stream node point feature class. Parameter order: 0 stream
''' raster, 1 flow direction, 2 output streams, 3 output nodes.
''' </summary>
Public Class IXLABEXStreamRasterToFeatures
    Implements IGPFunction
    Implements IGPToolBackground

    Private m_pValue As IGPValue
    Private m_pInputParams As IArray
    Private m_pGPUtilities As GPUtilities

    Public Sub New()
        m_pGPUtilities = New GPUtilitiesClass
    End Sub

#Region "IGPTool Interface Implementation"
    ' A layer value opens as its layer and a dataset value as the dataset itself.
    Private Function OpenRaster(ByVal pValue As IGPValue) As IRasterDataset2
        Dim pObj As Object = m_pGPUtilities.OpenDataset(pValue)
        If TypeOf pObj Is IRasterLayer Then Return RasterOperations.ETG_RasterDatasetFromLayer(pObj)
        Return TryCast(pObj, IRasterDataset2)
    End Function

    Private Function ParamValue(ByVal iIdx As Integer) As IGPValue
        Dim pGPParam As IGPParameter = m_pInputParams.Element(iIdx)
        Dim pValue As IGPValue = pGPParam.Value
        If TypeOf pValue Is IGPVariable Then pValue = m_pGPUtilities.UnpackGPValue(pValue)
        Return pValue
    End Function

    ' Deletes an existing output when the environment allows it; False when it exists and may not be replaced.
    Private Function ClearOutput(ByVal pValue As IGPValue, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) As Boolean
        If Not m_pGPUtilities.Exists(pValue) Then Return True
        Dim pGPSetting As IGeoProcessorSettings = envMgr
        If pGPSetting.OverwriteOutput Then
            message.AddWarning(pValue.GetAsText & g_msgSkipOverwrite)
            m_pGPUtilities.Delete(pValue)
            Return True
        End If
        message.AddError(2, pValue.GetAsText & g_msgOverwriteFail)
        Return False
    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim pOutputFeatureClass As IFeatureClass
        Dim strProcessOutput As String
        Try
            m_pInputParams = paramvalues
            ArcGisHelpers.ETSExtensionCheckOut()

            ' Stream raster and D8 flow direction raster
            Dim pStreamRasterDataset As IRasterDataset2 = OpenRaster(ParamValue(0))
            If pStreamRasterDataset Is Nothing Then
                message.AddError(2, CType(m_pInputParams.Element(0), IGPParameter).Name & g_msgInvalidInputType)
                Exit Sub
            End If
            Dim pFlowDirDataset As IRasterDataset2 = OpenRaster(ParamValue(1))
            If pFlowDirDataset Is Nothing OrElse GridHelpers.ETG_IsFlowDirD8(pFlowDirDataset) = False Then
                message.AddError(2, CType(m_pInputParams.Element(1), IGPParameter).Name & g_msgInvalidFlowDir)
                Exit Sub
            End If

            ' Output streams, and the optional output nodes (empty when not given)
            m_pValue = ParamValue(2)
            Dim strStreamOutput As String = m_pValue.GetAsText
            If Not ClearOutput(m_pValue, envMgr, message) Then Exit Sub
            m_pValue = ParamValue(3)
            Dim strNodeOutput As String = String.Empty
            If Not m_pValue.IsEmpty Then
                strNodeOutput = m_pValue.GetAsText
                If Not ClearOutput(m_pValue, envMgr, message) Then Exit Sub
            End If

            ' Check the license before doing anything...
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ETSShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            If Not LookupTables2.ETSHasProductLicense(LookupTables2.ETSGetProductCode()) Then
                ArcGisHelpers.ETSShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            Dim strProgDetail As String = String.Empty
            LogFile.ET_WriteLogEntry("Converting the stream raster to features", Me.IGPFunction_DisplayName, True)
            pOutputFeatureClass = ModuleFlags2.ETG_RasterDatasetsToFeatures(pStreamRasterDataset, pFlowDirDataset, strStreamOutput, strNodeOutput, strProgDetail)

            If pOutputFeatureClass Is Nothing Then
                message.AddError(2, "Unable to create the output features of " & Me.IGPFunction_DisplayName & strProgDetail)
                strProcessOutput = ArcGisHelpers.ET_GetVerString() & "Unable to create the output features: " & strProgDetail
                LogFile.ET_WriteLogEntry(strProcessOutput, Me.IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry(g_msgErrorExitMessage, EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            LogFile.ET_WriteLogEntry("The stream features were created.", Me.IGPFunction_DisplayName, True)
            LogFile.ET_WriteLogEntry(g_msgProcessComplete, EmbeddedResources.GetString(3394), False)
        Catch ex As Exception
            message.AddError(2, Me.IGPFunction_DisplayName + g_msgProcessTerminated & Err.Description)
        End Try
    End Sub

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements IGPFunction.GetRenderer
        IGPFunction_GetRenderer = Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        IGPFunction_IsLicensed = LookupTables2.ETSExtension_IsLicensed()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim pParams As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim sNames() As String = {"in_stream_raster", "inflow_direction", "out_stream_features", "out_node_features"}
                Dim sDisplay() As String = {"Input Stream Raster", "Input D8 Flow Direction Raster", "Output Stream Features", "Output Stream Nodes (optional)"}
                For i = 0 To 3
                    Dim pParam As IGPParameterEdit = New GPParameter
                    If i < 2 Then
                        pParam.DataType = New GPRasterLayerType
                        pParam.Value = New DERasterDataset
                        pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    Else
                        pParam.DataType = New DEFeatureClassType
                        pParam.Value = New DEFeatureClass
                        pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    End If
                    pParam.DisplayName = sDisplay(i)
                    pParam.Enabled = True
                    pParam.Name = sNames(i)
                    If i = 3 Then
                        pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    Else
                        pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    End If
                    pParams.Add(pParam)
                Next
                Return pParams
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate
        Dim pGPMessages As IGPMessages = New GPMessages
        Dim nPixelType As Integer
        Try
            m_pInputParams = IGPFunction_ParameterInfo
            pGPMessages = m_pGPUtilities.InternalValidate(m_pInputParams, paramvalues, updateValues, True, envMgr)

            For iIdx = 0 To m_pInputParams.Count - 1
                Dim pGPParam As IGPParameter = m_pInputParams.Element(iIdx)
                Dim pValueParam As IGPParameter = paramvalues.Element(iIdx)
                m_pValue = m_pGPUtilities.UnpackGPValue(pValueParam)
                If m_pValue.IsEmpty Then Continue For

                Dim strText As String = m_pValue.GetAsText
                If strText.Contains(g_strNonMemTag) Then
                    strText = WorkspaceTypeResolver.ETG_RemoveMemTagFromPath(strText)
                    m_pValue.SetAsText(strText)
                End If
                If iIdx < 2 Then
                    ' Stream and D8 rasters are integer grids: pixel type codes 4 through 9.
                    If m_pGPUtilities.Exists(m_pValue) Then
                        Dim pInputRasterDataset As IRasterDataset2 = OpenRaster(m_pValue)
                        RasterOperations.ETG_GetPixelType(pInputRasterDataset.CreateFullRaster, nPixelType)
                        If nPixelType <= 3 Or nPixelType >= 10 Then
                            pGPMessages.ReplaceError(iIdx, 2, pGPParam.Name + g_msgInvalidInputPixelType)
                        End If
                    End If
                Else
                    ' Streams are polylines and nodes are points; the described schema is packed back.
                    Dim pDEFeatureClass As IDEFeatureClass = CType(m_pValue, IClone).Clone
                    If iIdx = 2 Then
                        pDEFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline
                    Else
                        pDEFeatureClass.ShapeType = esriGeometryType.esriGeometryPoint
                    End If
                    m_pGPUtilities.PackGPValue(pDEFeatureClass, pValueParam)
                End If
            Next iIdx
            IGPFunction_Validate = pGPMessages
        Catch
            pGPMessages.AddError(2, g_msgCatchAllError & Err.Description & ")")
            IGPFunction_Validate = pGPMessages
        End Try
    End Function

#End Region

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Stream Raster To Features"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            Return NameFactory.GetNameObject(90)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 1100
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & msgGPHelpDoc
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "ETS_StreamRasterToFeatures.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return "ETS_StreamRasterToFeatures"
        End Get
    End Property

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ETSBackgroundGP()
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXStreamRasterToFeatures()
    End Function
End Class
End Namespace
