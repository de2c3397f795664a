Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL

Namespace HydrologyTests
''' <summary>
''' The surface jobs (giAspectRaster, giHillshadeRaster, giRasterCurvature, giRasterInvert, giRasterSmooth,
''' giRasterCleanBoundaries) through their RasterOperations workers, on 6 by 6 grids of 10 m cells.
''' Each gi* makes its output with clsRaster.createFromRaster*, which needs a hidden driver name; the
''' same output is made here through GDAL.
''' </summary>
<TestFixture>
Public Class SurfaceTests
    Private sDir As String
    Private Const N As Integer = 6

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("surface")
    End Sub

    <TearDown>
    Public Sub RemoveFolder()
        TestData.RemoveFolder(sDir)
    End Sub

    ' A 6 by 6 grid with z = f(column, row).
    Private Shared Function Surface(ByVal f As Func(Of Integer, Integer, Single)) As Single()
        Dim z(N * N - 1) As Single
        For i As Integer = 0 To z.Length - 1
            z(i) = f(i Mod N, i \ N)
        Next
        Return z
    End Function

    ' Runs a worker from input values to a Float32 output (nodata Single.MinValue, as gi* makes it
    ' for these jobs), returning the output cells.
    Private Function Run(ByVal dem() As Single, ByVal job As Func(Of clsRaster, clsRaster, Boolean), _
                         Optional ByVal bSameType As Boolean = False, Optional ByVal dNoData As Double = -9999) As Single()
        Dim oIn As clsRaster = FloatRaster(Path.Combine(sDir, "in.tif"), N, N, dem, 10, dNoData)
        Dim sOut As String = Path.Combine(sDir, "out.tif")
        ' createFromRasterEmpty (smooth, clean boundaries) and the extent overload of
        ' createFromRaster (invert) keep the input's type and nodata.
        Dim oOut As clsRaster = OutputLike(sOut, oIn, DataType.GDT_Float32, If(bSameType, dNoData, Single.MinValue))
        Assert.IsTrue(job(oIn, oOut))
        oOut.CloseDataset()
        oIn.CloseDataset()
        Return ReadSingles(sOut)
    End Function

    Private Shared Sub AssertInner(ByVal expected As Double, ByVal result() As Single, ByVal sWhat As String)
        For y As Integer = 1 To N - 2
            For x As Integer = 1 To N - 2
                Assert.AreEqual(expected, result(x + N * y), 0.001, sWhat & " at cell " & x & "," & y)
            Next
        Next
    End Sub

    <Test>
    Public Sub AspectFacesDownhill()
        ' Rising east: the slope faces west (270). Rising east and north: it faces south-west (225).
        Dim east() As Single = Run(Surface(Function(c, r) 2 * c), Function(a, b) RasterOperations.ETR_Aspect(a, b, Nothing))
        AssertInner(270, east, "east-rising plane")
        Dim northEast() As Single = Run(Surface(Function(c, r) 2 * c + 2 * (N - r)), Function(a, b) RasterOperations.ETR_Aspect(a, b, Nothing))
        AssertInner(225, northEast, "north-east-rising plane")
        ' Rising north it faces south (180), rising south it faces north (0).
        AssertInner(180, Run(Surface(Function(c, r) 2 * (N - r)), Function(a, b) RasterOperations.ETR_Aspect(a, b, Nothing)), "north-rising plane")
        AssertInner(0, Run(Surface(Function(c, r) 2 * r), Function(a, b) RasterOperations.ETR_Aspect(a, b, Nothing)), "south-rising plane")
        ' A flat surface has no aspect: -1.
        AssertInner(-1, Run(Surface(Function(c, r) 5), Function(a, b) RasterOperations.ETR_Aspect(a, b, Nothing)), "flat")
    End Sub

    <Test>
    Public Sub HillshadeLightsTheSlopeFacingTheSun()
        ' A west-facing slope of gradient 0.2 at 45 degrees sun altitude:
        ' cos(45) sin(s) cos(aspect - azimuth) + sin(45) cos(s), s = Atan(0.2).
        Dim s As Double = Math.Atan(0.2), a As Double = Math.PI / 4
        Dim dem() As Single = Surface(Function(c, r) 2 * c)
        AssertInner(Math.Cos(a) * Math.Sin(s) + Math.Sin(a) * Math.Cos(s), _
                    Run(dem, Function(i, o) RasterOperations.ETR_Hillshade(i, o, 270, 45, Nothing)), "sun in the west")
        AssertInner(-Math.Cos(a) * Math.Sin(s) + Math.Sin(a) * Math.Cos(s), _
                    Run(dem, Function(i, o) RasterOperations.ETR_Hillshade(i, o, 90, 45, Nothing)), "sun in the east")
    End Sub

    <Test>
    Public Sub HillshadeOfASlopeRisingOneCellPerCell()
        ' Rising south by the cell size per row, the slope is 45 degrees and faces north like a
        ' gentler one: a sun in the north at 45 degrees lights it fully, one in the south not at all.
        Dim dem() As Single = Surface(Function(c, r) 10 * r)
        AssertInner(1, Run(dem, Function(i, o) RasterOperations.ETR_Hillshade(i, o, 0, 45, Nothing)), "sun in the north")
        AssertInner(0, Run(dem, Function(i, o) RasterOperations.ETR_Hillshade(i, o, 180, 45, Nothing)), "sun in the south")
    End Sub

    <Test>
    Public Sub CurvatureOfTroughAndBowl()
        ' A trough z = column^2 (10 m cells): second difference 2, so d2z/dx2 = 2 / 100 and the
        ' across-slope direction is straight: plan -200 * 0.01 = -2, tangential +2, profile 0.
        Dim trough() As Single = Surface(Function(c, r) c * c)
        For Each op In {Tuple.Create("plan", -2.0), Tuple.Create("tangential", 2.0), Tuple.Create("profile", 0.0)}
            Dim result() As Single = Run(trough, Function(i, o) RasterOperations.ETR_RasterCurvature(i, o, op.Item1, Nothing))
            For y As Integer = 1 To N - 2
                For x As Integer = 1 To N - 2
                    Assert.AreEqual(op.Item2, result(x + N * y), 0.001, op.Item1 & " at cell " & x & "," & y)
                Next
            Next
        Next
        ' A bowl z = column^2 + row^2 curves the same way everywhere, also where the two slopes
        ' cancel out in sum (column = row): plan -200 * (0.01 + 0.01) = -4.
        AssertInner(-4, Run(Surface(Function(c, r) c * c + r * r), Function(i, o) RasterOperations.ETR_RasterCurvature(i, o, "plan", Nothing)), "bowl")
    End Sub

    <Test>
    Public Sub InvertFlipsValuesWithinTheirRange()
        ' min 10, max 50: v becomes 50 - v + 10; the nodata cell stays nodata. giRasterInvert's
        ' output keeps the input's type and nodata.
        Dim dem() As Single = Surface(Function(c, r) 10 + c + 7 * r)
        dem(7) = -9999
        Dim result() As Single = Run(dem, Function(i, o) RasterOperations.ETR_RasterInvert(i, o, Nothing), True)
        For k As Integer = 0 To dem.Length - 1
            If k = 7 Then
                Assert.AreEqual(-9999, result(k))
            Else
                Assert.AreEqual(60 - dem(k), result(k), 0.0001, "cell " & k)
            End If
        Next
    End Sub

    <Test>
    Public Sub InvertTakesEachBandsOwnRange()
        ' Band 1 holds 10 to 45 and band 2 holds 100 to 135; band 2 is flipped within its own
        ' range, v becoming 235 - v.
        Dim sIn As String = Path.Combine(sDir, "in2.tif")
        Dim sOut As String = Path.Combine(sDir, "out2.tif")
        Dim band1(N * N - 1) As Single
        Dim band2(N * N - 1) As Single
        For i As Integer = 0 To band1.Length - 1
            band1(i) = 10 + i
            band2(i) = 100 + i
        Next
        For Each sFile As String In New String() {sIn, sOut}
            Using ds As Dataset = Gdal.GetDriverByName("GTiff").Create(sFile, N, N, 2, DataType.GDT_Float32, Nothing)
                ds.SetGeoTransform(Grid(1000, 2000, 10))
                ds.GetRasterBand(1).SetNoDataValue(-9999)
                ds.GetRasterBand(2).SetNoDataValue(-9999)
                If sFile = sIn Then
                    ds.GetRasterBand(1).WriteRaster(0, 0, N, N, band1, N, N, 0, 0)
                    ds.GetRasterBand(2).WriteRaster(0, 0, N, N, band2, N, N, 0, 0)
                End If
            End Using
        Next
        Dim oIn As New clsRaster(sIn)
        Dim oOut As clsRaster = OpenForUpdate(sOut)
        Assert.IsTrue(RasterOperations.ETR_RasterInvert(oIn, oOut, Nothing))
        oOut.CloseDataset()
        oIn.CloseDataset()
        Dim result(N * N - 1) As Single
        Using ds As Dataset = Gdal.Open(sOut, Access.GA_ReadOnly)
            ds.GetRasterBand(2).ReadRaster(0, 0, N, N, result, N, N, 0, 0)
        End Using
        For k As Integer = 0 To result.Length - 1
            Assert.AreEqual(235 - band2(k), result(k), 0.0001, "cell " & k)
        Next
    End Sub

    <Test>
    Public Sub SmoothSpreadsASpikeByItsWeights()
        ' One cell of 100 in a field of 0. The 3x3 filter weighs the centre 6, side cells 4 and
        ' corner cells 4 / sqrt(2), 33.31 in all; the 5x5 filter weighs the centre 41 of 273.
        Dim spike() As Single = Surface(Function(c, r) If(c = 2 And r = 2, 100, 0))
        Dim total3 As Double = 6 + 4 * 4 + 4 * 4 / Math.Sqrt(2)
        Dim s3() As Single = Run(spike, Function(i, o) RasterOperations.ETR_RasterSmooth(i, o, 3, Nothing), True)
        Assert.AreEqual(600 / total3, s3(2 + 2 * N), 0.001)
        Assert.AreEqual(400 / total3, s3(3 + 2 * N), 0.001)
        Assert.AreEqual(0, s3(5 + 5 * N), 0.001)
        Dim s5() As Single = Run(spike, Function(i, o) RasterOperations.ETR_RasterSmooth(i, o, 5, Nothing), True)
        Assert.AreEqual(4100 / 273, s5(2 + 2 * N), 0.001)
    End Sub

    <Test>
    Public Sub CleanBoundariesTakesTheMajority()
        ' Zone 1 on the left three columns, zone 2 on the right; one stray 2 inside zone 1. The
        ' majority is the same whether nodata is below the values or above them (255).
        Dim zones() As Single = Surface(Function(c, r) If(c < 3, 1, 2))
        zones(1 + 2 * N) = 2
        For Each dNoData As Double In {-9999, 255}
            Dim result() As Single = Run(zones, Function(i, o) RasterOperations.ETR_RasterCleanBoundaries(i, o, Nothing), True, dNoData)
            Assert.AreEqual(1, result(1 + 2 * N), "stray cell")
            For k As Integer = 0 To zones.Length - 1
                If k <> 1 + 2 * N Then Assert.AreEqual(zones(k), result(k), "cell " & k & ", nodata " & dNoData)
            Next
        Next
    End Sub

    <Test>
    Public Sub NoDataAndEdgeCells()
        ' Nodata cells (column 3) stay nodata; a neighbour that is nodata or off the raster takes the
        ' centre's value, so next to it the east-rising plane shows half its gradient (10 %).
        Dim dem() As Single = Surface(Function(c, r) If(c = 3, -9999, 2 * c))
        Dim result() As Single = Run(dem, Function(i, o) RasterOperations.ETR_Slope(i, o, False, Nothing))
        Assert.AreEqual(Single.MinValue, result(3 + 2 * N))
        Assert.AreEqual(10, result(2 + 2 * N), 0.001, "west of the nodata column")
        Assert.AreEqual(10, result(0 + 4 * N), 0.001, "on the west edge")
        Assert.AreEqual(20, result(1 + 4 * N), 0.001, "inner cell")
    End Sub
End Class
End Namespace
