Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace HydrologyTests
' giCostDistRaster, giCostAllocRaster, giCostDistSource, giCostAllocSource and giWeightedVoronoi through their engine
' calls on a 5 by 5 grid of 10 m cells; the cost raster holds 1 everywhere but a nodata barrier at (2,1).
<TestFixture>
Public Class CostDistanceTests
    Private sDir As String
    Private Const D As Double = 14.1421356

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("cost")
    End Sub

    <TearDown>
    Public Sub Clean()
        RemoveFolder(sDir)
    End Sub

    ' A point shapefile with points at the centres of cells (col, row) and a field V.
    Private Function Points(ByVal cells(,) As Integer, ByVal values() As Double, Optional ByVal eField As FieldType = FieldType.OFTInteger) As String
        Dim pts(cells.GetUpperBound(0)) As Geometry
        For i As Integer = 0 To pts.Length - 1
            pts(i) = MakePoint(1005 + 10 * cells(i, 0), 1995 - 10 * cells(i, 1))
        Next
        Return WriteShape(Path.Combine(sDir, "src.shp"), wkbGeometryType.wkbPoint, pts, "V", eField, values)
    End Function

    Private Function CostRaster() As clsRaster
        Dim cost() As Single = Enumerable.Repeat(1.0F, 25).ToArray()
        cost(7) = -9999
        Return FloatRaster(Path.Combine(sDir, "cost.tif"), 5, 5, cost, 10)
    End Function

    ' Runs job(layer, output) on an output of the test grid made as gi* makes it; the output as read back.
    Private Function Run(ByVal oLayer As clsLayer, ByVal eType As DataType, ByVal dNoData As Double, ByVal job As Func(Of clsLayer, clsRaster, Boolean)) As Single()
        Dim oOut As clsRaster = OutputGrid(Path.Combine(sDir, "out.tif"), 1000, 2000, 10, 5, 5, eType, dNoData)
        Dim bOK As Boolean = job(oLayer, oOut)
        oOut.CloseDataset()
        oLayer.finalise()
        Assert.IsTrue(bOK)
        Return ReadSingles(Path.Combine(sDir, "out.tif"))
    End Function

    <Test>
    Public Sub CostDistanceGoesRoundTheBarrier()
        Dim oCost As clsRaster = CostRaster()
        Assert.AreEqual(1, oCost.getMinValue(), "giCostDistRaster's guard: the least cost, nodata left out, is above 0")
        Dim r() As Single = Run(OpenLayer(Points({{2, 2}}, {1})), DataType.GDT_Float32, Single.MinValue,
                                Function(l, o) CostDistanceModule.ETR_CostDistanceRaster(l, o, oCost, 1000, Nothing))
        Assert.AreEqual(0, r(12), 0.0001)
        Assert.AreEqual(10, r(13), 0.0001)
        Assert.AreEqual(D, r(6), 0.0001)
        Assert.AreEqual(2 * D, r(0), 0.0001)
        Assert.AreEqual(2 * D, r(2), 0.0001, "straight north is blocked, so two diagonal steps")
        Assert.AreEqual(Single.MinValue, r(7), "the barrier is not reached")
    End Sub

    <Test>
    Public Sub CostDistanceStopsAtCutOff()
        Dim oCost As clsRaster = CostRaster()
        Dim r() As Single = Run(OpenLayer(Points({{2, 2}}, {1})), DataType.GDT_Float32, Single.MinValue,
                                Function(l, o) CostDistanceModule.ETR_CostDistanceRaster(l, o, oCost, 15, Nothing))
        Assert.AreEqual({6, 8, 11, 12, 13, 16, 17, 18}, Enumerable.Range(0, 25).Where(Function(i) r(i) <> Single.MinValue).ToArray())
    End Sub

    <Test>
    Public Sub CostAllocationTakesNearerSource()
        Dim oCost As clsRaster = CostRaster()
        ' As giCostAllocRaster: the value field names the source, a maximum below 32767 gives Int16.
        Dim oLayer As clsLayer = OpenLayer(Points({{0, 0}, {4, 4}}, {7, 9}), "V")
        Assert.AreEqual(9, oLayer.getMaxFieldValue("V"))
        Dim r() As Single = Run(oLayer, DataType.GDT_Int16, Int16.MinValue,
                                Function(l, o) CostDistanceModule.ETR_CostAllocationRaster(l, o, oCost, 1000, Nothing))
        For Each i As Integer In {0, 1, 5, 6, 11, 15}
            Assert.AreEqual(7, r(i), "cell " & i)
        Next
        For Each i As Integer In {9, 13, 14, 18, 19, 23, 24}
            Assert.AreEqual(9, r(i), "cell " & i)
        Next
        Assert.AreEqual(Int16.MinValue, r(7))
    End Sub

    <Test>
    Public Sub CostDistanceFromWeightedSources()
        ' As giCostDistSource: the weight field is the layer's value field; weights 1 at (0,0) and 3 at (4,4).
        Dim r() As Single = Run(OpenLayer(Points({{0, 0}, {4, 4}}, {1, 3}, FieldType.OFTReal), "V"), DataType.GDT_Float32, Single.MinValue,
                                Function(l, o) CostDistanceModule.ETR_CostDistanceSource(l, o, 0, Nothing))
        Assert.AreEqual(0, r(0), 0.0001) : Assert.AreEqual(0, r(24), 0.0001)
        Assert.AreEqual(40, r(4), 0.0001)
        Assert.AreEqual(2 * D + 20, r(14), 0.0001, "the light source wins")
        Assert.AreEqual(30, r(23), 0.0001)
    End Sub

    ' Values 7 at (0,0) with weight 1 and 9 at (4,4) with weight 3 in field W.
    Private Function WeightedLayer() As clsLayer
        Dim sShp As String = Points({{0, 0}, {4, 4}}, {7, 9})
        AddField(sShp, "W", FieldType.OFTReal, {1, 3})
        Return OpenLayer(sShp, "V")
    End Function

    <Test>
    Public Sub CostAllocationFromWeightedSources()
        Dim r() As Single = Run(WeightedLayer(), DataType.GDT_Int16, Int16.MinValue,
                                Function(l, o) CostDistanceModule.ETR_CostAllocationSource(l, o, "W", 0, Nothing))
        Assert.AreEqual({19, 23, 24}, Enumerable.Range(0, 25).Where(Function(i) r(i) = 9).ToArray())
        Assert.AreEqual(7, r(22)) : Assert.AreEqual(7, r(12))
    End Sub

    <Test>
    Public Sub WeightedVoronoiScalesDistanceByWeight()
        Dim r() As Single = Run(WeightedLayer(), DataType.GDT_Int16, Int16.MinValue,
                                Function(l, o) RasterConversions.ETR_WeightedVoronoi(l, o, "W", 0, Nothing))
        For Each i As Integer In {19, 23, 24}
            Assert.AreEqual(9, r(i), "cell " & i)
        Next
        For Each i As Integer In {0, 4, 12, 20, 22}
            Assert.AreEqual(7, r(i), "cell " & i)
        Next
    End Sub

    <Test>
    Public Sub SourceJobsTakeOnlyPoints()
        For Each job As Func(Of clsLayer, clsRaster, Boolean) In {
                Function(l, o) CostDistanceModule.ETR_CostDistanceSource(l, o, 0, Nothing),
                Function(l, o) CostDistanceModule.ETR_CostAllocationSource(l, o, "V", 0, Nothing),
                Function(l, o) RasterConversions.ETR_WeightedVoronoi(l, o, "V", 0, Nothing)}
            Dim sShp As String = WriteShape(Path.Combine(sDir, "line" & Guid.NewGuid().ToString("N") & ".shp"), wkbGeometryType.wkbLineString,
                                            {MakeLine(1005, 1995, 1045, 1955)}, "V", FieldType.OFTInteger, {1})
            Dim oLayer As clsLayer = OpenLayer(sShp, "V")
            Dim oOut As clsRaster = OutputGrid(Path.Combine(sDir, Guid.NewGuid().ToString("N") & ".tif"), 1000, 2000, 10, 5, 5, DataType.GDT_Int16, Int16.MinValue)
            Assert.IsFalse(job(oLayer, oOut))
            oOut.CloseDataset()
            oLayer.finalise()
        Next
    End Sub
End Class
End Namespace
