Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports ModuleFlags = RasterTools.ModuleFlags

Namespace FenlaNiaTests
''' <summary>The DEM workers of ModuleFlags, called as their tools call them, on 6 by 6 DEMs of 10 m cells.</summary>
<TestFixture>
Public Class SurfaceWorkerTests : Inherits WorkerFixture

    <Test>
    Public Sub SlopeOfPlane()
        ' z rises 2 m per 10 m cell eastwards: 20 percent rise, Atan(0.2) in degrees.
        Dim pDem As IRasterDataset2 = Dem("dem.tif", Function(c, r) 2 * c)
        Dim sMsg As String = String.Empty
        AssertInner(20, Cells(ModuleFlags.ETG_Slopes(pDem, Out("pct.tif"), True, sMsg), sMsg), "percent")
        AssertInner(Math.Atan(0.2) * 180 / Math.PI, Cells(ModuleFlags.RasterSlopeFromRasterDataset(pDem, Out("deg.tif"), True, sMsg), sMsg), "degrees")
    End Sub

    <Test>
    Public Sub AspectOfPlane()
        ' Rising east, the slope faces west.
        Dim sMsg As String = String.Empty
        AssertInner(270, Cells(ModuleFlags.ETG_Raster_Aspect(Dem("dem.tif", Function(c, r) 2 * c), Out("asp.tif"), sMsg), sMsg), "aspect")
    End Sub

    <Test>
    Public Sub HillshadeOfPlane()
        ' A west-facing slope of gradient 0.2 under a sun in the west at 45 degrees.
        Dim s As Double = Math.Atan(0.2), a As Double = Math.PI / 4, sMsg As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags.ETG_CreateHillshade(Dem("dem.tif", Function(c, r1) 2 * c), Out("hs.tif"), 270, 45, sMsg), sMsg)
        AssertInner(Math.Cos(a) * Math.Sin(s) + Math.Sin(a) * Math.Cos(s), r, "hillshade")
    End Sub

    <Test>
    Public Sub GeneralCurvatureOfBowl()
        ' z = column^2 + row^2: -100 (d2z/dx2 + d2z/dy2) = -100 (0.02 + 0.02) = -4.
        Dim sMsg As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags.ET_CreateOutputRaster(Dem("dem.tif", Function(c, r1) c * c + r1 * r1), Out("cv.tif"), "32_BIT_FLOAT", sMsg), sMsg)
        AssertInner(-4, r, "curvature")
    End Sub

    <Test>
    Public Sub ContoursOfPlane()
        ' z = 2 * column (0 to 10): levels 3, 6 and 9 from base 0 every 3, each with its ELEVATION.
        Dim pOut As IFeatureClass = ModuleFlags.ETG_CreateContoursFromRaster(Dem("dem.tif", Function(c, r) 2 * c), Out("cont.shp"), 3, 0, 0, False)
        Dim levels = ReadFeatures(FileOf(pOut, "no contours"), "ELEVATION").Select(Function(f) f.Item2).OrderBy(Function(v) v)
        Assert.AreEqual({3.0, 6.0, 9.0}, levels.ToArray())
    End Sub

    <Test>
    Public Sub ViewshedBehindAWall()
        ' An observer 2 m above a flat DEM sees everything but the cells behind a 50 m wall in column 4.
        Dim pObs As IFeatureClass = Features("obs", wkbGeometryType.wkbPoint, {MakePoint(1015, 1965)}, "OFF", {2})
        Dim sMsg As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags.ETS_ViewshedMaker(pObs, Dem("dem.tif", Function(c, r1) If(c = 4, 50, 0)), Out("v.tif"), "OFF", 0, False, 0.13, 1, 0, sMsg), sMsg)
        For k As Integer = 0 To r.Length - 1
            Assert.AreEqual(k Mod N < 5, r(k) = 1, "cell " & k)
        Next
    End Sub
End Class
End Namespace
