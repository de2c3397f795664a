Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
' Clean contour gaps: ends of lines of one height are joined across gaps up to the gap width.
<TestFixture>
Public Class ZValueProcessingTests
    Inherits WorkerFixture

    Private Shared Function Coords(ByVal g As Geometry) As Double()
        Return Enumerable.Range(0, g.GetPointCount()).SelectMany(Function(i) {g.GetX(i), g.GetY(i)}).ToArray()
    End Function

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
