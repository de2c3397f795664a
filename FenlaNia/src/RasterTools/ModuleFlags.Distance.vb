' ModuleFlags: distance, allocation and cost surfaces from source features by the Hydrology engine.
Imports DormeRia
Imports ESRI.ArcGIS.Geodatabase
Imports OSGeo.GDAL
Imports Hydro = Hydrology

Namespace RasterTools
Partial Friend Module ModuleFlags

    ' The sources of pFC with the value field sField, opened as gi* opens them for createFromLayer, or Nothing with the
    ' reason in sMsg; eType Unknown becomes the type of the field, Int16 or Int32 by its largest value when bAllocation,
    ' and dNoData gets the nodata of eType.
    Private Function OpenSources(ByVal pFC As IFeatureClass, ByVal sField As String, ByVal bAllocation As Boolean, ByRef eType As DataType, _
                                 ByRef dNoData As Double, ByRef sMsg As String) As clsLayer
        Dim oLayer As clsLayer = Nothing
        dNoData = NoDataOf(eType)
        Try
            oLayer = New clsLayer(DatasetFile(pFC), sField, String.Empty)
            If bAllocation Then
                eType = AllocationType(oLayer, sField)
                dNoData = NoDataOf(eType)
            ElseIf eType = DataType.GDT_Unknown Then
                eType = FieldRasterType(oLayer, sField, dNoData)
                If eType = DataType.GDT_Unknown Then Throw New ArgumentException("The field " & sField & " holds no numbers.")
            End If
        Catch ex As Exception
            Release({oLayer})
            sMsg = ex.Message
            Return Nothing
        End Try
        Return oLayer
    End Function

    ' Runs the engine step sStep from the sources of pFC (value field sField, opened by OpenSources with bAllocation and
    ' eType) into a new raster sOut of cells of dCell over their extent. sWeightField weights the sources of "voronoi"
    ' and "costallocation"; dRadius is the cut-off of those and of "costdistance", the radius of "density" and "idw";
    ' dFactor is the coefficient of "density" and the power of "idw"; iNumPoints the points of "idw".
    Private Function SourceStep(ByVal sStep As String, ByVal pFC As IFeatureClass, ByVal sField As String, ByVal bAllocation As Boolean, _
                                ByVal eType As DataType, ByVal sOut As String, ByVal dCell As Double, ByVal sWeightField As String, _
                                ByVal dRadius As Double, ByVal dFactor As Double, ByVal iNumPoints As Integer, ByRef sMsg As String) As IRasterDataset2
        Dim dNoData As Double
        Dim oLayer As clsLayer = OpenSources(pFC, sField, bAllocation, eType, dNoData, sMsg)
        If oLayer Is Nothing Then Return Nothing
        Dim oOut As clsRaster = Nothing
        Dim bOK As Boolean
        Try
            oOut = NewRasterFromLayer(sOut, oLayer, Nothing, dCell, eType, dNoData)
            Select Case sStep
                Case "distance"
                    bOK = Hydro.DistanceTools.ETR_EuclideanDistance(oLayer, oOut, Nothing)
                Case "direction"
                    bOK = Hydro.DistanceTools.ETR_EuclideanDirection(oLayer, oOut, Nothing)
                Case "allocation"
                    bOK = Hydro.DistanceTools.ETR_EuclideanAllocation(oLayer, oOut, Nothing)
                Case "voronoi"
                    bOK = Hydro.RasterConversions.ETR_WeightedVoronoi(oLayer, oOut, sWeightField, dRadius, Nothing)
                Case "costallocation"
                    bOK = Hydro.CostDistanceModule.ETR_CostAllocationSource(oLayer, oOut, sWeightField, dRadius, Nothing)
                Case "costdistance"
                    bOK = Hydro.CostDistanceModule.ETR_CostDistanceSource(oLayer, oOut, dRadius, Nothing)
                Case "contours"
                    bOK = Hydro.RasterConversions.ETR_ContoursToRaster(oLayer, oOut, False, Nothing)
                Case "density"
                    bOK = Hydro.RasterConversions.ETR_DensityRaster(oLayer, oOut, dRadius, dFactor, Nothing)
                Case "idw"
                    bOK = Hydro.RasterConversions.ETR_IDW(oLayer, oOut, dFactor, iNumPoints, dRadius, Nothing)
            End Select
            If bOK Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oLayer)
        End Try
        Return Nothing
    End Function

    ' Straight-line distance to the nearest source (giEucledeanDistance).
    Friend Function ET_DistanceMapping_EucledeanDistance(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep("distance", pFC, String.Empty, False, DataType.GDT_Float32, sOut, dCell, String.Empty, 0, 0, 0, sMsg)
    End Function

    Friend Function ETG_CreateTempRaster(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_DistanceMapping_EucledeanDistance(pFC, sOut, dCell, sMsg)
    End Function

    ' Direction in degrees to the nearest source (giEucledeanDirection).
    Friend Function ET_DistanceMapping_EucledeanDirection(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep("direction", pFC, String.Empty, False, DataType.GDT_Float32, sOut, dCell, String.Empty, 0, 0, 0, sMsg)
    End Function

    Friend Function ETG_GPWeight(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_DistanceMapping_EucledeanDirection(pFC, sOut, dCell, sMsg)
    End Function

    ' The value of sIDField of the nearest source (giEucledeanAllocation).
    Friend Function ET_Allocation_VoronoiAllocation(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByVal sIDField As String, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep("allocation", pFC, sIDField, False, DataType.GDT_Unknown, sOut, dCell, String.Empty, 0, 0, 0, sMsg)
    End Function

    Friend Function ETG_Voronoi(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal dCell As Double, ByVal sIDField As String, ByRef sMsg As String) As IRasterDataset2
        Return ET_Allocation_VoronoiAllocation(pFC, sOut, dCell, sIDField, sMsg)
    End Function

    ' The value of sIDField of the source nearest by distance weighted with sWeightField (giWeightedVoronoi).
    Friend Function ET_Allocation_WeightedVoronoiAllocation(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sIDField As String, ByVal sWeightField As String, _
                                                            ByVal dCell As Double, ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep("voronoi", pFC, sIDField, True, DataType.GDT_Unknown, sOut, dCell, sWeightField, dCutOff, 0, 0, sMsg)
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
        Return SourceStep("costallocation", pFC, sIDField, True, DataType.GDT_Unknown, sOut, dCell, sWeightField, dCutOff, 0, 0, sMsg)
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
        Return SourceStep("costdistance", pFC, sWeightField, False, DataType.GDT_Float32, sOut, dCell, String.Empty, dCutOff, 0, 0, sMsg)
    End Function

    ' The tool's optional cell size left empty (0) takes the default size for the sources.
    Friend Function GetNewCostDistanceSourceRasterDataset(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sWeightField As String, ByVal dCutOff As Double, _
                                                          ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        If dCell = 0 Then dCell = GridHelpers.ETG_GetDefaultCellSize(pFC)
        Return ET_CostDistanceSource(pFC, sOut, sWeightField, dCell, dCutOff, sMsg)
    End Function

    ' Runs the engine's cost allocation (bAllocation) or cost distance from the sources over the cost raster, with the
    ' cut-off dCutOff, into a new raster on the cost raster's grid.
    Private Function CostStep(ByVal pFC As IFeatureClass, ByVal sField As String, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal bAllocation As Boolean, _
                              ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Dim oLayer As clsLayer = Nothing, oCost As clsRaster, eType As DataType = DataType.GDT_Float32
        Try
            oLayer = New clsLayer(DatasetFile(pFC), sField, String.Empty)
            oCost = New clsRaster(DatasetFile(pCost))
            If bAllocation Then eType = AllocationType(oLayer, sField)
        Catch ex As Exception
            Release({oLayer})
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oOut As clsRaster = Nothing, bOK As Boolean
        Try
            oOut = NewRasterLike(sOut, oCost, eType, NoDataOf(eType))
            If bAllocation Then
                bOK = Hydro.CostDistanceModule.ETR_CostAllocationRaster(oLayer, oOut, oCost, dCutOff, Nothing)
            Else
                bOK = Hydro.CostDistanceModule.ETR_CostDistanceRaster(oLayer, oOut, oCost, dCutOff, Nothing)
            End If
            If bOK Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oLayer, oCost)
        End Try
        Return Nothing
    End Function

    ' The source of least accumulated cost over the cost raster (giCostAllocRaster); a cut-off of 0 is no limit, as in the
    ' source forms of the engine.
    Friend Function ET_CostAllocationRaster(ByVal pFC As IFeatureClass, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal sIDField As String, _
                                            ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        If dCutOff = 0 Then dCutOff = Single.MaxValue
        Return CostStep(pFC, sIDField, pCost, sOut, True, dCutOff, sMsg)
    End Function

    Friend Function GPCostAllocationRaster(ByVal pFC As IFeatureClass, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal sIDField As String, _
                                           ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_CostAllocationRaster(pFC, pCost, sOut, sIDField, dCutOff, sMsg)
    End Function

    ' Least accumulated cost to the sources over the cost raster (giCostDistRaster); a cut-off of 0 is no limit.
    Friend Function ET_CostDistanceRaster(ByVal pFC As IFeatureClass, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        If dCutOff = 0 Then dCutOff = Single.MaxValue
        Return CostStep(pFC, String.Empty, pCost, sOut, False, dCutOff, sMsg)
    End Function

    Friend Function ETG_CostDistanceRasterFromPtCount(ByVal pFC As IFeatureClass, ByVal pCost As IRasterDataset2, ByVal sOut As String, ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Return ET_CostDistanceRaster(pFC, pCost, sOut, dCutOff, sMsg)
    End Function

End Module
End Namespace
