Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
' Slope classes and the analysis of polygon-Z TIN triangles.
<TestFixture>
Public Class ClassBreakToolsTests
    Inherits WorkerFixture

    <Test>
    Public Sub SlopeFallsInTheClassUpToItsBreak()
        Dim breaks As Dictionary(Of Double, String) = ClassBreakTools.ET_GetDefaultClassBreaks(False)
        Dim Code = Function(d As Double) ClassBreakTools.ET_GetSlopeCode(breaks, d, False)
        Assert.AreEqual(breaks(0.5), Code(0), "first class from 0")
        Assert.AreEqual(breaks(0.5), Code(0.5), "a break belongs to the class below it")
        Assert.AreEqual(breaks(3), Code(2))
        Assert.AreEqual(breaks(90), Code(100), "above every break: last class")
        Assert.AreEqual(breaks(90), Code(-1), "below 0: last class")
    End Sub

    <Test>
    Public Sub PercentClassesTakeSlopeInDegrees()
        Dim breaks As Dictionary(Of Double, String) = ClassBreakTools.ET_GetDefaultClassBreaks(True)
        Assert.AreEqual(breaks(20), ClassBreakTools.ET_GetSlopeCode(breaks, 10, True), "10 degrees are 17.63 %")
        Assert.AreEqual(breaks(100), ClassBreakTools.ET_GetSlopeCode(breaks, 45, True), "45 degrees are 100 %")
    End Sub

    <Test>
    Public Sub TriangleAnalysisWritesSlopeRangeAreasAndClass()
        ' The plane z = y: slope 45 degrees, facing south.
        Dim pTri As IFeatureClass = Features("tri", wkbGeometryType.wkbPolygon25D, {MakePolygonZ(0, 0, 0, 10, 0, 0, 0, 10, 10)}, "ID", {7.0})
        Dim breaks As Dictionary(Of Double, String) = ClassBreakTools.ET_GetDefaultClassBreaks(False)
        Assert.IsNotNull(ClassBreakTools.CreateTIN(pTri, Out("an.shp"), True, True, True, False, 315, 45, True, breaks, False))
        Dim names As String() = {"ID", "ZMIN", "ZMAX", "SLOPE", "ASPECT", "AREA", "AREA3D"}
        Dim expected As Double() = {7, 0, 10, 45, 180, 50, 50 * Math.Sqrt(2)}
        Dim v As Double() = ReadFields(Out("an.shp"), names)(0)
        For i As Integer = 0 To names.Length - 1
            Assert.AreEqual(expected(i), v(i), 0.001, names(i))
        Next
        Using ds As DataSource = Ogr.Open(Out("an.shp"), 0)
            Using f As Feature = ds.GetLayerByIndex(0).GetNextFeature()
                Assert.AreEqual(breaks(45).Trim(), f.GetFieldAsString("SLOPE_CLS"), "the dBASE file drops the leading blank")
            End Using
        End Using
    End Sub
End Class
End Namespace
