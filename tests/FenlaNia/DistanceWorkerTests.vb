Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.GDAL
Imports FieldType = OSGeo.OGR.FieldType
Imports ModuleFlags = RasterTools.ModuleFlags

Namespace FenlaNiaTests
''' <summary>The distance, allocation and cost workers of ModuleFlags. Sources at the centres of cells (0, 0) and (4, 4)
''' of 10 m cells give a 5 by 5 grid with top left (1000, 2000), the half cell added below and left of the points.</summary>
<TestFixture>
Public Class DistanceWorkerTests : Inherits WorkerFixture
    Private ReadOnly D As Double = 10 * Math.Sqrt(2)

    ' Values 7 and 9 in V, weights 1 and 3 in W.
    Private Function Sources() As IFeatureClass
        Dim pFC As IFeatureClass = CellPoints("src", {{0, 0}, {4, 4}}, {7, 9})
        AddField(Out("src.shp"), "W", FieldType.OFTReal, {1, 3})
        Return pFC
    End Function

    ' A 5 by 5 cost raster of 1 with a nodata barrier on cell 7 (column 2, row 1).
    Private Function Cost() As IRasterDataset2
        Dim c() As Single = Enumerable.Repeat(1.0F, 25).ToArray()
        c(7) = -9999
        WriteTif(Out("cost.tif"), 5, 5, c, DataType.GDT_Float32, Grid(1000, 2000, 10), -9999)
        Return RasterOf("cost.tif")
    End Function

    <Test>
    Public Sub EuclideanDistanceAndDirection()
        Dim sMsg As String = String.Empty, pSrc As IFeatureClass = Sources()
        Dim dist() As Single = Cells(ModuleFlags.ETG_CreateTempRaster(pSrc, Out("dist.tif"), 10, sMsg), sMsg)
        Assert.AreEqual(25, dist.Length)
        Assert.AreEqual(0, dist(0), 0.001) : Assert.AreEqual(10, dist(1), 0.001) : Assert.AreEqual(2 * D, dist(12), 0.001)
        ' Cell (1, 0) lies east of its source: the way back points west.
        Dim dir() As Single = Cells(ModuleFlags.ET_DistanceMapping_EucledeanDirection(pSrc, Out("dir.tif"), 10, sMsg), sMsg)
        Assert.AreEqual(270, dir(1), 0.001)
    End Sub

    <Test>
    Public Sub AllocationToNearestAndWeightedSource()
        Dim sMsg As String = String.Empty, pSrc As IFeatureClass = Sources()
        Dim near() As Single = Cells(ModuleFlags.ETG_Voronoi(pSrc, Out("alloc.tif"), 10, "V", sMsg), sMsg)
        Assert.AreEqual(7, near(1)) : Assert.AreEqual(9, near(23))
        ' Weight 3 shrinks the region of 9 to the cells next to it; cell 18 lies as far from both and is left out. The
        ' tool's cell reference coordinates (here the centre of cell 0) are no cell size: the cells are the default 10 m.
        Dim weighted() As Single = Cells(ModuleFlags.ETG_Voronoi_Polygons(pSrc, Out("wv.tif"), "V", "W", 1005, 1995, sMsg), sMsg)
        Assert.AreEqual({19, 23, 24}, Enumerable.Range(0, 25).Where(Function(i) i <> 18 And weighted(i) = 9).ToArray())
    End Sub

    <Test>
    Public Sub CostFromWeightedSources()
        ' The tools' optional data area and cell size left empty (0): the cells take the default size for the sources'
        ' 40 by 40 m extent, 10 m.
        Dim sMsg As String = String.Empty, pSrc As IFeatureClass = Sources()
        Dim alloc() As Single = Cells(ModuleFlags.CreateNewRaster(pSrc, Out("ca.tif"), "V", "W", 0, 0, sMsg), sMsg)
        Assert.AreEqual({19, 23, 24}, Enumerable.Range(0, 25).Where(Function(i) alloc(i) = 9).ToArray())
        Dim dist() As Single = Cells(ModuleFlags.GetNewCostDistanceSourceRasterDataset(pSrc, Out("cd.tif"), "W", 0, 0, sMsg), sMsg)
        Assert.AreEqual(40, dist(4), 0.0001) : Assert.AreEqual(30, dist(23), 0.0001)
    End Sub

    <Test>
    Public Sub CostOverACostRaster()
        ' The cut-off left empty (0) spreads without limit.
        Dim sMsg As String = String.Empty, pCost As IRasterDataset2 = Cost()
        Dim alloc() As Single = Cells(ModuleFlags.GPCostAllocationRaster(Sources(), pCost, Out("car.tif"), "V", 0, sMsg), sMsg)
        Assert.AreEqual(7, alloc(6)) : Assert.AreEqual(9, alloc(18)) : Assert.AreEqual(Int16.MinValue, alloc(7))
        Dim pOne As IFeatureClass = CellPoints("one", {{2, 2}}, {1})
        Dim dist() As Single = Cells(ModuleFlags.ETG_CostDistanceRasterFromPtCount(pOne, pCost, Out("cdr.tif"), 0, sMsg), sMsg)
        Assert.AreEqual(0, dist(12), 0.0001)
        Assert.AreEqual(2 * D, dist(2), 0.0001, "straight north is blocked")
    End Sub
End Class
End Namespace
