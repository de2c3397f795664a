Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace HydrologyTests
' giEucledeanDistance / Direction / Allocation through DistanceTools on a 5 by 5 grid of 10 m cells.
<TestFixture>
Public Class DistanceTests
    Private sDir As String

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("dist")
    End Sub

    <TearDown>
    Public Sub Clean()
        RemoveFolder(sDir)
    End Sub

    ' Runs one job on points at the centres of cells (col, row), with values in field "V".
    Private Function Run(ByVal job As Func(Of clsLayer, clsRaster, Boolean), ByVal cells(,) As Integer, ByVal values() As Double,
                         ByVal dt As DataType, ByVal dNoData As Double) As Single()
        Dim pts(cells.GetUpperBound(0)) As Geometry
        For i As Integer = 0 To pts.Length - 1
            pts(i) = MakePoint(1005 + 10 * cells(i, 0), 1995 - 10 * cells(i, 1))
        Next
        Dim sShp As String = WriteShape(Path.Combine(sDir, "src.shp"), wkbGeometryType.wkbPoint, pts, "V", FieldType.OFTInteger, values)
        Dim oLayer As clsLayer = OpenLayer(sShp, If(dt = DataType.GDT_Float32, "", "V"))
        ' giEucledeanAllocation takes the output type from the value field.
        If dt <> DataType.GDT_Float32 Then Assert.AreEqual(dt, oLayer.getDataType("V"))
        Dim oOut As clsRaster = OutputGrid(Path.Combine(sDir, "out.tif"), 1000, 2000, 10, 5, 5, dt, dNoData)
        Dim bOK As Boolean = job(oLayer, oOut)
        oOut.CloseDataset()
        oLayer.finalise()
        Assert.IsTrue(bOK)
        Return ReadSingles(Path.Combine(sDir, "out.tif"))
    End Function

    <Test>
    Public Sub DistanceToCentrePoint()
        Dim r() As Single = Run(Function(l, o) DistanceTools.ETR_EuclideanDistance(l, o, Nothing), {{2, 2}}, {1}, DataType.GDT_Float32, Single.MinValue)
        Assert.AreEqual(0, r(12), 0.001)
        Assert.AreEqual(10, r(7), 0.001)
        Assert.AreEqual(Math.Sqrt(8) * 10, r(0), 0.001)
        Assert.AreEqual(Math.Sqrt(5) * 10, r(4 + 5 * 3), 0.001)
    End Sub

    <Test>
    Public Sub DirectionToCentrePoint()
        Dim r() As Single = Run(Function(l, o) DistanceTools.ETR_EuclideanDirection(l, o, Nothing), {{2, 2}}, {1}, DataType.GDT_Float32, Single.MinValue)
        Assert.AreEqual(0, r(12), 0.001, "source")
        Assert.AreEqual(180, r(2), 0.001, "north of source")
        Assert.AreEqual(90, r(10), 0.001, "west of source")
        Assert.AreEqual(360, r(22), 0.001, "south of source")
        Assert.AreEqual(225, r(4), 0.001, "north-east of source")
    End Sub

    <Test>
    Public Sub AllocationSplitsBetweenTwoPoints()
        Dim r() As Single = Run(Function(l, o) DistanceTools.ETR_EuclideanAllocation(l, o, Nothing), {{0, 0}, {4, 4}}, {7, 9}, DataType.GDT_Int16, Int16.MinValue)
        Assert.AreEqual(7, r(0)) : Assert.AreEqual(7, r(1 + 5 * 2)) : Assert.AreEqual(7, r(3))
        Assert.AreEqual(9, r(24)) : Assert.AreEqual(9, r(3 + 5 * 2)) : Assert.AreEqual(9, r(1 + 5 * 4))
    End Sub

    <Test>
    Public Sub DistanceFromLineAndPolygonCells()
        ' A line along row 1 and a polygon covering the centres of (3,4) and (4,4).
        Dim sLine As String = WriteShape(Path.Combine(sDir, "line.shp"), wkbGeometryType.wkbLineString, {MakeLine(1001, 1985, 1049, 1985)}, "V", FieldType.OFTInteger, {1})
        Dim sPoly As String = WriteShape(Path.Combine(sDir, "poly.shp"), wkbGeometryType.wkbPolygon, {MakePolygon(1032, 1952, 1048, 1952, 1048, 1958, 1032, 1958)}, "V", FieldType.OFTInteger, {1})
        For Each t In {Tuple.Create(sLine, New Single() {10, 0, 10, 20, 30}), Tuple.Create(sPoly, New Single() {40, 30, 20, 10, 0})}
            Dim oLayer As clsLayer = OpenLayer(t.Item1)
            Dim oOut As clsRaster = OutputGrid(Path.Combine(sDir, "out.tif"), 1000, 2000, 10, 5, 5, DataType.GDT_Float32, Single.MinValue)
            Assert.IsTrue(DistanceTools.ETR_EuclideanDistance(oLayer, oOut, Nothing))
            oOut.CloseDataset()
            oLayer.finalise()
            Dim r() As Single = ReadSingles(Path.Combine(sDir, "out.tif"))
            Assert.AreEqual(t.Item2, Enumerable.Range(0, 5).Select(Function(y) r(4 + 5 * y)).ToArray(), Path.GetFileName(t.Item1))
        Next
    End Sub

    <Test>
    Public Sub NoSourceOnGridFails()
        Dim sShp As String = WriteShape(Path.Combine(sDir, "far.shp"), wkbGeometryType.wkbPoint, {MakePoint(5000, 5000)}, "V", FieldType.OFTInteger, {1})
        Dim oLayer As clsLayer = OpenLayer(sShp)
        Dim oOut As clsRaster = OutputGrid(Path.Combine(sDir, "out.tif"), 1000, 2000, 10, 5, 5, DataType.GDT_Float32, Single.MinValue)
        Assert.IsFalse(DistanceTools.ETR_EuclideanDistance(oLayer, oOut, Nothing))
        oOut.CloseDataset()
        oLayer.finalise()
    End Sub
End Class
End Namespace
