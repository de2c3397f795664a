Imports ESRI.ArcGIS.Geometry
Imports FenlaNia.ZalsaZo
Imports RasterTools

Namespace FenlaNiaTests
' Profiles of the profile window that need no map: a line's own heights, and interface stretches laid on a surface profile.
<TestFixture>
Public Class ProfileGeneratorTests
    Private Const NoData As Single = CSng(AppGlobals.NullDistance)

    Private Shared Function Line(ByVal bZ As Boolean, ByVal ParamArray xyz() As Double) As IPolyline
        Dim pLine As IPointCollection = New Polyline
        CType(pLine, IZAware).ZAware = bZ
        For i As Integer = 0 To xyz.Length - 3 Step 3
            Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
            p.PutCoords(xyz(i), xyz(i + 1))
            p.Z = xyz(i + 2)
            pLine.AddPoint(p)
        Next
        Return CType(pLine, IPolyline)
    End Function

    <Test>
    Public Sub ZProfileTakesStationsAndHeightsFromTheVertices()
        Dim pProf As Profile = ProfileGenerator.getZProfile(Line(True, 0, 0, 10, 3, 4, 20, 3, 14, Double.NaN))
        Assert.AreEqual({0.0F, 5, 15}, pProf.pointList.Select(Function(p) p.Station).ToArray())
        Assert.AreEqual({10.0F, 20, NoData}, pProf.pointList.Select(Function(p) p.Height).ToArray(), "a vertex without Z is NoData")
        Assert.AreEqual({10.0, 20, 0, 15}, {pProf.MinHeight, pProf.MaxHeight, pProf.MinStationing, pProf.MaxStationing})
        ' A line that is not Z aware has no heights at all.
        Dim pFlat As Profile = ProfileGenerator.getZProfile(Line(False, 0, 0, 10, 3, 4, 20))
        Assert.IsTrue(pFlat.pointList.All(Function(p) p.Height = NoData))
        Assert.AreEqual(999999999.0, pFlat.MinHeight)
    End Sub

    <Test>
    Public Sub InterfacePathFollowsTheSurfaceBetweenItsStations()
        Dim pSurface As New Profile("dem")
        pSurface.pointList = {New profPoint With {.Station = 0, .Height = 10}, New profPoint With {.Station = 10, .Height = 20}, _
                              New profPoint With {.Station = 12, .Height = NoData}, New profPoint With {.Station = 20, .Height = 0}}.ToList()
        Dim pInt As New pInter("soil")
        pInt.pointList = {New sInter With {.startStation = 5, .endStation = 15}, New sInter With {.startStation = 18, .endStation = 25}}.ToList()
        ProfileGenerator.ETSetInterfaceHeights(pInt, pSurface)
        Dim Pts = Function(i As Integer) pInt.pointList(i).grPath.PathPoints.Select(Function(p) {p.X, p.Y}).ToArray()
        Assert.AreEqual({New Single() {5, 15}, New Single() {10, 20}, New Single() {15, 10}}, Pts(0), "interpolated ends, surface vertex inside, NoData left out")
        Assert.AreEqual({New Single() {18, 4}, New Single() {20, 0}, New Single() {25, 0}}, Pts(1), "beyond the surface's end: its last height")
    End Sub
End Class
End Namespace
