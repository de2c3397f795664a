Imports System.IO
Imports System.Xml.Linq
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace HydrologyTests
''' <summary>
''' giFocalStatistics, giPointStatistics and giZonalStatistics through their RasterOperations workers,
''' on a 6 by 6 grid of 10 m cells (top left 1000, 2000) holding z = column + 6 * row.
''' </summary>
<TestFixture>
Public Class StatisticsTests
    Private sDir As String
    Private Const N As Integer = 6

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("stats")
    End Sub

    <TearDown>
    Public Sub RemoveFolder()
        TestData.RemoveFolder(sDir)
    End Sub

    Private Function Grid(Optional ByVal iNoData As Integer = -1) As Single()
        Dim z(N * N - 1) As Single
        For i As Integer = 0 To z.Length - 1
            z(i) = If(i = iNoData, -9999, i)
        Next
        Return z
    End Function

    Private Function Focal(ByVal z() As Single, ByVal sStat As String, ByVal sKernel As String, ByVal iSize As Integer) As Single()
        Dim oIn As clsRaster = FloatRaster(Path.Combine(sDir, "in.tif"), N, N, z, 10)
        Dim sOut As String = Path.Combine(sDir, sStat & sKernel & ".tif")
        Dim oOut As clsRaster = OutputLike(sOut, oIn, DataType.GDT_Float32, Single.MinValue)
        Assert.IsTrue(RasterOperations.ETR_FocalStatistics(oIn, oOut, sStat, sKernel, iSize, Nothing))
        oOut.CloseDataset()
        oIn.CloseDataset()
        Return ReadSingles(sOut)
    End Function

    <Test>
    Public Sub FocalStatisticsOverSquareAndCircle()
        ' On the inner cells of the linear grid a 3x3 square has mean z, max z + 7 and sum 9 z;
        ' the width-3 circle holds the centre and its four side cells: sum 5 z.
        Dim mean() As Single = Focal(Grid(), "mean", "square", 3)
        Dim max() As Single = Focal(Grid(), "MAX", "square", 3)
        Dim sum() As Single = Focal(Grid(), "sum", "circle", 3)
        For y As Integer = 1 To N - 2
            For x As Integer = 1 To N - 2
                Dim z As Integer = x + N * y
                Assert.AreEqual(z, mean(z), 0.0001)
                Assert.AreEqual(z + 7, max(z), 0.0001)
                Assert.AreEqual(5 * z, sum(z), 0.0001)
            Next
        Next
        ' At a corner only the cells on the raster count: (0 + 1 + 6 + 7) / 4.
        Assert.AreEqual(3.5, mean(0), 0.0001)
    End Sub

    <Test>
    Public Sub FocalStatisticsSkipNoData()
        ' The nodata cell itself gives nodata; around it the other eight cells count.
        Dim z() As Single = Grid(14)
        Dim sum() As Single = Focal(z, "sum", "square", 3)
        Assert.AreEqual(Single.MinValue, sum(14))
        Assert.AreEqual(9 * 15 - 14, sum(15), 0.0001)
    End Sub

    ' Copies the input layer as gi* does (createFromLayerCopy) and runs the worker on the copy.
    Private Function CopyLayer(ByVal sIn As String, ByVal sOut As String) As clsLayer
        Dim oLayerA As clsLayer = OpenLayer(sIn)
        Dim oLayerB As New clsLayer()
        Assert.IsTrue(oLayerB.createFromLayerCopy(sOut, oLayerA))
        oLayerA.finalise()
        Return oLayerB
    End Function

    <Test>
    Public Sub PointStatisticsInSquareKernel()
        ' Points on the centres of cells 8 (column 2, row 1) and 27 (column 3, row 4), and one off
        ' the raster, which gets VALUE 0.
        Dim oRaster As clsRaster = FloatRaster(Path.Combine(sDir, "in.tif"), N, N, Grid(), 10)
        Dim sIn As String = WriteShape(Path.Combine(sDir, "pts.shp"), wkbGeometryType.wkbPoint, _
            {MakePoint(1025, 1985), MakePoint(1035, 1955), MakePoint(900, 1955)}, "ID", FieldType.OFTInteger, {1, 2, 3})
        Dim sOut As String = Path.Combine(sDir, "stats.shp")
        Dim oLayer As clsLayer = CopyLayer(sIn, sOut)
        Assert.IsTrue(RasterOperations.ETR_PointStatistics(oRaster, oLayer, "square", 3, "P", Nothing))
        oLayer.finalise()
        oRaster.CloseDataset()

        Dim rows As List(Of Double()) = ReadFields(sOut, "P_VALUE", "P_COUNT", "P_MIN", "P_MAX", "P_MEAN", "P_MEDIAN", "P_SUM")
        Assert.That(rows(0), [Is].EqualTo(New Double() {8, 9, 1, 15, 8, 8, 72}).Within(0.0001))
        Assert.That(rows(1), [Is].EqualTo(New Double() {27, 9, 20, 34, 27, 27, 243}).Within(0.0001))
        Assert.AreEqual(0, rows(2)(0))
    End Sub

    <Test>
    Public Sub ZonalStatisticsOfPolygons()
        ' A square over columns 1-2, rows 1-2 (values 7, 8, 13, 14), and a polygon over columns 4-5,
        ' rows 4-5 that reaches past the raster; the nodata cell 35 inside it is left out.
        Dim oRaster As clsRaster = FloatRaster(Path.Combine(sDir, "in.tif"), N, N, Grid(35), 10)
        Dim sIn As String = WriteShape(Path.Combine(sDir, "zones.shp"), wkbGeometryType.wkbPolygon, _
            {MakePolygon(1008, 1968, 1032, 1968, 1032, 1992, 1008, 1992), MakePolygon(1038, 1900, 1100, 1900, 1100, 1962, 1038, 1962)}, _
            "ID", FieldType.OFTInteger, {1, 2})
        Dim sOut As String = Path.Combine(sDir, "zonal.shp")
        Dim oLayer As clsLayer = CopyLayer(sIn, sOut)
        Assert.IsTrue(RasterOperations.ETR_ZonalStatistics(oRaster, oLayer, "Z", Nothing))
        oLayer.finalise()
        oRaster.CloseDataset()

        Dim rows As List(Of Double()) = ReadFields(sOut, "Z_COUNT", "Z_SUM", "Z_MIN", "Z_MAX", "Z_MEAN", "Z_MEDIAN", "Z_RANGE")
        Assert.That(rows(0), [Is].EqualTo(New Double() {4, 42, 7, 14, 10.5, 10.5, 7}).Within(0.0001))
        Assert.That(rows(1), [Is].EqualTo(New Double() {3, 28 + 29 + 34, 28, 34, 91 / 3, 29, 6}).Within(0.0001))
        Assert.AreEqual(Math.Sqrt((3.5 ^ 2 * 2 + 2.5 ^ 2 * 2) / 4), ReadFields(sOut, "Z_STD")(0)(0), 0.0001)
    End Sub

    <Test>
    Public Sub CutFillVolumesPerZone()
        ' The volume table that giRasterVolume and giRasterCutFillPg attach to their zone raster
        ' (ETR_CreateCutFillVat): per zone the cell count, area and minus the summed difference
        ' times the cell area (5 m cells: 25 m2); a negative volume is Cut, a positive one Fill.
        Dim zones() As Int16 = {1, 1, -32768, 2, 1, -32768, -32768, 2, -32768, 3, 3, -32768}
        Dim diff() As Single = {2, 1, 0, 0.5, 1, 0, 0, 0.5, 0, -1, -2, 0}
        Dim sZones As String = WriteTif(Path.Combine(sDir, "zones.tif"), 4, 3, zones, DataType.GDT_Int16, TestData.Grid(0, 15, 5), -32768)
        Dim oZones As clsRaster = OpenForUpdate(sZones)
        oZones.ComputeStats()
        Dim oDiff As New clsRaster(WriteTif(Path.Combine(sDir, "diff.tif"), 4, 3, diff, DataType.GDT_Float32, TestData.Grid(0, 15, 5), -9999))
        Assert.IsTrue(RasterOperations.ETR_CreateCutFillVat(oZones, oDiff, Nothing))
        oZones.CloseDataset()
        oDiff.CloseDataset()
        Dim rows = XDocument.Load(sZones & ".aux.xml").Descendants("Row").ToDictionary( _
            Function(r) CInt(r.Attribute("index").Value), Function(r) r.Elements("F").Select(Function(f) f.Value).ToArray())
        Assert.AreEqual({"1", "3", "75", "-100", "Cut"}, rows(1))
        Assert.AreEqual({"2", "2", "50", "-25", "Cut"}, rows(2))
        Assert.AreEqual({"3", "2", "50", "75", "Fill"}, rows(3))
    End Sub
End Class
End Namespace
