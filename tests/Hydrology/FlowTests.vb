Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL

Namespace HydrologyTests
' giNoFlowAreas, giFillDepressions, giFlowDirD8/Dinf and giFlowAccD8/Dinf through their engine calls, on 6 by 6 DEMs of 10 m cells.
<TestFixture>
Public Class FlowTests
    Private sDir As String

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("flow")
    End Sub

    <TearDown>
    Public Sub Clean()
        RemoveFolder(sDir)
    End Sub

    ' A 6 by 6 DEM with z = f(col, row).
    Private Function Dem(ByVal f As Func(Of Integer, Integer, Single), Optional ByVal sName As String = "dem.tif") As clsRaster
        Dim z(35) As Single
        For i As Integer = 0 To 35
            z(i) = f(i Mod 6, i \ 6)
        Next
        Return FloatRaster(Path.Combine(sDir, sName), 6, 6, z, 10)
    End Function

    ' Runs job(input, output) on an output made as gi* makes it, and reads the output back.
    Private Function Run(ByVal oIn As clsRaster, ByVal eType As DataType, ByVal dNoData As Double, ByVal job As Func(Of clsRaster, clsRaster, Boolean),
                         Optional ByVal sName As String = "out.tif") As Single()
        Dim oOut As clsRaster = OutputLike(Path.Combine(sDir, sName), oIn, eType, dNoData)
        Dim bOK As Boolean = job(oIn, oOut)
        oOut.CloseDataset()
        Assert.IsTrue(bOK)
        Return ReadSingles(Path.Combine(sDir, sName))
    End Function

    ' The south-east plane z = 100 - col - row, drained from the north-west corner to the south-east one.
    Private Function Plane() As clsRaster
        Return Dem(Function(x, y) 100 - x - y)
    End Function

    <Test>
    Public Sub D8DirectionsOnTiltedPlane()
        Dim r() As Single = Run(Plane(), DataType.GDT_Int32, Int32.MinValue, Function(i, o) D8FlowTools.ETR_FlowDirD8(i, o, Nothing))
        For i As Integer = 0 To 35
            Dim x As Integer = i Mod 6, y As Integer = i \ 6
            ' South-east inside; along the south edge east, along the east edge south; 0 at the lowest corner.
            Dim code As Integer = If(x < 5 And y < 5, 2, If(y = 5 And x < 5, 1, If(x = 5 And y < 5, 4, 0)))
            Assert.AreEqual(code, r(i), "cell " & x & "," & y)
        Next
    End Sub

    <Test>
    Public Sub D8AvoidsNoDataAndKeepsIt()
        Dim r() As Single = Run(Dem(Function(x, y) If(x = 3 And y = 3, -9999, 100 - x - y)), DataType.GDT_Int32, Int32.MinValue,
                                Function(i, o) D8FlowTools.ETR_FlowDirD8(i, o, Nothing))
        Assert.AreEqual(Int32.MinValue, r(3 + 6 * 3))
        Assert.AreEqual(1, r(2 + 6 * 2), "east (as steep as south), not the nodata cell south-east")
        Assert.AreEqual(2, r(1 + 6 * 1))
    End Sub

    <Test>
    Public Sub D8AccumulationCountsUpstreamCells()
        Run(Plane(), DataType.GDT_Int32, Int32.MinValue, Function(i, o) D8FlowTools.ETR_FlowDirD8(i, o, Nothing), "d8.tif")
        Dim r() As Single = Run(New clsRaster(Path.Combine(sDir, "d8.tif")), DataType.GDT_Float32, Single.MinValue,
                                Function(i, o) D8FlowTools.ETR_FlowAccD8(i, o, Nothing))
        For i As Integer = 0 To 34
            Dim x As Integer = i Mod 6, y As Integer = i \ 6
            If x < 5 And y < 5 Then Assert.AreEqual(Math.Min(x, y), r(i), "cell " & x & "," & y)
        Next
        Assert.AreEqual(35, r(35), "the outlet drains every other cell")
    End Sub

    <Test>
    Public Sub DinfDirectionIsTheSteepestAngle()
        ' z = 100 - 2 col - row falls twice as fast eastward as southward: 90 + atan(1/2) degrees from north,
        ' which the engine rounds to a tenth of a degree.
        Dim r() As Single = Run(Dem(Function(x, y) 100 - 2 * x - y), DataType.GDT_Float32, -9999, Function(i, o) DinfFlow.ETR_FlowDirDinf(i, o, Nothing))
        Assert.AreEqual(90 + Math.Atan(0.5) * 180 / Math.PI, r(7), 0.05)
        Assert.AreEqual(90 + Math.Atan(0.5) * 180 / Math.PI, r(28), 0.05)
        Assert.AreEqual(90, r(31), 0.01, "south edge")
        Assert.AreEqual(0, r(35), "no outlet at the lowest corner")
    End Sub

    <Test>
    Public Sub DinfAccumulationCountsEachCellOnce()
        Run(Dem(Function(x, y) 100 - 2 * x - y), DataType.GDT_Float32, -9999, Function(i, o) DinfFlow.ETR_FlowDirDinf(i, o, Nothing), "dinf.tif")
        Dim r() As Single = Run(New clsRaster(Path.Combine(sDir, "dinf.tif")), DataType.GDT_Float32, Single.MinValue,
                                Function(i, o) DinfFlow.ETR_FlowAccDinf(i, o, Nothing))
        Assert.AreEqual(1, r(0), 0.0001, "a ridge cell holds itself")
        Assert.AreEqual(36, r(35), 0.001, "all flow ends at the lowest corner")
        Assert.Greater(r(1), 1.0F) : Assert.Less(r(1), 2.0F)
        Assert.AreEqual(2, r(7), 0.0001, "itself, the east share of (0,1) and the south-east share of (0,0)")
    End Sub

    <Test>
    Public Sub DinfAccumulationFollowsAPathLongerThanTheNestingCap()
        ' One column draining north (360 degrees), 100 cells longer than the engine's nesting cap.
        Dim nRows As Integer = LogWriter.DefaultDelay + 100
        Dim dirs(nRows - 1) As Single
        For i As Integer = 0 To nRows - 1
            dirs(i) = 360
        Next
        Dim oDir As clsRaster = FloatRaster(Path.Combine(sDir, "dinf.tif"), 1, nRows, dirs, 10)
        Dim oOut As clsRaster = OutputLike(Path.Combine(sDir, "acc.tif"), oDir, DataType.GDT_Float32, Single.MinValue)
        Dim bOK As Boolean = DinfFlow.ETR_FlowAccDinf(oDir, oOut, Nothing)
        oOut.CloseDataset()
        Assert.IsTrue(bOK)
        Dim r() As Single = ReadSingles(Path.Combine(sDir, "acc.tif"))
        Assert.AreEqual(nRows, r(0), "the top cell drains the whole column")
        Assert.AreEqual(1, r(nRows - 1))
    End Sub

    <Test>
    Public Sub NoFlowAreasFlagPitsAndFlats()
        ' A pit at (3,4), two level cells at (1,1) and (2,1) and a low cell at (4,2) beside a nodata cell (5,2) on z = 100 - col.
        Dim n As Integer
        Dim r() As Single = Run(Dem(Function(x, y) If(x = 3 And y = 4, 30, If(y = 1 And (x = 1 Or x = 2), 40, If(x = 4 And y = 2, 20, If(x = 5 And y = 2, -9999, 100 - x))))),
                                DataType.GDT_Int16, Int16.MinValue,
                                Function(i, o)
                                    n = RasterFlowTools.ETR_NoFlowAreas(i, o, Nothing)
                                    Return n >= 0
                                End Function)
        Assert.AreEqual(3, n)
        Assert.AreEqual(2, r(3 + 6 * 4), "pit")
        Assert.AreEqual(1, r(1 + 6 * 1), "flat") : Assert.AreEqual(1, r(2 + 6 * 1), "flat")
        Assert.AreEqual(Int16.MinValue, r(4 + 6 * 2), "beside nodata")
        Assert.AreEqual(Int16.MinValue, r(0), "edge")
    End Sub

    <Test>
    Public Sub FillDepressionsRaisesPitsToTheirSpill()
        ' Pits at (2,2) and (3,3) on z = 100 - col; they spill east over the 96 m cells of column 4.
        Dim r() As Single = Run(Dem(Function(x, y) If(x = 2 And y = 2, 50, If(x = 3 And y = 3, 60, If(x = 1 And y = 4, -9999, 100 - x)))),
                                DataType.GDT_Float32, Single.MinValue, Function(i, o) RasterFlowTools.ETR_FillDepressions(i, o, Nothing))
        Assert.Greater(r(3 + 6 * 3), 96.0F) : Assert.Less(r(3 + 6 * 3), 96.01F)
        Assert.Greater(r(2 + 6 * 2), r(3 + 6 * 3)) : Assert.Less(r(2 + 6 * 2), 96.01F)
        Assert.AreEqual(98, r(2 + 6 * 1)) : Assert.AreEqual(95, r(5 + 6 * 3))
        Assert.AreEqual(Single.MinValue, r(1 + 6 * 4), "nodata gives the output nodata")
    End Sub
End Class
End Namespace
