Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL

Namespace HydrologyTests
''' <summary>
''' Slope of a tilted plane: a 6 by 6 DEM with 10 m cells and z = 2 * column rises 2 m per 10 m
''' eastwards, a gradient of 0.2: 20 percent, or Atan(0.2) = 11.31 degrees, on every inner cell.
''' </summary>
<TestFixture>
Public Class SlopeTests
    Private sDir As String

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("slope")
    End Sub

    <TearDown>
    Public Sub RemoveFolder()
        TestData.RemoveFolder(sDir)
    End Sub

    Private Function Slope(ByVal bDegrees As Boolean) As Single()
        Dim dem(35) As Single
        For i As Integer = 0 To 35
            dem(i) = 2 * (i Mod 6)
        Next
        Dim oRasterA As clsRaster = FloatRaster(Path.Combine(sDir, "dem.tif"), 6, 6, dem, 10)
        ' giSlopeRaster makes its output with createFromRaster, which finds the GDAL driver by a
        ' hidden name and so fails here; the same Float32 output is made through GDAL instead.
        Dim sOut As String = Path.Combine(sDir, "slope.tif")
        Dim oRasterB As clsRaster = OutputLike(sOut, oRasterA, DataType.GDT_Float32, Single.MinValue)

        Assert.IsTrue(RasterOperations.ETR_Slope(oRasterA, oRasterB, bDegrees, Nothing))
        oRasterB.CloseDataset()
        oRasterA.CloseDataset()

        Return ReadSingles(sOut)
    End Function

    <Test>
    Public Sub SlopeInDegreesOfPlane()
        Dim result() As Single = Slope(True)
        For y As Integer = 1 To 4
            For x As Integer = 1 To 4
                Assert.AreEqual(Math.Atan(0.2) * 180 / Math.PI, result(x + 6 * y), 0.001, "cell " & x & "," & y)
            Next
        Next
    End Sub

    <Test>
    Public Sub SlopeInPercentOfPlane()
        Dim result() As Single = Slope(False)
        For y As Integer = 1 To 4
            For x As Integer = 1 To 4
                Assert.AreEqual(20.0, result(x + 6 * y), 0.001, "cell " & x & "," & y)
            Next
        Next
    End Sub
End Class
End Namespace
