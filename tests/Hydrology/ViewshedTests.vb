Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace HydrologyTests
' giViewshedRaster through ViewshedAnalysis.ETR_ViewshedRaster on 7 by 7 DEMs of 10 m cells; observers stand 2 m
' above the ground (the offset field OFF), and each output cell counts the observers that see it.
<TestFixture>
Public Class ViewshedTests
    Private sDir As String

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("view")
    End Sub

    <TearDown>
    Public Sub Clean()
        RemoveFolder(sDir)
    End Sub

    Private Function View(ByVal dem() As Single, ByVal pts() As Geometry, ByVal dCutOff As Double, Optional ByVal eGeom As wkbGeometryType = wkbGeometryType.wkbPoint) As Single()
        Dim oDem As clsRaster = FloatRaster(Path.Combine(sDir, "dem.tif"), 7, 7, dem, 10)
        Dim offs() As Double = pts.Select(Function(p) 2.0).ToArray()
        Dim oLayer As clsLayer = OpenLayer(WriteShape(Path.Combine(sDir, "obs" & CInt(eGeom) & ".shp"), eGeom, pts, "OFF", FieldType.OFTReal, offs), "OFF")
        ' As giViewshedRaster: Int16 on the DEM's grid, nodata -32768.
        Dim oOut As clsRaster = OutputLike(Path.Combine(sDir, "v.tif"), oDem, DataType.GDT_Int16, Int16.MinValue)
        Dim bOK As Boolean = ViewshedAnalysis.ETR_ViewshedRaster(oLayer, oDem, oOut, 0, False, 0, 1, dCutOff, Nothing)
        oOut.CloseDataset() : oLayer.finalise() : oDem.CloseDataset()
        If Not bOK Then Return Nothing
        Return ReadSingles(Path.Combine(sDir, "v.tif"))
    End Function

    Private Function Seen(ByVal r() As Single, ByVal n As Single) As Integer()
        Return Enumerable.Range(0, r.Length).Where(Function(i) r(i) = n).ToArray()
    End Function

    <Test>
    Public Sub TwoObserversSeeAllOfAPlane()
        Dim r() As Single = View(New Single(48) {}, {MakePoint(1035, 1965), MakePoint(1005, 1995)}, 0)
        Assert.AreEqual(49, Seen(r, 2).Length, "every cell, the observers' own included, is counted once per observer")
    End Sub

    <Test>
    Public Sub WallHidesCellsBehindIt()
        Dim dem(48) As Single
        For y As Integer = 0 To 6 : dem(4 + 7 * y) = 50 : Next
        Dim r() As Single = View(dem, {MakePoint(1015, 1965)}, 0)
        Assert.AreEqual(Enumerable.Range(0, 49).Where(Function(i) i Mod 7 < 5).ToArray(), Seen(r, 1))
    End Sub

    <Test>
    Public Sub CutOffLimitsTheRange()
        Dim r() As Single = View(New Single(48) {}, {MakePoint(1035, 1965)}, 25)
        ' Cells up to 25 m from the centre cell: the 3 by 3 block and the four 2-cell arms with their side cells.
        Assert.AreEqual({9, 10, 11, 15, 16, 17, 18, 19, 22, 23, 24, 25, 26, 29, 30, 31, 32, 33, 37, 38, 39}, Seen(r, 1))
    End Sub

    <Test>
    Public Sub NoDataCellsAreNotSeen()
        Dim dem(48) As Single
        dem(12) = -9999
        Dim r() As Single = View(dem, {MakePoint(1035, 1965)}, 0)
        Assert.AreEqual({12}, Seen(r, 0))
    End Sub

    <Test>
    Public Sub ObserversMustBePointsOnTheGrid()
        Assert.IsNull(View(New Single(48) {}, {MakePoint(900, 1965)}, 0), "no observer on the grid")
        Assert.IsNull(View(New Single(48) {}, {MakeLine(1005, 1995, 1045, 1955)}, 0, wkbGeometryType.wkbLineString), "line layer")
    End Sub
End Class
End Namespace
