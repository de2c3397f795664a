' WorkerAliases: the names under which ETSCore, the point statistics tool and the wizards call the raster, TIN and volume workers.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Friend Module WorkerAliases

#Region "TINs (ETSCore)"
    Friend Function ETG_BuildEsriTin(ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByVal sZField As String, ByVal sType As String, ByRef sMsg As String) As ITin
        Return ConversionFlags.ET_BuildTin(pFC, sOutTin, sZField, sType, sMsg)
    End Function

    Friend Function ETG_BuildPolygonZTin(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sHeightField As String, ByVal dAz As Double, ByVal dAlt As Double, _
                                         ByRef sMsg As String) As IFeatureClass
        Return ConversionFlags.ET_CreatePolygonTIN(pFC, sOut, sHeightField, dAz, dAlt, sMsg)
    End Function

    Friend Function ETG_ModifyEsriTin(ByVal sTinName As String, ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByVal pTinDs As IGeoDataset, _
                                      ByVal sHeightField As String, ByVal sMode As String, ByRef sMsg As String) As ITin
        Return ConversionFlags.ET_ModifyESRITIN(sTinName, pFC, sOutTin, pTinDs, sHeightField, sMode, sMsg)
    End Function

    ' The PolygonZ TIN comes first here, second in the worker.
    Friend Function ETG_ModifyPolygonZTin(ByVal pZTin As IFeatureClass, ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sHeightField As String, _
                                          ByVal dAz As Double, ByVal dAlt As Double, ByRef sMsg As String) As IFeatureClass
        Return ConversionFlags.ET_ModifyPolygonWithZTIN(pFC, pZTin, sOut, sHeightField, dAz, dAlt, sMsg)
    End Function

    Friend Function ETG_ESRITin2PolygonZTin(ByVal sTinName As String, ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, _
                                            ByRef sMsg As String) As IFeatureClass
        Return ConversionFlags.EsriTINToPolygon(sTinName, pSRef, sOut, dAz, dAlt, sMsg)
    End Function
#End Region

