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
    ' A raster profile of a line whose middle vertex is repeated: on a 6 by 6 DEM of 10 m cells (top left 1000, 2000)
    ' with height 100 + column, the vertices at stations 0, 20, 20 and 40 keep their heights.
    <Test>
    Public Sub RasterProfileKeepsARepeatedVertex()
        Dim sDir As String = HydrologyTests.NewFolder("prof")
        Try
            Dim z(35) As Single
            For i As Integer = 0 To 35
                z(i) = 100 + i Mod 6
            Next
            HydrologyTests.WriteTif(System.IO.Path.Combine(sDir, "dem.tif"), 6, 6, z, OSGeo.GDAL.DataType.GDT_Float32, HydrologyTests.Grid(1000, 2000, 10), -9999)
            Dim pWorkspace As ESRI.ArcGIS.DataSourcesRaster.IRasterWorkspace = CType(New ESRI.ArcGIS.DataSourcesRaster.RasterWorkspaceFactory().OpenFromFile(sDir, 0), ESRI.ArcGIS.DataSourcesRaster.IRasterWorkspace)
            Dim pRaster As ESRI.ArcGIS.DataSourcesRaster.IRaster2 = CType(CType(pWorkspace.OpenRasterDataset("dem.tif"), ESRI.ArcGIS.Geodatabase.IRasterDataset2).CreateFullRaster(), ESRI.ArcGIS.DataSourcesRaster.IRaster2)
            Dim dMin As Double = 999999999.0
            Dim dMax As Double = -999999999.0
            Dim bDone As Boolean
            Dim pProfile() As ProfileGenerator.profileStruct = ProfileGenerator.ETS_GzalsaZo_Raster(Line(False, 1005, 1995, 0, 1025, 1995, 0, 1025, 1995, 0, 1045, 1995, 0), _
                pRaster, 100, dMin, dMax, New ESRI.ArcGIS.ArcMapUI.MxApplicationClass, bDone)
            Assert.AreEqual(4, pProfile.Length)
            Assert.AreEqual({0.0, 20, 20, 40}, {pProfile(0).station, pProfile(1).station, pProfile(2).station, pProfile(3).station})
            Assert.AreEqual({100.0, 102, 102, 104}, {pProfile(0).height, pProfile(1).height, pProfile(2).height, pProfile(3).height})
        Finally
            HydrologyTests.RemoveFolder(sDir)
        End Try
    End Sub
End Class
End Namespace
