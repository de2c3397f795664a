Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing tool that writes a single-band raster filled with one constant value. Parameters by
''' position: 0 output raster, 1 spatial reference, 2 extent layer, 3 extent, 4 cell size, 5 constant
''' value, 6 data type.
''' </summary>
Public Class IXLABEXConstantRaster
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground
    Private pGPValues As IGPValue
    Private pGPParameters As IArray
    Private pGPUtils As GPUtilities = New GPUtilitiesClass
    ' Last extent layer value seen by Validate; the extent is derived again only for a new value.
    Private prevInput As IGPValue = Nothing

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            CanRunInBackground = ArcGisHelpers.IsBackgroundAllowed()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "Constant Raster"
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_fullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateName(10), IName)
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_helpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 570
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_helpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_metadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "ETS_ConstantRaster.xml"
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "ETS_ConstantRaster"
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_dialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function esri_system_igpFunction_getRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function esri_system_igpFunction_isLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return (LookupTables2.IsGPExtensionLicensed())
    End Function

    Private Function NewParam(ByVal pType As IGPDataType, ByVal pValue As IGPValue, ByVal eDir As esriGPParameterDirection, _
                              ByVal sDisplay As String, ByVal sName As String, ByVal eType As esriGPParameterType) As IGPParameterEdit
        Dim pGpParam As IGPParameterEdit = New GPParameterClass
        pGpParam.DataType = pType
        pGpParam.Value = pValue
        pGpParam.Direction = eDir
        pGpParam.DisplayName = sDisplay
        pGpParam.Enabled = True
        pGpParam.Name = sName
        pGpParam.ParameterType = eType
        Return pGpParam
    End Function

    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim eIn As esriGPParameterDirection = esriGPParameterDirection.esriGPParameterDirectionInput
                Dim eReq As esriGPParameterType = esriGPParameterType.esriGPParameterTypeRequired
                Dim eOpt As esriGPParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Dim pArray As IArray = New ArrayClass
                pArray.Add(NewParam(New DERasterDatasetType, New DERasterDataset, esriGPParameterDirection.esriGPParameterDirectionOutput, "Output Constant Raster", "out_raster", eReq))
                pArray.Add(NewParam(New GPSpatialReferenceType, New GPSpatialReference, eIn, "Output Spatial Reference", "out_spatial_reference", eOpt))
                pArray.Add(NewParam(New DEGeoDatasetType, New ESRI.ArcGIS.DataSourcesFile.DELayer, eIn, "Extent Layer", "in_extent_layer", eOpt))
                Dim pGpParam As IGPParameterEdit = NewParam(New GPEnvelopeType, New GPEnvelope, eIn, "Output Extent", "out_extent", eReq)
                ' The dialog can offer the extent of the layer in parameter 2.
                pGpParam.AddDependency("in_extent_layer")
                pArray.Add(pGpParam)
                pArray.Add(NewParam(New GPDoubleType, New GPDouble, eIn, "Output Cell Size", "cell_size", eReq))
                pArray.Add(NewParam(New GPDoubleType, New GPDouble, eIn, "Constant Value", "constant_value", eReq))
                pGpParam = NewParam(New GPStringType, New GPString, eIn, "Output Data Type", "data_type", eReq)
                ' The worker takes the type in lower case: "single" or "integer".
                Dim pDomain As IGPCodedValueDomain = New GPCodedValueDomain
                pDomain.AddStringCode("Single", "Single")
                pDomain.AddStringCode("Integer", "Integer")
                pGpParam.Domain = pDomain
                pArray.Add(pGpParam)
                Return pArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Private Function esri_system_igpFunction_validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, _
    ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate
        Dim pOutMessages As IGPMessages = New GPMessagesClass
        Dim pParam As IGPParameter
        Dim pFeatureParam As IGPParameter = Nothing
        Dim pOutPutDS As IDEGeoDataset = Nothing
        Dim pSref As ISpatialReference = Nothing
        Dim pGPEnv As IGPEnvelope
        Try
            pGPParameters = ParameterInfo
            pOutMessages = pGPUtils.InternalValidate(pGPParameters, paramvalues, updateValues, True, envMgr)

            For i = 0 To pGPParameters.Count - 1
                pParam = pGPParameters.Element(i)
                pGPValues = pGPUtils.UnpackGPValue(paramvalues.Element(i))
                If pGPValues.IsEmpty Then Continue For

                Select Case i
                    Case 0      'Output raster; case 3 reuses pFeatureParam and pOutPutDS
                        pFeatureParam = paramvalues.Element(i)
                        Dim sTempName As String = String.Empty, sTempWS As String = String.Empty, sTempType As String = String.Empty
                        Dim bTempValid As Boolean = False
                        Dim sTempText As String = pGPValues.GetAsText()
                        If sTempText.Contains(EmbeddedResources.GetString(49799)) Then
                            sTempText = WorkspaceTypeResolver.ReplaceBadPathChars(sTempText)
                            pGPValues.SetAsText(sTempText)
                        End If
                        Dim bIsExistingResult As Boolean = True
                        Dim sResult As String = TempRasterManager.ETG_IsValidRasterName(sTempText, sTempName, sTempWS, sTempType, bTempValid, bIsExistingResult)
                        If sResult <> g_strSuccess Then
                            If Not bTempValid Then
                                pOutMessages.ReplaceError(i, 2, pParam.DisplayName & sResult)
                                Exit For
                            ElseIf Not bIsExistingResult Then
                                pOutMessages.ReplaceError(i, 2, pParam.DisplayName & EmbeddedResources.GetString(51285))
                                Exit For
                            End If
                        End If
                        pOutPutDS = DirectCast(DirectCast(pGPValues, IClone).Clone, IDEGeoDataset)

                    Case 1      'Output spatial reference
                        pSref = DirectCast(pGPValues, IGPSpatialReference).SpatialReference

                    Case 2      'Extent layer: fills the extent unless the user has set one
                        If pGPUtils.Exists(pGPValues) AndAlso prevInput IsNot pGPValues Then
                            prevInput = pGPValues
                            Dim pExtentParam As IGPParameter = paramvalues.Element(3)
                            If pExtentParam.Altered = False AndAlso pGPUtils.IsDatasetType(pGPValues) Then
                                Dim pGeoDS As IGeoDataset = pGPUtils.OpenDataset(pGPValues)
                                pGPEnv = New GPEnvelope
                                pGPEnv.Extent = pGeoDS.Extent
                                pGPUtils.PackGPValue(CType(pGPEnv, IGPValue), pExtentParam)
                                pOutMessages = pGPUtils.InternalValidate(pGPParameters, paramvalues, updateValues, True, envMgr)
                                If Not ArcGisHelpers.ET_CompareSrefs(pSref, pGeoDS.SpatialReference) Then pOutMessages.ReplaceWarning(i, EmbeddedResources.GetString(61441))
                            End If
                        End If

                    Case 3      'Output extent goes onto the output description
                        pGPEnv = TryCast(pGPValues, IGPEnvelope)
                        If pOutPutDS IsNot Nothing AndAlso pGPEnv IsNot Nothing AndAlso Not pGPEnv.Extent.IsEmpty Then
                            pOutPutDS.Extent = pGPEnv.Extent
                            pOutPutDS.SpatialReference = pSref
                            DirectCast(pOutPutDS, IDERasterDataset).BandCount = 1
                            pGPUtils.PackGPValue(DirectCast(pOutPutDS, IGPValue), pFeatureParam)
                        End If

                    Case 4, 5   'Cell size and constant value
                        If Not IsNumeric(pGPValues.GetAsText) Then
                            pOutMessages.ReplaceError(i, 2, pParam.Name & EmbeddedResources.GetString(51437))
                        ElseIf i = 4 AndAlso CDbl(pGPValues.GetAsText) <= 0.0# Then
                            pOutMessages.ReplaceError(i, 2, pParam.DisplayName & " must be greater than zero.")
                        End If
                End Select
            Next
            Return pOutMessages
        Catch ex As Exception
            pOutMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return pOutMessages
        End Try
    End Function

    Private Function ParamValue(ByVal iIdx As Integer) As IGPValue
        Dim pValue As IGPValue = DirectCast(pGPParameters.Element(iIdx), IGPParameter).Value
        If TypeOf pValue Is IGPVariable Then pValue = pGPUtils.UnpackGPValue(pValue)
        Return pValue
    End Function

    Private Sub esri_system_igpFunction_execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim pOutPutSref As ISpatialReference2
        Dim pOutPutEnvelope As IEnvelope = Nothing
        Dim pOutPutRasterDS As IRasterDataset2
        Try
            pGPParameters = paramvalues
            ArcGisHelpers.CheckGPExtensionLicense()

            'Output raster
            pGPValues = ParamValue(0)
            Dim sOutText0 As String = pGPValues.GetAsText
            Dim pGPSettings As IGeoProcessorSettings = DirectCast(envMgr, IGeoProcessorSettings)
            If pGPUtils.Exists(pGPValues) Then
                If pGPSettings.OverwriteOutput = True Then
                    message.AddWarning(sOutText0 & EmbeddedResources.GetString(50343))
                    pGPUtils.Delete(pGPValues)
                Else
                    message.AddError(2, sOutText0 & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            'Spatial reference; an empty one becomes an unknown coordinate system
            pGPValues = ParamValue(1)
            If pGPValues.IsEmpty Then
                pOutPutSref = New UnknownCoordinateSystem
            Else
                pOutPutSref = DirectCast(DirectCast(pGPValues, IGPSpatialReference).SpatialReference, ISpatialReference2)
            End If

            'Extent, cell size, constant value and data type
            pGPValues = ParamValue(3)
            If Not pGPValues.IsEmpty Then pOutPutEnvelope = DirectCast(pGPValues, IGPEnvelope).Extent
            Dim dCellSize As Double = CDbl(ParamValue(4).GetAsText)
            Dim sngConstValue As Single = CSng(ParamValue(5).GetAsText)
            Dim sDataType As String = ParamValue(6).GetAsText

            If Not LookupTables2.CheckOutExtension(LookupTables2.SpatialAnalystExtensionCode()) Then
                ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            Dim sTempRaster As String = EmbeddedResources.GetString(50592)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), Me.DisplayName, True)
            pOutPutRasterDS = ModuleFlags.CreateConstantRaster(sOutText0, LCase(sDataType), dCellSize, sngConstValue, pOutPutEnvelope, pOutPutSref, sTempRaster)
            If pOutPutRasterDS Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & sTempRaster)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sTempRaster, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            If Left(ArcGisHelpers.GetArcGisVersion(), 2) = EmbeddedResources.GetString(51486) Then
                Dim pOutPutPyramid = DirectCast(pOutPutRasterDS, IRasterPyramid2)
                If pOutPutPyramid.Present = False Then pOutPutPyramid.Create()
            Else
                Dim pOutPutPyramid = DirectCast(pOutPutRasterDS, IRasterPyramid)
                If pOutPutPyramid.Present = False Then pOutPutPyramid.Create()
            End If

            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), Me.DisplayName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
        Catch ex As Exception
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try
    End Sub

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXConstantRaster()
    End Function
End Class
End Namespace
