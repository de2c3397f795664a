Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports HydrologyTests
Imports RasterTools

Namespace FenlaNiaTests
' Path and vertex helpers of the TIN contour and clip tools.
<TestFixture>
Public Class PointStructsTests
    Inherits WorkerFixture

    Private Shared Function Pt(ByVal x As Double, ByVal y As Double) As IPoint
        Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
        p.PutCoords(x, y)
        Return p
    End Function

    Private Shared Function PathOf(ByVal ParamArray xy() As Double) As IPointCollection
        Dim pPath As IPointCollection = New ESRI.ArcGIS.Geometry.Path
        For i As Integer = 0 To xy.Length - 2 Step 2
            pPath.AddPoint(Pt(xy(i), xy(i + 1)))
        Next
        Return pPath
    End Function

    Private Shared Function XY(ByVal pts As IPointCollection) As Double()
        Return Enumerable.Range(0, pts.PointCount).SelectMany(Function(i) {pts.Point(i).X, pts.Point(i).Y}).ToArray()
    End Function

    <Test>
    Public Sub RepeatedConsecutiveVerticesAreDropped()
        Dim pPath As IPointCollection = PointStructs.ET_CheckForPathErrors(PathOf(0, 0, 0, 0, 5, 5, 5, 5, 0, 0), "")
        Assert.AreEqual({0.0, 0, 5, 5, 0, 0}, XY(pPath))
    End Sub

    <Test>
    Public Sub PathsOfACollectionBecomeOnePolyline()
        Dim pBag As IGeometryCollection = New GeometryBag
        pBag.AddGeometry(CType(PathOf(0, 0, 1, 1), IGeometry))
        pBag.AddGeometry(CType(PathOf(5, 5, 6, 5), IGeometry))
        Dim pLine As IPolyline = PointStructs.ET_PolylineFromGeomColl(pBag)
        Assert.AreEqual(2, CType(pLine, IGeometryCollection).GeometryCount)
        Assert.AreEqual({0.0, 0, 1, 1, 5, 5, 6, 5}, XY(CType(pLine, IPointCollection)))
        Assert.IsNull(PointStructs.ET_PolylineFromGeomColl(New GeometryBag), "no paths")
    End Sub

    <Test>
    Public Sub TinVerticesInsideTheClipPolygonAreWrittenOnce()
        ' Two triangles sharing the edge (10,0)-(0,10); the clip covers the bottom strip y <= 5.
        Dim pTins As IFeatureClass = Features("tin", OSGeo.OGR.wkbGeometryType.wkbPolygon25D, _
            {MakePolygonZ(0, 0, 1, 10, 0, 2, 0, 10, 3), MakePolygonZ(10, 0, 2, 10, 10, 4, 0, 10, 3)}, "ID", {1.0, 2.0})
        Dim pClip As IFeatureClass = Features("clip", OSGeo.OGR.wkbGeometryType.wkbPolygon, {MakePolygon(-1, -1, 11, -1, 11, 5, -1, 5)}, "ID", {1.0})
        Assert.IsNotNull(PointStructs.ET_TINVerticesFromPolygonFC(pTins, pClip, Out("v.shp"), 0.000001, "", "", ""))
        Dim pts = ReadFeatures(Out("v.shp"), "").Select(Function(t) {t.Item1.GetX(0), t.Item1.GetY(0), t.Item1.GetZ(0)}).ToArray()
        Assert.AreEqual({New Double() {0, 0, 1}, New Double() {10, 0, 2}}, pts)
    End Sub
End Class
End Namespace
