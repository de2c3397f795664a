Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports RasterTools
Imports FieldType = OSGeo.OGR.FieldType

Namespace FenlaNiaTests
' Clean contour gaps: ends of lines of one height are joined across gaps up to the gap width. The Z passes as
' CoreFunctions hands them on: MultiplyZs with the mode "Z", OffsetZs with "Offset", CleanSpikes with its tolerance.
<TestFixture>
Public Class ZValueProcessingTests
    Inherits WorkerFixture

    Private Shared Function Coords(ByVal g As Geometry) As Double()
        Return Enumerable.Range(0, g.GetPointCount()).SelectMany(Function(i) {g.GetX(i), g.GetY(i)}).ToArray()
    End Function

    ' A 3D line through (0, 0), (10, 0), (20, 0), ... with the Z given, and the integer Id field (7) of a new shapefile.
    Private Function LineZ(ByVal z() As Double) As IFeatureClass
        Dim g As New Geometry(wkbGeometryType.wkbLineString25D)
        For i As Integer = 0 To z.Length - 1
            g.AddPoint(10 * i, 0, z(i))
        Next
        Return Features("lz", wkbGeometryType.wkbLineString25D, {g}, "Id", {7}, FieldType.OFTInteger)
    End Function

    ' The Z of every vertex of every feature of an output.
    Private Shared Function Zs(ByVal sPath As String) As Double()
        Return ReadFeatures(sPath, "Id").SelectMany(Function(f) Enumerable.Range(0, f.Item1.GetPointCount()).Select(Function(i) f.Item1.GetZ(i))).ToArray()
    End Function

    ' The Z of the vertices of one line.
    Private Shared Function Zs(ByVal g As Geometry) As Double()
        Dim z(g.GetPointCount() - 1) As Double
        For i As Integer = 0 To z.Length - 1
            z(i) = g.GetZ(i)
        Next
        Return z
    End Function

    <Test>
    Public Sub MultiplyZsMultipliesEachZ()
        Assert.IsNotNull(ZValueProcessing.ETS_MultiplyOffsetZs(LineZ({1, 2, 3}), Out("mz.shp"), "Z", 2))
        Assert.AreEqual({2.0, 4, 6}, Zs(Out("mz.shp")))
    End Sub

    ' Points take their own branch: Z 5 and 8 raised by 10.
    <Test>
    Public Sub OffsetZsRaisesPoints()
        Dim pts(1) As Geometry
        For k As Integer = 0 To 1
            pts(k) = New Geometry(wkbGeometryType.wkbPoint25D)
            pts(k).AddPoint(10 * k, 0, 5 + 3 * k)
        Next
        Dim pFC As IFeatureClass = Features("pz", wkbGeometryType.wkbPoint25D, pts, "Id", {1, 2}, FieldType.OFTInteger)
        Assert.IsNotNull(ZValueProcessing.ETS_MultiplyOffsetZs(pFC, Out("oz.shp"), "Offset", 10))
        Assert.AreEqual({15.0, 18}, Zs(Out("oz.shp")))
    End Sub

    ' Z 10, 50, 12 with 10 m between the vertices rise 400 % and fall 380 %: at a tolerance of 500 % the tip becomes
    ' (10 + 12) / 2 = 11. The line keeps its Id.
    <Test>
    Public Sub CleanSpikesLevelsTheTip()
        Assert.IsNotNull(ZValueProcessing.ETS_CleanSpikes(LineZ({10, 50, 12}), Out("cs.shp"), 500, True, -9999))
        Assert.AreEqual({10.0, 11, 12}, Zs(Out("cs.shp")))
        Assert.AreEqual(7, ReadFeatures(Out("cs.shp"), "Id")(0).Item2)
    End Sub

    ' A line of two parts, Z 10, 50, 12 along y = 0 and Z 20, 20, 20 along y = 100: each part keeps its own vertices, and
    ' only the first has a tip to level.
    <Test>
    Public Sub CleanSpikesKeepsThePartsOfALine()
        Dim dZ() As Double = {10, 50, 12, 20, 20, 20}
        Dim g As New Geometry(wkbGeometryType.wkbMultiLineString25D)
        For iPart As Integer = 0 To 1
            Dim gPart As New Geometry(wkbGeometryType.wkbLineString25D)
            For i As Integer = 0 To 2
                gPart.AddPoint(10 * i, 100 * iPart, dZ(3 * iPart + i))
            Next
            g.AddGeometry(gPart)
        Next
        Dim pFC As IFeatureClass = Features("ml", wkbGeometryType.wkbLineString25D, {g}, "Id", {7}, FieldType.OFTInteger)
        Assert.IsNotNull(ZValueProcessing.ETS_CleanSpikes(pFC, Out("csm.shp"), 500, True, -9999))
        Dim gOut As Geometry = ReadFeatures(Out("csm.shp"), "Id")(0).Item1
        Assert.AreEqual(2, gOut.GetGeometryCount(), "two parts")
        Assert.AreEqual({10.0, 11, 12}, Zs(gOut.GetGeometryRef(0)))
        Assert.AreEqual({20.0, 20, 20}, Zs(gOut.GetGeometryRef(1)))
    End Sub

    <Test>
    Public Sub EqualHeightEndsWithinTheGapAreJoined()
        ' A and B (height 5) are 0.5 apart; C has another height; D (height 5) lies 10 away.
        Dim pFC As IFeatureClass = Features("cont", wkbGeometryType.wkbLineString, _
            {MakeLine(0, 0, 10, 0), MakeLine(10.5, 0, 20, 0), MakeLine(10.2, 0.3, 20, 1), MakeLine(30, 0, 40, 0)}, "H", {5, 5, 6, 5})
        Assert.IsNotNull(ZValueProcessing.ET_CleanContourGaps(pFC, Out("clean.shp"), "H", 1))
        Dim f = ReadFeatures(Out("clean.shp"), "H")
        Assert.AreEqual(3, f.Count)
        Assert.AreEqual({0.0, 0, 10, 0, 10.5, 0, 20, 0}, Coords(f(0).Item1), "A and B joined")
        Assert.AreEqual({6.0, 5}, {f(1).Item2, f(2).Item2})
    End Sub

    <Test>
    Public Sub LineWithItsOwnEndsWithinTheGapIsClosed()
        Dim pFC As IFeatureClass = Features("cont", wkbGeometryType.wkbLineString, {MakeLine(0, 0, 10, 0, 10, 10, 0, 0.5)}, "H", {7})
        Assert.IsNotNull(ZValueProcessing.ET_CleanContourGaps(pFC, Out("clean.shp"), "H", 1))
        Assert.AreEqual({0.0, 0, 10, 0, 10, 10, 0, 0.5, 0, 0}, Coords(ReadFeatures(Out("clean.shp"), "H")(0).Item1))
    End Sub
End Class
End Namespace
