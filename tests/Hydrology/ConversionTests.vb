Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace HydrologyTests
''' <summary>
''' Vector to raster and back, and cell type / nodata changes, through the workers of giFeaturesToRaster,
''' giDensityRaster, giChangeRasterType, giChangeNoData, giFeaturesTo3DRaster, giTinToRaster and
''' giRasterToContours. Grids are 6 by 6 cells of 10 m with the top left corner at (1000, 2000); the
''' output raster is the grid gi* would make with that extent.
''' </summary>
<TestFixture>
Public Class ConversionTests
    Private sDir As String
    Private Const N As Integer = 6

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("conv")
    End Sub

    <TearDown>
    Public Sub RemoveFolder()
        TestData.RemoveFolder(sDir)
    End Sub

    ' The centre of cell (column, row).
    Private Shared Function Cx(ByVal c As Double) As Double
        Return 1005 + 10 * c
    End Function
    Private Shared Function Cy(ByVal r As Double) As Double
        Return 1995 - 10 * r
    End Function

    ' Burns a layer into a new output of the type gi* picks from its value field.
    Private Function Burn(ByVal oLayer As clsLayer, ByVal bThick As Boolean) As Single()
        Dim eType As DataType = oLayer.getDataType(oLayer.valueField)
        Dim dNoData As Double = If(eType = DataType.GDT_Float32, Single.MinValue, If(eType = DataType.GDT_Int16, Int16.MinValue, Int32.MinValue))
        Dim sOut As String = Path.Combine(sDir, "burn.tif")
        Dim oOut As clsRaster = OutputGrid(sOut, 1000, 2000, 10, N, N, eType, dNoData)
        Assert.IsTrue(RasterConversions.ETR_FeaturesToRaster(oLayer, oOut, bThick, Nothing))
        oOut.CloseDataset()
        oLayer.finalise()
        Return ReadSingles(sOut)
    End Function

    <Test>
    Public Sub FeaturesToRasterBurnsPointsByPriority()
        ' Two points share cell (1, 1): ordered by the priority field the one with priority 2 comes
        ' last and stays. The integer field gives an Int16 raster.
        Dim sIn As String = WriteShape(Path.Combine(sDir, "pts.shp"), wkbGeometryType.wkbPoint, _
            {MakePoint(Cx(1), Cy(1)), MakePoint(Cx(1) + 2, Cy(1) - 2), MakePoint(Cx(4), Cy(3))}, "H", FieldType.OFTInteger, {5, 9, 7})
        AddField(sIn, "PRIO", FieldType.OFTInteger, {2, 1, 3})
        Dim result() As Single = Burn(OpenLayer(sIn, "H", "PRIO"), False)
        For k As Integer = 0 To result.Length - 1
            Dim expected As Single = If(k = 1 + N, 5, If(k = 4 + 3 * N, 7, Int16.MinValue))
            Assert.AreEqual(expected, result(k), "cell " & k)
        Next
    End Sub

    <Test>
    Public Sub FeaturesToRasterBurnsThinAndThickLines()
        ' A diagonal from the centre of cell (0, 0) to that of (5, 5): the thin line takes the six
        ' diagonal cells, the thick one also the cell beside each step, eleven in all.
        Dim sIn As String = WriteShape(Path.Combine(sDir, "line.shp"), wkbGeometryType.wkbLineString, _
            {MakeLine(Cx(0), Cy(0), Cx(5), Cy(5))}, "H", FieldType.OFTReal, {2.5})
        Dim thin() As Single = Burn(OpenLayer(sIn, "H"), False)
        Dim thick() As Single = Burn(OpenLayer(sIn, "H"), True)
        For c As Integer = 0 To N - 1
            Assert.AreEqual(2.5, thin(c + N * c))
            If c > 0 Then Assert.AreEqual(2.5, thick(c + N * (c - 1)), "beside step " & c)
        Next
        Assert.AreEqual(6, thin.Count(Function(v) v = 2.5))
        Assert.AreEqual(11, thick.Count(Function(v) v = 2.5))
    End Sub

    <Test>
    Public Sub FeaturesToRasterFillsPolygonsByCellCentre()
        ' The polygon covers the centres of columns 1-3 of rows 2-4; an edge at 1028 leaves column
        ' 2's centre (1025) inside and column 3's (1035) outside on the row where it applies.
        Dim sIn As String = WriteShape(Path.Combine(sDir, "poly.shp"), wkbGeometryType.wkbPolygon, _
            {MakePolygon(1011, 1952, 1040, 1952, 1040, 1970, 1028, 1970, 1028, 1982, 1011, 1982)}, "H", FieldType.OFTReal, {4})
        Dim result() As Single = Burn(OpenLayer(sIn, "H"), False)
        Dim inside As New HashSet(Of Integer) From {1 + 2 * N, 2 + 2 * N, 1 + 3 * N, 2 + 3 * N, 3 + 3 * N, 1 + 4 * N, 2 + 4 * N, 3 + 4 * N}
        For k As Integer = 0 To result.Length - 1
            Assert.AreEqual(If(inside.Contains(k), 4, Single.MinValue), result(k), "cell " & k)
        Next
    End Sub

    <Test>
    Public Sub FeaturesToRasterRejectsBadInput()
        ' A missing value field has no cell type (GDT_Unknown, where gi* stops), and a multipoint
        ' layer is not burned.
        Dim sIn As String = WriteShape(Path.Combine(sDir, "pts.shp"), wkbGeometryType.wkbPoint, {MakePoint(Cx(1), Cy(1))}, "H", FieldType.OFTReal, {1})
        Dim oLayer As clsLayer = OpenLayer(sIn, "NONE")
        Assert.AreEqual(DataType.GDT_Unknown, oLayer.getDataType("NONE"))
        oLayer.finalise()
        Dim mp As New Geometry(wkbGeometryType.wkbMultiPoint)
        mp.AddGeometry(MakePoint(Cx(1), Cy(1)))
        Dim sMulti As String = WriteShape(Path.Combine(sDir, "multi.shp"), wkbGeometryType.wkbMultiPoint, {mp}, "H", FieldType.OFTReal, {1})
        Dim oMulti As clsLayer = OpenLayer(sMulti, "H")
        Dim oOut As clsRaster = OutputGrid(Path.Combine(sDir, "m.tif"), 1000, 2000, 10, N, N, DataType.GDT_Float32, Single.MinValue)
        Assert.IsFalse(RasterConversions.ETR_FeaturesToRaster(oMulti, oOut, False, Nothing))
        oOut.CloseDataset()
        oMulti.finalise()
    End Sub

    <Test>
    Public Sub DensitySpreadsValuesOverTheRadius()
        ' A point of value 10 at cell (2, 2), radius 10 m (one cell), coefficient 2: the cell and its
        ' four side neighbours get 2 * 10 / (pi * 10^2); the rest 0.
        Dim sIn As String = WriteShape(Path.Combine(sDir, "pts.shp"), wkbGeometryType.wkbPoint, {MakePoint(Cx(2), Cy(2))}, "H", FieldType.OFTReal, {10})
        Dim oLayer As clsLayer = OpenLayer(sIn, "H")
        Dim sOut As String = Path.Combine(sDir, "dens.tif")
        Dim oOut As clsRaster = OutputGrid(sOut, 1000, 2000, 10, N, N, DataType.GDT_Float32, Single.MinValue)
        Assert.IsTrue(RasterConversions.ETR_DensityRaster(oLayer, oOut, 10, 2, Nothing))
        ' A radius under one cell is refused.
        Assert.IsFalse(RasterConversions.ETR_DensityRaster(oLayer, oOut, 5, 2, Nothing))
        oOut.CloseDataset()
        oLayer.finalise()
        Dim result() As Single = ReadSingles(sOut)
        Dim hit As New HashSet(Of Integer) From {2 + 2 * N, 1 + 2 * N, 3 + 2 * N, 2 + N, 2 + 3 * N}
        For k As Integer = 0 To result.Length - 1
            Assert.AreEqual(If(hit.Contains(k), 20 / (Math.PI * 100), 0), result(k), 0.00001, "cell " & k)
        Next
    End Sub

    <Test>
    Public Sub ChangeRasterTypeRoundsAndMapsNoData()
        ' Float32 to Int16: values are rounded, the input nodata becomes the output's (-32768).
        Dim oIn As clsRaster = FloatRaster(Path.Combine(sDir, "in.tif"), 2, 2, {1.4F, 2.6F, -9999, -3.5F}, 10)
        Dim sOut As String = Path.Combine(sDir, "int.tif")
        Dim oOut As clsRaster = OutputLike(sOut, oIn, DataType.GDT_Int16, Int16.MinValue)
        Assert.IsTrue(RasterOperations.ETR_RasterChangeDataType(oIn, oOut, Nothing))
        oOut.CloseDataset()
        oIn.CloseDataset()
        Assert.AreEqual(New Single() {1, 3, Int16.MinValue, -4}, ReadSingles(sOut))
    End Sub

    <Test>
    Public Sub ChangeNoDataFromValueOrRaster()
        ' giChangeNoData copies the input and fills its nodata cells in place: with a value, or
        ' with the cells of a second raster on the same grid where that one has data.
        Dim a() As Single = {1, -9999, 3, -9999}
        Dim sOut As String = WriteTif(Path.Combine(sDir, "copy.tif"), 2, 2, a, DataType.GDT_Float32, Grid(1000, 2000, 10), -9999)
        Dim oCopy As clsRaster = OpenForUpdate(sOut)
        Assert.IsTrue(RasterCalculator.ETR_ReplaceNoData(oCopy, Nothing, 7, Nothing))
        oCopy.CloseDataset()
        Assert.AreEqual(New Single() {1, 7, 3, 7}, ReadSingles(sOut))

        WriteTif(sOut, 2, 2, a, DataType.GDT_Float32, Grid(1000, 2000, 10), -9999)
        Dim oB As clsRaster = FloatRaster(Path.Combine(sDir, "b.tif"), 2, 2, {10, 20, 30, -5}, 10, -5)
        oCopy = OpenForUpdate(sOut)
        Assert.IsTrue(RasterCalculator.ETR_ReplaceNoData(oCopy, oB, 0, Nothing))
        oCopy.CloseDataset()
        oB.CloseDataset()
        Assert.AreEqual(New Single() {1, 20, 3, -9999}, ReadSingles(sOut))
    End Sub

    <Test>
    Public Sub ChangeNoDataWhenNoDataIsNoExactSingle()
        ' Float64 rasters whose nodata values, -9999.9 and 0.1, have no exact Single.
        Dim a() As Double = {1, -9999.9, 3, -9999.9}
        Dim sOut As String = WriteTif(Path.Combine(sDir, "copy.tif"), 2, 2, a, DataType.GDT_Float64, Grid(1000, 2000, 10), -9999.9)
        Dim oCopy As clsRaster = OpenForUpdate(sOut)
        Assert.IsTrue(RasterCalculator.ETR_ReplaceNoData(oCopy, Nothing, 7, Nothing))
        oCopy.CloseDataset()
        Assert.AreEqual(New Single() {1, 7, 3, 7}, ReadSingles(sOut))

        WriteTif(sOut, 2, 2, a, DataType.GDT_Float64, Grid(1000, 2000, 10), -9999.9)
        Dim sB As String = WriteTif(Path.Combine(sDir, "b.tif"), 2, 2, New Double() {10, 20, 30, 0.1}, DataType.GDT_Float64, Grid(1000, 2000, 10), 0.1)
        Dim oB As New clsRaster(sB)
        oCopy = OpenForUpdate(sOut)
        Assert.IsTrue(RasterCalculator.ETR_ReplaceNoData(oCopy, oB, 0, Nothing))
        oCopy.CloseDataset()
        oB.CloseDataset()
        Assert.AreEqual(New Single() {1, 20, 3, -9999.9F}, ReadSingles(sOut), "B's nodata cell is not copied")
    End Sub

    <Test>
    Public Sub FeaturesTo3DTakesHeightsFromTheRaster()
        ' DEM z = 2 * column + 100 * row. A point gets the height of its cell; a line sampled
        ' every 5 m gets a vertex every 5 m, each with the height of the cell it lies on, and so
        ' do the rings of each polygon of a 25D multipolygon.
        Dim dem(N * N - 1) As Single
        For i As Integer = 0 To dem.Length - 1
            dem(i) = 2 * (i Mod N) + 100 * (i \ N)
        Next
        Dim oDem As clsRaster = FloatRaster(Path.Combine(sDir, "dem.tif"), N, N, dem, 10)
        Dim pMulti As New Geometry(wkbGeometryType.wkbMultiPolygon25D)
        pMulti.AddGeometry(MakePolygonZ(Cx(0), Cy(0), 0, Cx(1), Cy(0), 0, Cx(1), Cy(1), 0, Cx(0), Cy(1), 0))
        pMulti.AddGeometry(MakePolygonZ(Cx(3), Cy(3), 0, Cx(4), Cy(3), 0, Cx(4), Cy(4), 0, Cx(3), Cy(4), 0))
        For Each t In {Tuple.Create("pts", wkbGeometryType.wkbPoint, MakePoint(Cx(3), Cy(2))), _
                       Tuple.Create("line", wkbGeometryType.wkbLineString, MakeLine(Cx(0), Cy(1), Cx(4), Cy(1))), _
                       Tuple.Create("multi", wkbGeometryType.wkbMultiPolygon25D, pMulti)}
            Dim sIn As String = WriteShape(Path.Combine(sDir, t.Item1 & ".shp"), t.Item2, {t.Item3}, "H", FieldType.OFTReal, {1})
            Dim oLayerA As clsLayer = OpenLayer(sIn)
            Dim oLayerB As New clsLayer()
            Dim sOut As String = Path.Combine(sDir, t.Item1 & "3d.shp")
            Assert.IsTrue(oLayerB.createFromLayer(sOut, oLayerA))
            Assert.IsTrue(RasterConversions.ETR_FeaturesTo3DRaster(oLayerA, oDem, oLayerB, 5, Nothing))
            oLayerB.finalise()
            oLayerA.finalise()
            Dim g As Geometry = ReadFeatures(sOut, "H")(0).Item1
            If t.Item1 = "pts" Then
                Assert.AreEqual(206, g.GetZ(0))
            ElseIf t.Item1 = "multi" Then
                Dim pRing As Geometry = g.GetGeometryRef(0).GetGeometryRef(0)
                Assert.AreEqual(9, pRing.GetPointCount())
                Assert.AreEqual(2, pRing.GetZ(2), 0.000001)
            Else
                Assert.AreEqual(9, g.GetPointCount())
                For k As Integer = 0 To 8
                    Assert.AreEqual(Cx(0) + 5 * k, g.GetX(k), 0.000001)
                    Assert.AreEqual(100 + 2 * Math.Floor(k / 2 + 0.5), g.GetZ(k), 0.000001, "vertex " & k)
                Next
            End If
        Next
        oDem.CloseDataset()
    End Sub

    <Test>
    Public Sub TinToRasterInterpolatesTriangles()
        ' Two triangles over 0..60 by 0..60 on the plane z = x + 2 y, so every cell centre gets
        ' x + 2 y; the grid is the one giTinToRaster makes over the TIN's extent.
        Dim z = Function(x As Double, y As Double) x + 2 * y
        Dim sTin As String = WriteShape(Path.Combine(sDir, "tin.shp"), wkbGeometryType.wkbPolygon25D, _
            {MakePolygonZ(0, 0, z(0, 0), 60, 0, z(60, 0), 60, 60, z(60, 60)), MakePolygonZ(0, 0, z(0, 0), 60, 60, z(60, 60), 0, 60, z(0, 60))}, _
            "ID", FieldType.OFTInteger, {1, 2})
        Dim oTin As New clsTin()
        Assert.IsTrue(oTin.readTin(sTin, Nothing))
        Assert.AreEqual(New Double() {0, 60, 0, 60}, {oTin.xMin, oTin.xMax, oTin.yMin, oTin.yMax})
        Dim sOut As String = Path.Combine(sDir, "tin.tif")
        Dim oOut As clsRaster = OutputGrid(sOut, 0, 60, 10, N, N, DataType.GDT_Float32, Single.MinValue)
        Assert.IsTrue(RasterAlgorithms.ETR_TinToRaster(oTin, oOut, Nothing))
        oOut.CloseDataset()
        Dim result() As Single = ReadSingles(sOut)
        For k As Integer = 0 To result.Length - 1
            Assert.AreEqual(z(5 + 10 * (k Mod N), 55 - 10 * (k \ N)), result(k), 0.001, "cell " & k)
        Next
    End Sub

    <Test>
    Public Sub RasterToContoursAtEachLevel()
        ' A DEM rising 2 per cell eastwards (0 to 10): levels 3, 6 and 9 (base 0, interval 3) run
        ' north-south half way between the cells with 2 and 4, 6 and 8 (on cell 3), and 8 and 10.
        Dim dem(N * N - 1) As Single
        For i As Integer = 0 To dem.Length - 1
            dem(i) = 2 * (i Mod N)
        Next
        Dim oDem As clsRaster = FloatRaster(Path.Combine(sDir, "dem.tif"), N, N, dem, 10)
        Dim sOut As String = WriteShape(Path.Combine(sDir, "cont.shp"), wkbGeometryType.wkbLineString, {}, "ELEVATION", FieldType.OFTReal, {})
        Dim oLayer As clsLayer = OpenLayer(sOut)
        Assert.IsTrue(ContourGenerator.ETR_RasterToContours(oDem, oLayer, 0, 3, 0, False, Nothing))
        oLayer.finalise()
        oDem.CloseDataset()
        Dim expectedX As New Dictionary(Of Double, Double) From {{3, Cx(1.5)}, {6, Cx(3)}, {9, Cx(4.5)}}
        Dim features As List(Of Tuple(Of Geometry, Double)) = ReadFeatures(sOut, "ELEVATION")
        Assert.AreEqual(3, features.Count)
        For Each f In features
            Dim parts As Integer = f.Item1.GetGeometryCount()
            Assert.AreEqual(N - 1, parts, "one piece per row gap at level " & f.Item2)
            For p As Integer = 0 To parts - 1
                Dim ln As Geometry = f.Item1.GetGeometryRef(p)
                For k As Integer = 0 To ln.GetPointCount() - 1
                    Assert.AreEqual(expectedX(f.Item2), ln.GetX(k), 0.000001, "level " & f.Item2)
                Next
            Next
        Next
    End Sub
End Class
End Namespace
