Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
' The hydrology workers of ModuleFlags2 as the wizards, tools and ETSCore call them: stand-in raster datasets and feature
' classes in, the Hydrology engine's result out. Grids are those of tests/Hydrology (6 by 6 DEMs, the 5 by 5 D8 grid of
' StreamTests with its outlet at (2,4)).
<TestFixture>
Public Class HydrologyWorkerTests
    Private sDir As String
    Private sMsg As String
    Private Const ND As Integer = Int32.MinValue

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("hydw")
        sMsg = String.Empty
    End Sub

    <TearDown>
    Public Sub Clean()
        RemoveFolder(sDir)
    End Sub

    Private Function Out(ByVal sName As String) As String
        Return Path.Combine(sDir, sName)
    End Function

    ' A 6 by 6 Float32 DEM z = f(col, row) of 10 m cells as a raster dataset.
    Private Function Dem(ByVal f As Func(Of Integer, Integer, Single)) As IRasterDataset2
        Dim z() As Single = Enumerable.Range(0, 36).Select(Function(i) f(i Mod 6, i \ 6)).ToArray()
        Return ModuleFlags.OpenRasterFile(WriteTif(Out("dem.tif"), 6, 6, z, DataType.GDT_Float32, Grid(1000, 2000, 10), -9999))
    End Function

    Private Function IntGrid(ByVal sName As String, ByVal values() As Integer) As IRasterDataset2
        Return ModuleFlags.OpenRasterFile(WriteTif(Out(sName), 5, 5, values, DataType.GDT_Int32, Grid(1000, 2000, 10), ND))
    End Function

    Private Function Cells(ByVal pDS As IRasterDataset2) As Single()
        Assert.IsNotNull(pDS, sMsg)
        Return ReadSingles(pDS.CompleteName)
    End Function

    Private Function Streams() As Integer()
        Return Enumerable.Range(0, 25).Select(Function(i) If({0, 6, 12, 17, 22, 4, 8}.Contains(i), 1, ND)).ToArray()
    End Function

    <Test>
    Public Sub D8DirectionsAndAccumulation()
        Dim pDir As IRasterDataset2 = ModuleFlags2.FlowDirectionD8(Dem(Function(x, y) 100 - x - y), Out("d8.tif"), sMsg)
        Dim r() As Single = Cells(pDir)
        Assert.AreEqual(2, r(7), "south-east inside") : Assert.AreEqual(1, r(31), "east on the south edge") : Assert.AreEqual(0, r(35))
        Assert.AreEqual(35, Cells(ModuleFlags2.AppFlowAccumulationD8(pDir, Out("acc.tif"), sMsg))(35), "the outlet drains every other cell")
    End Sub

    <Test>
    Public Sub DinfDirectionsAndAccumulation()
        Dim pDinf As IRasterDataset2 = ModuleFlags2.AppFlowDirectionDinf(Dem(Function(x, y) 100 - 2 * x - y), Out("dinf.tif"), sMsg)
        Assert.AreEqual(90 + Math.Atan(0.5) * 180 / Math.PI, Cells(pDinf)(7), 0.05)
        Assert.AreEqual(36, Cells(ModuleFlags2.ETG_GetFlowAccDinf(pDinf, Out("acc.tif"), 0, Nothing, sMsg))(35), 0.001)
    End Sub

    <Test>
    Public Sub PitsAreFlaggedAndFilled()
        Dim pDem As IRasterDataset2 = Dem(Function(x, y) If(x = 2 And y = 2, 50, 100 - x))
        Assert.AreEqual(2, Cells(ModuleFlags2.NoFlowAreas(pDem, Out("noflow.tif"), sMsg))(14), "pit")
        Assert.AreEqual(97, Cells(ModuleFlags2.FillDepressions(pDem, Out("fill.tif"), sMsg))(14), 0.001, "raised to the spill over its east neighbour")
    End Sub

    <Test>
    Public Sub StreamsOrderAndLinks()
        Dim acc() As Single = {0, 1, 2, 3, 4, -9999, 9, 2.9F, 3, 0}
        Dim pAcc As IRasterDataset2 = ModuleFlags.OpenRasterFile(WriteTif(Out("acc.tif"), 5, 2, acc, DataType.GDT_Float32, Grid(1000, 2000, 10), -9999))
        Dim r() As Single = Cells(ModuleFlags2.AppCreateStreamRaster(pAcc, Out("str.tif"), 3, sMsg))
        Assert.AreEqual({3, 4, 6, 8}, Enumerable.Range(0, 10).Where(Function(i) r(i) = 1).ToArray())
        Dim pStream As IRasterDataset2 = IntGrid("streams.tif", Streams()), pDir As IRasterDataset2 = IntGrid("dir.tif", StreamTests.Dirs)
        r = Cells(ModuleFlags2.ETG_CreateStrahlerStreamOrderRaster(pDir, pStream, Out("order.tif"), sMsg))
        Assert.AreEqual({1, 1, 1, 2, 2}, {r(0), r(6), r(4), r(12), r(22)})
        r = Cells(ModuleFlags2.AppStreamLink(pStream, pDir, Out("link.tif"), sMsg))
        Assert.AreEqual(r(0), r(6)) : Assert.AreEqual(r(12), r(22))
        Assert.AreEqual(3, New HashSet(Of Single)({r(0), r(4), r(12)}).Count)
        Assert.AreEqual(r, Cells(ModuleFlags2.ETG_CreateStreamLinkDataset(pDir, pStream, Out("link2.tif"), sMsg)), "the tools hand on the direction first")
    End Sub

    <Test>
    Public Sub WatershedsPointWatershedAndTrace()
        Dim pDir As IRasterDataset2 = IntGrid("dir.tif", StreamTests.Dirs)
        Assert.AreEqual(25, Cells(ModuleFlags2.FM_Watershed(pDir, Out("basins.tif"), Nothing, String.Empty, sMsg)).Count(Function(v) v = 1))
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = New ESRI.ArcGIS.Geometry.Point
        pPoint.PutCoords(1021, 1979)
        Dim sName As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags2.Raster_WatershedByPoint(pDir, pPoint, Out("point.tif"), sName))
        Assert.AreEqual(Out("point.tif"), sName)
        Assert.AreEqual(Enumerable.Range(0, 15).ToArray(), Enumerable.Range(0, 25).Where(Function(i) r(i) = 1).ToArray(), "the junction drains the top three rows")
        pPoint.PutCoords(1005, 1995)
        r = Cells(ModuleFlags2.ETG_Execute_FlowTrace(pDir, pPoint, Out("trace.tif"), sName))
        Assert.AreEqual({0, 6, 12, 17, 22}, Enumerable.Range(0, 25).Where(Function(i) r(i) = 1).ToArray())
    End Sub

    <Test>
    Public Sub OutletsAndSnappedPourPoints()
        Dim pDir As IRasterDataset2 = IntGrid("dir.tif", StreamTests.Dirs)
        Dim pOutlets As IFeatureClass = ModuleFlags2.AppExtractOutlets(pDir, Out("outlets"), sMsg)
        Assert.IsNotNull(pOutlets, sMsg)
        Dim f = ReadFeatures(Out("outlets.shp"), String.Empty)
        Assert.AreEqual(1, f.Count)
        Assert.AreEqual({1025.0, 1955.0}, {f(0).Item1.GetX(0), f(0).Item1.GetY(0)})
        ' The option names are hidden strings, so only an empty option picks a snapping rule (the nearest stream cell).
        Dim pPoints As IFeatureClass = ModuleFlags.OpenShapeFile(WriteShape(Out("pts.shp"), wkbGeometryType.wkbPoint, {MakePoint(1035, 1965)}, "ID", OSGeo.OGR.FieldType.OFTInteger, {1}))
        Assert.IsNotNull(ModuleFlags2.ET_GP_CreateSnapPourPoints(pPoints, IntGrid("streams.tif", Streams()), Out("snap.shp"), String.Empty, 15, sMsg), sMsg)
        f = ReadFeatures(Out("snap.shp"), "ID")
        Assert.AreEqual({1025.0, 1965.0, 1.0}, {f(0).Item1.GetX(0), f(0).Item1.GetY(0), f(0).Item2})
    End Sub
End Class
End Namespace
