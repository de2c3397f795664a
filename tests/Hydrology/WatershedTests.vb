Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace HydrologyTests
' giWatershed, giPointWatershed and giFlowTrace on the D8 grid of StreamTests: two branches join at (2,2)
' and run south to the outlet (2,4).
<TestFixture>
Public Class WatershedTests
    Private sDir As String
    Private Const ND As Integer = Int32.MinValue

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("shed")
    End Sub

    <TearDown>
    Public Sub Clean()
        RemoveFolder(sDir)
    End Sub

    Private Function DirRaster() As clsRaster
        Return New clsRaster(WriteTif(Path.Combine(sDir, "dir.tif"), 5, 5, StreamTests.Dirs, DataType.GDT_Int32, Grid(1000, 2000, 10), ND))
    End Function

    ' Runs job(direction raster, output) on an Int32 output made as gi* makes it; the output as read back.
    Private Function Run(ByVal job As Func(Of clsRaster, clsRaster, Boolean)) As Single()
        Dim oDir As clsRaster = DirRaster()
        Dim oOut As clsRaster = OutputLike(Path.Combine(sDir, "out.tif"), oDir, DataType.GDT_Int32, ND)
        Dim bOK As Boolean = job(oDir, oOut)
        oOut.CloseDataset()
        oDir.CloseDataset()
        Assert.IsTrue(bOK)
        Return ReadSingles(Path.Combine(sDir, "out.tif"))
    End Function

    Private Function Cells(ByVal r() As Single, ByVal v As Single) As Integer()
        Return Enumerable.Range(0, r.Length).Where(Function(i) r(i) = v).ToArray()
    End Function

    <Test>
    Public Sub WatershedsOfPourPoints()
        ' Pour points at the junction (2,2) and at the outlet (2,4), valued by their field as giWatershed opens the layer.
        Dim sShp As String = WriteShape(Path.Combine(sDir, "pour.shp"), wkbGeometryType.wkbPoint, {MakePoint(1025, 1975), MakePoint(1025, 1955)}, "ID", FieldType.OFTInteger, {7, 5})
        Dim oLayer As clsLayer = OpenLayer(sShp, "ID")
        Dim r() As Single = Run(Function(d, o) RasterHydrologyTools.ETR_Watershed(d, o, oLayer, Nothing))
        oLayer.finalise()
        Assert.AreEqual(Enumerable.Range(0, 15).ToArray(), Cells(r, 7))
        Assert.AreEqual(Enumerable.Range(15, 10).ToArray(), Cells(r, 5))
    End Sub

    <Test>
    Public Sub WatershedWithoutLayerUsesOutlets()
        Dim r() As Single = Run(Function(d, o) RasterHydrologyTools.ETR_Watershed(d, o, Nothing, Nothing))
        Assert.AreEqual(25, Cells(r, 1).Length, "every cell drains to the one outlet, numbered 1")
    End Sub

    <Test>
    Public Sub PointWatershedOfJunction()
        Dim r() As Single = Run(Function(d, o) RasterHydrologyTools.ETR_PointWatershed(d, o, 1021, 1979, Nothing))
        Assert.AreEqual(Enumerable.Range(0, 15).ToArray(), Cells(r, 1))
        Assert.AreEqual(10, Cells(r, ND).Length)
    End Sub

    <Test>
    Public Sub FlowTraceFollowsDirections()
        Dim r() As Single = Run(Function(d, o) RasterHydrologyTools.ETR_FlowTrace(d, o, 1005, 1995, Nothing))
        Assert.AreEqual({0, 6, 12, 17, 22}, Cells(r, 1))
    End Sub

    <Test>
    Public Sub SnapPourPointsToNearestStreamCell()
        Dim streams() As Integer = Enumerable.Range(0, 25).Select(Function(i) If({0, 6, 12, 17, 22, 4, 8}.Contains(i), 1, ND)).ToArray()
        Dim oStream As New clsRaster(WriteTif(Path.Combine(sDir, "str.tif"), 5, 5, streams, DataType.GDT_Int32, Grid(1000, 2000, 10), ND))
        ' On a stream cell, one cell east of the trunk, and far from any stream within 15 m.
        Dim sIn As String = WriteShape(Path.Combine(sDir, "pts.shp"), wkbGeometryType.wkbPoint,
                                       {MakePoint(1016, 1984), MakePoint(1035, 1965), MakePoint(1004, 1956)}, "ID", FieldType.OFTInteger, {1, 2, 3})
        ' As giSnapPourPoints: a copy of the input layer is snapped in place.
        Dim lIn As clsLayer = OpenLayer(sIn), lOut As New clsLayer
        Assert.IsTrue(lOut.createFromLayerCopy(Path.Combine(sDir, "snap.shp"), lIn))
        lOut.hLayer.ResetReading()
        ' The option names are hidden strings (14221, 14234, 14253) and read as empty, so only an empty option
        ' selects a branch: the first, the snap to the nearest stream cell.
        Assert.IsTrue(RasterHydrologyTools.ETR_SnapPourPoints(oStream, lOut, String.Empty, 15, Nothing))
        lOut.finalise() : lIn.finalise()
        Dim f = ReadFeatures(Path.Combine(sDir, "snap.shp"), "ID")
        Assert.AreEqual({1016.0, 1984.0}, {f(0).Item1.GetX(0), f(0).Item1.GetY(0)}, "already on a stream")
        Assert.AreEqual({1025.0, 1965.0}, {f(1).Item1.GetX(0), f(1).Item1.GetY(0)}, "moved to the trunk")
        Assert.AreEqual({1004.0, 1956.0}, {f(2).Item1.GetX(0), f(2).Item1.GetY(0)}, "nothing in reach")
    End Sub

    <Test>
    Public Sub PointOffTheGridFails()
        Dim oDir As clsRaster = DirRaster()
        Dim oOut As clsRaster = OutputLike(Path.Combine(sDir, "out.tif"), oDir, DataType.GDT_Int32, ND)
        Assert.IsFalse(RasterHydrologyTools.ETR_FlowTrace(oDir, oOut, 900, 1995, Nothing))
        Assert.IsFalse(RasterHydrologyTools.ETR_PointWatershed(oDir, oOut, 1025, 2100, Nothing))
        oOut.CloseDataset()
        Assert.AreEqual(25, Cells(ReadSingles(Path.Combine(sDir, "out.tif")), ND).Length)
    End Sub
End Class
End Namespace
