' ModuleFlags: distance, allocation and cost surfaces from source features by the Hydrology engine.
Imports DormeRia
Imports ESRI.ArcGIS.Geodatabase
Imports OSGeo.GDAL
Imports Hydro = Hydrology

Namespace RasterTools
Partial Friend Module ModuleFlags

    ' Opens the sources with the value field sField and runs an engine step into a new raster of dCell over them
    ' (createFromLayer as gi* calls it); eType Unknown takes the type of the field, Int16 or Int32 by its largest
    ' value when bAllocation.
    Private Function SourceStep(ByVal pFC As IFeatureClass, ByVal sField As String, ByVal sOut As String, ByVal dCell As Double, ByVal eType As DataType, _
                                ByVal bAllocation As Boolean, ByVal work As Func(Of clsLayer, clsRaster, Boolean), ByRef sMsg As String) As IRasterDataset2
        Dim oLayer As clsLayer = Nothing, dNoData As Double = NoDataOf(eType)
        Try
            oLayer = New clsLayer(DatasetFile(pFC), sField, String.Empty)
            If bAllocation Then
                eType = AllocationType(oLayer, sField) : dNoData = NoDataOf(eType)
            ElseIf eType = DataType.GDT_Unknown Then
                eType = FieldRasterType(oLayer, sField, dNoData)
                If eType = DataType.GDT_Unknown Then Throw New ArgumentException("The field " & sField & " holds no numbers.")
            End If
        Catch ex As Exception
            Release({oLayer})
            sMsg = ex.Message : Return Nothing
        End Try
        Return RunStep(sOut, Function() NewRasterFromLayer(sOut, oLayer, Nothing, dCell, eType, dNoData), Function(o) work(oLayer, o), sMsg, oLayer)
    End Function

    ' Straight-line distance to the nearest source (giEucledeanDistance).
    Friend Function ET_DistanceMapping_EucledeanDistance(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep(pFC, String.Empty, sOut, dCell, DataType.GDT_Float32, False, Function(l, o) Hydro.DistanceTools.ETR_EuclideanDistance(l, o, Nothing), sMsg)
    End Function

    Friend Function ETG_CreateTempRaster(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_DistanceMapping_EucledeanDistance(pFC, sOut, dCell, sMsg)
    End Function

    ' Direction in degrees to the nearest source (giEucledeanDirection).
    Friend Function ET_DistanceMapping_EucledeanDirection(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep(pFC, String.Empty, sOut, dCell, DataType.GDT_Float32, False, Function(l, o) Hydro.DistanceTools.ETR_EuclideanDirection(l, o, Nothing), sMsg)
    End Function

    Friend Function ETG_GPWeight(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_DistanceMapping_EucledeanDirection(pFC, sOut, dCell, sMsg)
    End Function

    ' The value of sIDField of the nearest source (giEucledeanAllocation).
    Friend Function ET_Allocation_VoronoiAllocation(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByVal sIDField As String, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep(pFC, sIDField, sOut, dCell, DataType.GDT_Unknown, False, Function(l, o) Hydro.DistanceTools.ETR_EuclideanAllocation(l, o, Nothing), sMsg)
    End Function

    Friend Function ETG_Voronoi(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByVal sIDField As String, ByRef sMsg As String) As IRasterDataset2
        Return ET_Allocation_VoronoiAllocation(pFC, sOut, dCell, sIDField, sMsg)
    End Function

    ' The value of sIDField of the source nearest by distance weighted with sWeightField (giWeightedVoronoi).
    Friend Function ET_Allocation_WeightedVoronoiAllocation(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sIDField As String, ByVal sWeightField As String, _
                                                            ByVal dCell As Double, ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep(pFC, sIDField, sOut, dCell, DataType.GDT_Unknown, True, Function(l, o) Hydro.RasterConversions.ETR_WeightedVoronoi(l, o, sWeightField, dCutOff, Nothing), sMsg)
    End Function

    ' The tool's cell reference coordinates are no cell size and no cut-off: the cells take the default size for the
    ' sources (GridHelpers.ETG_GetDefaultCellSize) and the regions spread without limit.
    Friend Function ETG_Voronoi_Polygons(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sIDField As String, ByVal sWeightField As String, _
                                         ByVal dCellX As Double, ByVal dCellY As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_Allocation_WeightedVoronoiAllocation(pFC, sOut, sIDField, sWeightField, GridHelpers.ETG_GetDefaultCellSize(pFC), 0, sMsg)
    End Function

    ' The source of least accumulated cost, the costs of the sources weighted with sWeightField (giCostAllocSource).
    Friend Function ET_CostAllocationSource(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sIDField As String, ByVal sWeightField As String, _
                                            ByVal dCell As Double, ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep(pFC, sIDField, sOut, dCell, DataType.GDT_Unknown, True, Function(l, o) Hydro.CostDistanceModule.ETR_CostAllocationSource(l, o, sWeightField, dCutOff, Nothing), sMsg)
    End Function

    ' The tool's search radius is the cut-off; its data area is no cell size, so the cells take the default size for the
    ' sources (GridHelpers.ETG_GetDefaultCellSize).
    Friend Function CreateNewRaster(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sIDField As String, ByVal sWeightField As String, _
                                    ByVal dSearchRadius As Double, ByVal dDataArea As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_CostAllocationSource(pFC, sOut, sIDField, sWeightField, GridHelpers.ETG_GetDefaultCellSize(pFC), dSearchRadius, sMsg)
    End Function

    ' Least accumulated cost to the sources, the costs taken from sWeightField (giCostDistSource).
    Friend Function ET_CostDistanceSource(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sWeightField As String, ByVal dCell As Double, _
                                          ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep(pFC, sWeightField, sOut, dCell, DataType.GDT_Float32, False, Function(l, o) Hydro.CostDistanceModule.ETR_CostDistanceSource(l, o, dCutOff, Nothing), sMsg)
    End Function

    ' The tool's optional cell size left empty (0) takes the default size for the sources.
    Friend Function GetNewCostDistanceSourceRasterDataset(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sWeightField As String, ByVal dCutOff As Double, _
                                                          ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        If dCell = 0 Then dCell = GridHelpers.ETG_GetDefaultCellSize(pFC)
        Return ET_CostDistanceSource(pFC, sOut, sWeightField, dCell, dCutOff, sMsg)
    End Function

    ' Runs an engine step from the sources and the cost raster into a new raster on the cost raster's grid.
    Private Function CostStep(ByVal pFC As IFeatureClass, ByVal sField As String, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal bAllocation As Boolean, _
                              ByVal work As Func(Of clsLayer, clsRaster, clsRaster, Boolean), ByRef sMsg As String) As IRasterDataset2
        Dim oLayer As clsLayer = Nothing, oCost As clsRaster, eType As DataType = DataType.GDT_Float32
        Try
            oLayer = New clsLayer(DatasetFile(pFC), sField, String.Empty)
            oCost = New clsRaster(DatasetFile(pCost))
            If bAllocation Then eType = AllocationType(oLayer, sField)
        Catch ex As Exception
            Release({oLayer})
            sMsg = ex.Message : Return Nothing
        End Try
        Return RunStep(sOut, Function() NewRasterLike(sOut, oCost, eType, NoDataOf(eType)), Function(o) work(oLayer, o, oCost), sMsg, oLayer, oCost)
    End Function

    ' The source of least accumulated cost over the cost raster (giCostAllocRaster); a cut-off of 0 is no limit, as in the
    ' source forms of the engine.
    Friend Function ET_CostAllocationRaster(ByVal pFC As IFeatureClass, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal sIDField As String, _
                                            ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        If dCutOff = 0 Then dCutOff = Single.MaxValue
        Return CostStep(pFC, sIDField, pCost, sOut, True, Function(l, o, c) Hydro.CostDistanceModule.ETR_CostAllocationRaster(l, o, c, dCutOff, Nothing), sMsg)
    End Function

    Friend Function GPCostAllocationRaster(ByVal pFC As IFeatureClass, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal sIDField As String, _
                                           ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_CostAllocationRaster(pFC, pCost, sOut, sIDField, dCutOff, sMsg)
    End Function

    ' Least accumulated cost to the sources over the cost raster (giCostDistRaster); a cut-off of 0 is no limit.
    Friend Function ET_CostDistanceRaster(ByVal pFC As IFeatureClass, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        If dCutOff = 0 Then dCutOff = Single.MaxValue
        Return CostStep(pFC, String.Empty, pCost, sOut, False, Function(l, o, c) Hydro.CostDistanceModule.ETR_CostDistanceRaster(l, o, c, dCutOff, Nothing), sMsg)
    End Function

    Friend Function ETG_CostDistanceRasterFromPtCount(ByVal pFC As IFeatureClass, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_CostDistanceRaster(pFC, pCost, sOut, dCutOff, sMsg)
    End Function

End Module
End Namespace
