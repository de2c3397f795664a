Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
' Contours of a polygon-Z TIN, on one triangle with corners (0,0,0), (10,0,10) and (0,10,5).
<TestFixture>
Public Class TerrainAnalysisTests
    Inherits WorkerFixture

    Private Function Triangle() As IFeatureClass
        Return Features("tri", wkbGeometryType.wkbPolygon25D, {MakePolygonZ(0, 0, 0, 10, 0, 10, 0, 10, 5)}, "ID", {1.0})
    End Function

    ' The end points of a one-segment line, lower x first (the direction follows the ring order of the shapefile).
    Private Shared Function Coords(ByVal g As Geometry) As Double()
        Assert.AreEqual(2, g.GetPointCount())
        Return Enumerable.Range(0, 2).OrderBy(Function(i) g.GetX(i)).SelectMany(Function(i) {g.GetX(i), g.GetY(i)}).ToArray()
    End Function

    <Test>
    Public Sub LevelsCrossingTheTriangleGiveOneSegmentEach()
        Dim sMsg As String = ""
        Assert.IsNotNull(TerrainAnalysis.ETG_ContoursFromEtTin(Triangle(), Out("c.shp"), 0, 2.5, 0, True, sMsg), sMsg)
        Dim f = ReadFeatures(Out("c.shp"), "Contour")
        ' Level 0 only touches a corner and level 10 only the top corner: no segment.
        Assert.AreEqual({2.5, 5, 7.5}, f.Select(Function(t) t.Item2).ToArray())
        Assert.AreEqual({0, 5, 2.5, 0}, Coords(f(0).Item1))
        Assert.AreEqual({0, 10, 5.0, 0}, Coords(f(1).Item1), "through the corner at the level's height")
        Assert.AreEqual({5, 5, 7.5, 0}, Coords(f(2).Item1))
        Assert.AreEqual({7.5, 7.5}, {f(2).Item1.GetZ(0), f(2).Item1.GetZ(1)}, "Z is the level")
    End Sub

    <Test>
    Public Sub LevelsOnTheSkipIntervalAreLeftOut()
        Dim sMsg As String = ""
        Assert.IsNotNull(TerrainAnalysis.CreateContours(Triangle(), Out("c.shp"), 2.5, 5, 0, False, sMsg), sMsg)
        Assert.AreEqual({2.5, 7.5}, ReadFeatures(Out("c.shp"), "Contour").Select(Function(t) t.Item2).ToArray())
    End Sub
    ' The curvature drop over 10000 ft in a projection in feet: 3048 m give 3048^2 / 1.274e7 = 0.729 m, that is 2.39 ft.
    <Test>
    Public Sub CurvatureDropIsInTheUnitsOfAFeetProjection()
        Dim pFeet As New ESRI.ArcGIS.Geometry.ProjectedCoordinateSystemClass("PROJCS[""feet"",GEOGCS[""WGS 84"",DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.257223563]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],UNIT[""foot"",0.3048]]")
        Assert.AreEqual(3048.0 * 3048 / 12740000 / 0.3048, TerrainAnalysis.EarthCurv2(pFeet, 10000), 0.0001)
    End Sub
End Class
End Namespace