#Region "Rasters from features"
    Friend Function ETG_ContoursToRaster(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sField As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ModuleFlags.ETS_ContourToRaster(pFC, sOut, sField, dCell, sMsg)
    End Function

    Friend Function ETG_CreateRasterDs(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sField As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ModuleFlags.ETS_ContourToRaster(pFC, sOut, sField, dCell, sMsg)
    End Function

    Friend Function ETG_IDW(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sField As String, ByVal dCell As Double, ByVal dPower As Double, _
                            ByVal iNumPoints As Integer, ByVal dCutoff As Double, ByRef sMsg As String) As IRasterDataset2
        Return ModuleFlags.CreateIdwRaster(pFC, sOut, sField, dCell, dPower, iNumPoints, dCutoff, sMsg)
    End Function

    Friend Function ETG_Density(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sField As String, ByVal dCell As Double, ByVal dRadius As Double, _
                                ByVal dCoef As Double, ByRef sMsg As String) As IRasterDataset2
        Return ModuleFlags.ETG_Densities(pFC, sOut, sField, dCell, dRadius, dCoef, sMsg)
    End Function

    ' The distance to the nearest source does not depend on the order of the sources, so the sort field is not used.
    Friend Function ETGet_GridDistance(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByVal sSortField As String, ByRef sMsg As String) As IRasterDataset2
        Return ModuleFlags.ET_DistanceMapping_EucledeanDistance(pFC, sOut, dCell, sMsg)
    End Function

    ' The wizard asks no field for allocation; the cells take the first numeric field of the sources (the "Id" of a shapefile).
    Friend Function ETGet_GridAllocation(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Dim eNumeric() As esriFieldType = {esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble}
        Dim sField As String = String.Empty
        For i As Integer = 0 To pFC.Fields.FieldCount - 1
            If Array.IndexOf(eNumeric, pFC.Fields.Field(i).Type) >= 0 Then
                sField = pFC.Fields.Field(i).Name
                Exit For
            End If
        Next
        Return ModuleFlags.ET_Allocation_VoronoiAllocation(pFC, sOut, dCell, sField, sMsg)
    End Function

    Friend Function ETGet_GridDirection(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ModuleFlags.ET_DistanceMapping_EucledeanDirection(pFC, sOut, dCell, sMsg)
    End Function
#End Region

#Region "Raster edits and hydrology"
    Friend Function ETG_CalcFocalStats(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sStats As String, ByVal sNeighborhood As String, _
                                       ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Return ModuleFlags.FM_FocalStatistics(pIn, sOut, sStats, sNeighborhood, iSize, sMsg)
    End Function

    Friend Function ET_NegateRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return ModuleFlags.InvertRaster(pIn, sOut, sMsg)
    End Function

    ' The D8 directions come first here, second in the worker.
    Friend Function ETG_DoStreamLink(ByVal pDir As IRasterDataset2, ByVal pStream As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return ModuleFlags2.AppStreamLink(pStream, pDir, sOut, sMsg)
    End Function
#End Region

#Region "Features on surfaces"
    Friend Function ET_CreateSurfaceFromFeaturesTIN(ByVal pFC As IFeatureClass, ByVal pTin As ITin, ByVal sOut As String, ByVal bVertex As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ConversionFlags.ETG_AddFeaturesTo3DTin(pFC, pTin, sOut, bVertex, sMsg)
    End Function

    Friend Function ET_CreateSurfaceFromFeaturesFLAT(ByVal pFC As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOut As String, ByVal bVertex As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ConversionFlags.ETG_AddFeaturesToPolygonZTin(pFC, pZTin, sOut, bVertex, sMsg)
    End Function

    Friend Function ET_CreateSurfaceFromFeaturesRaster(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dSample As Double, ByRef sMsg As String) As IFeatureClass
        Return ModuleFlags.ETG_AddFeaturesToRaster(pFC, pIn, sOut, dSample, sMsg)
    End Function
#End Region

#Region "Volumes against a level (cut and fill of each triangle inside the polygons)"
    Friend Function ETS_VolumePolygonsEsriTinForLevel(ByVal pFC As IFeatureClass, ByVal pTin As ITin, ByVal sOut As String, ByVal dLevel As Double, _
                                                      ByVal sLevelField As String, ByRef sMsg As String) As IFeatureClass
        Return TinVolumeCalculator.ET_CutFillEsriTin(pFC, pTin, sOut, dLevel, sLevelField, sMsg)
    End Function

    Friend Function ETS_VolumePolygonsETTinForLevel(ByVal pFC As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOut As String, ByVal dLevel As Double, _
                                                    ByVal sLevelField As String, ByRef sMsg As String) As IFeatureClass
        Return TinVolumeCalculator.ET_CutFillPolygonZTin(pFC, pZTin, sOut, dLevel, sLevelField, sMsg)
    End Function
#End Region

#Region "Point statistics (tool)"
    ' The fields ETR_PointStatistics gives every output point, after its prefix and "_" (COUNT whole numbers, the rest
    ' real); integer rasters also get MAJORITY, MINORITY and VARIETY.
    Private ReadOnly PointStatFields() As String = {"VALUE", "COUNT", "SUM", "MIN", "MAX", "RANGE", "MEAN", "MEDIAN", "STD"}

    ' The most bins a histogram output may ask for (the tool's message: "should be 25 or less").
    Private Const MaxHistogramBins As Integer = 25

    ' The worker's statistics over the square of iSize cells around each point; the tool's statistic (Mean or Median)
    ' of that square goes to the SURF_Z field its schema announces, named after sPrefix as the tool shortens it.
    Friend Function ETX_CreatePointStatistics(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sStatistic As String, _
                                              ByVal iSize As Integer, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Dim pOut As IFeatureClass = ModuleFlags.FM_PointStatistics(pFC, pIn, sOut, "square", iSize, sPrefix, sMsg)
        If pOut Is Nothing Then Return Nothing
        Dim sSurfField As String = "SURF_Z"
        If Len(sPrefix) > 0 Then sSurfField = Left(sPrefix, 3) & "_" & sSurfField
        Dim pField As IFieldEdit = New FieldClass
        pField.Name = sSurfField
        pField.Type = esriFieldType.esriFieldTypeDouble
        pOut.AddField(pField)
        Dim iFrom As Integer = pOut.FindField(sPrefix & "_" & UCase(sStatistic))
        Dim iTo As Integer = pOut.FindField(sSurfField)
        Dim pFeatures As New List(Of IFeature)
        Dim pCursor As IFeatureCursor = pOut.Search(Nothing, False)
        Dim pFeature As IFeature = pCursor.NextFeature
        Do Until pFeature Is Nothing
            pFeatures.Add(pFeature)
            pFeature = pCursor.NextFeature
        Loop
        For Each pFeature In pFeatures
            pFeature.Value(iTo) = pFeature.Value(iFrom)
            pFeature.Store()
        Next
        Return pOut
    End Function

    ' The output's schema before the run: the worker's fields for the empty prefix ("_VALUE", ...) added to pNewFields.
    Friend Function ETG_SetFieldsStats(ByVal pNewFields As IFieldsEdit) As IFields
        For Each sStat As String In PointStatFields
            If pNewFields.FindField("_" & sStat) >= 0 Then Continue For
            Dim eType As esriFieldType = esriFieldType.esriFieldTypeDouble
            If sStat = "COUNT" Then eType = esriFieldType.esriFieldTypeInteger
            pNewFields.AddField(New FieldClass With {.Name = "_" & sStat, .Type = eType})
        Next
        Return pNewFields
    End Function

    ' The schema of a histogram output: the count of cells in each bin, "_BIN1" up to the most bins a histogram may have.
    Friend Function ETG_SetFieldsHistogram(ByVal pNewFields As IFieldsEdit) As IFields
        Dim pField As IFieldEdit
        Dim iBin As Integer
        For iBin = 1 To MaxHistogramBins
            If pNewFields.FindField("_BIN" & iBin) < 0 Then
                pField = New FieldClass
                pField.Name = "_BIN" & iBin
                pField.Type = esriFieldType.esriFieldTypeInteger
                pNewFields.AddField(pField)
            End If
        Next
        Return pNewFields
    End Function

    ' The bin count a histogram output gives after its statistic ("histogram12" asks for 12 bins): False when the name
    ' gives none, so there is nothing to check; else True, with bGood False when it asks for more than MaxHistogramBins.
    Friend Function ETG_ValidHistogram(ByVal sName As String, ByRef bGood As Boolean) As Boolean
        Dim sBase As String = IO.Path.GetFileNameWithoutExtension(WorkspaceTypeResolver.RemoveQuotes(sName))
        Dim sBins As String = Mid(sBase, Len(sBase.TrimEnd("0123456789".ToCharArray())) + 1)
        If sBins = String.Empty Then Return False
        bGood = CDbl(sBins) <= MaxHistogramBins
        Return True
    End Function
#End Region

End Module
End Namespace
