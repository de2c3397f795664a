Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing tool that delineates watersheds from a D8 flow-direction raster, for every outlet or
''' for the pour-point features given with their numeric identifier field. Parameter order: 0 flow
''' direction, 1 output raster, 2 pour points, 3 pour-point field.
''' </summary>
Public Class IXLABEXWatershed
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

    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim pOutputRasterDataset As IRasterDataset2
        Dim pPourPoints As IFeatureClass = Nothing
        Dim strPourField As String = String.Empty
        Dim strProcessOutput As String
        Try
            m_pInputParams = paramvalues
            ArcGisHelpers.ETSExtensionCheckOut()

            ' D8 flow direction raster
            Dim pFlowDirDataset As IRasterDataset2 = OpenRaster(ParamValue(0))
            If pFlowDirDataset Is Nothing OrElse GridHelpers.ETG_IsFlowDirD8(pFlowDirDataset) = False Then
                message.AddError(2, CType(m_pInputParams.Element(0), IGPParameter).Name & g_msgInvalidFlowDir)
                Exit Sub
            End If

            ' Output watershed raster
            m_pValue = ParamValue(1)
            Dim sOutputName As String = m_pValue.GetAsText
            Dim pGPSetting As IGeoProcessorSettings = envMgr
            If m_pGPUtilities.Exists(m_pValue) Then
                If pGPSetting.OverwriteOutput Then
                    message.AddWarning(sOutputName & g_msgSkipOverwrite)
                    m_pGPUtilities.Delete(m_pValue)
                Else
                    message.AddError(2, sOutputName & g_msgOverwriteFail)
                    Exit Sub
                End If
            End If

            ' Optional pour points; with them their identifier field is required
            m_pValue = ParamValue(2)
            If Not m_pValue.IsEmpty Then
                m_pGPUtilities.DecodeFeatureLayer(m_pValue, pPourPoints, Nothing)
                strPourField = ParamValue(3).GetAsText
                If strPourField = String.Empty Then
                    message.AddError(2, CType(m_pInputParams.Element(3), IGPParameter).DisplayName & " is required with pour point features.")
                    Exit Sub
                End If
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
            LogFile.ET_WriteLogEntry("Creating the watershed raster", Me.IGPFunction_DisplayName, True)
            pOutputRasterDataset = ModuleFlags2.ETG_GP_CreateFlowDirectionLayer(pFlowDirDataset, sOutputName, pPourPoints, strPourField, strProgDetail)

            If pOutputRasterDataset Is Nothing Then
                message.AddError(2, g_msgErrorOutputNotCreated & Me.IGPFunction_DisplayName & strProgDetail)
                strProcessOutput = ArcGisHelpers.ET_GetVerString() & g_msgErrorOutputNotCreated & strProgDetail
                LogFile.ET_WriteLogEntry(strProcessOutput, Me.IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry(g_msgErrorExitMessage, EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            If Left(ArcGisHelpers.ETG_GetVersionString, 2) = "94" Then
                Dim pRasterPyramid As IRasterPyramid2 = pOutputRasterDataset
                If Not pRasterPyramid.Present Then pRasterPyramid.Create()
            Else
                Dim pRasterPyramid As IRasterPyramid = pOutputRasterDataset
                If Not pRasterPyramid.Present Then pRasterPyramid.Create()
            End If

            LogFile.ET_WriteLogEntry("The watershed raster was created.", Me.IGPFunction_DisplayName, True)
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
                Dim pParam As IGPParameterEdit = New GPParameter
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input D8 Flow Direction Raster"
                pParam.Enabled = True
                pParam.Name = "inflow_direction"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParams.Add(pParam)

                pParam = New GPParameter
                pParam.DataType = New DERasterDatasetType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "Output Watershed Raster"
                pParam.Enabled = True
                pParam.Name = "out_raster"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParams.Add(pParam)

                ' Pour points may be points or polygons.
                pParam = New GPParameter
                Dim pFCDomain As IGPFeatureClassDomain = New GPFeatureClassDomain
                pFCDomain.AddType(esriGeometryType.esriGeometryPoint)
                pFCDomain.AddType(esriGeometryType.esriGeometryPolygon)
                pParam.DataType = New GPFeatureLayerType
                pParam.Domain = pFCDomain
                pParam.Value = New GPFeatureLayer
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input Pour Point Features (optional)"
                pParam.Enabled = True
                pParam.Name = "in_pour_points"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParams.Add(pParam)

                ' Only numeric fields identify pour points.
                pParam = New GPParameter
                Dim pFieldDomain As IGPFieldDomain = New GPFieldDomain
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                pParam.DataType = New FieldType
                pParam.Domain = pFieldDomain
                pParam.Value = New Field
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Pour Point Field"
                pParam.Enabled = True
                pParam.AddDependency("in_pour_points")
                pParam.Name = "pour_point_field"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParams.Add(pParam)

                Return pParams
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate
        Dim pGPMessages As IGPMessages = New GPMessages
        Dim nPixelType As Integer
        Dim pDEDataset As IDEGeoDataset
        Dim pEnv As IEnvelope = Nothing
        Dim pSR As ISpatialReference = Nothing
        Try
            m_pInputParams = IGPFunction_ParameterInfo
            pGPMessages = m_pGPUtilities.InternalValidate(m_pInputParams, paramvalues, updateValues, True, envMgr)

            For iIdx = 0 To m_pInputParams.Count - 1
                Dim pGPParam As IGPParameter = m_pInputParams.Element(iIdx)
                Dim pValueParam As IGPParameter = paramvalues.Element(iIdx)
                m_pValue = m_pGPUtilities.UnpackGPValue(pValueParam)
                If m_pValue.IsEmpty Then
                    ' Pour points without their identifier field cannot be told apart.
                    If iIdx = 3 AndAlso Not m_pGPUtilities.UnpackGPValue(paramvalues.Element(2)).IsEmpty Then
                        pGPMessages.ReplaceError(iIdx, 2, pGPParam.DisplayName & " is required with pour point features.")
                    End If
                    Continue For
                End If

                Dim strText As String = m_pValue.GetAsText
                If iIdx < 2 AndAlso strText.Contains(g_strNonMemTag) Then
                    strText = WorkspaceTypeResolver.ETG_RemoveMemTagFromPath(strText)
                    m_pValue.SetAsText(strText)
                End If
                If iIdx = 0 Then
                    ' The output takes the extent and spatial reference of the flow direction raster.
                    If m_pGPUtilities.Exists(m_pValue) Then
                        Dim pInputRaster As IRaster = OpenRaster(m_pValue).CreateFullRaster
                        Dim pOutputGeoDataset As IGeoDataset = pInputRaster
                        pEnv = pOutputGeoDataset.Extent
                        pSR = pOutputGeoDataset.SpatialReference
                        RasterOperations.ETG_GetPixelType(pInputRaster, nPixelType)
                        If nPixelType <= 3 Or nPixelType >= 10 Then
                            pGPMessages.ReplaceError(iIdx, 2, pGPParam.Name + g_msgInvalidInputPixelType)
                        End If
                    Else
                        pDEDataset = m_pValue
                        pEnv = pDEDataset.Extent
                        pSR = pDEDataset.SpatialReference
                    End If
                ElseIf iIdx = 1 Then
                    Dim strPath As String = String.Empty, strName As String = String.Empty, strExt As String = String.Empty
                    Dim bException As Boolean = False
                    Dim bAcceptAllFormats As Boolean = True
                    Dim strExstRaster As String = TempRasterManager.ETG_IsValidRasterName(strText, strPath, strName, strExt, bException, bAcceptAllFormats)
                    If strExstRaster <> g_strSuccess Then
                        If Not bException Then
                            pGPMessages.ReplaceError(iIdx, 2, pGPParam.DisplayName & strExstRaster)
                            Exit For
                        ElseIf Not bAcceptAllFormats Then
                            pGPMessages.ReplaceError(iIdx, 2, pGPParam.DisplayName & g_msgInvalidRasterType)
                            Exit For
                        End If
                    End If
                    Dim pInRD As IClone = m_pValue
                    pDEDataset = pInRD.Clone
                    pDEDataset.Extent = pEnv
                    pDEDataset.SpatialReference = pSR
                    Dim pDERD As IDERasterDataset = pDEDataset
                    pDERD.BandCount = 1
                    m_pGPUtilities.PackGPValue(pDERD, pValueParam)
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
            Return "Watershed"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            Return NameFactory.GetNameObject(92)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 1120
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & msgGPHelpDoc
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "ETS_Watershed.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return "ETS_Watershed"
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
        Return New IXLABEXWatershed()
    End Function
End Class
End Namespace
