Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL

Namespace HydrologyTests
''' <summary>
''' giRasterClipWithEnvelope and giResampleRaster through RasterConversions.ETR_ClipRaster and
''' RasterResampler.ETR_ResampleRaster, on a 6 by 6 grid of 10 m cells (top left 1000, 2000) holding
''' z = column + 6 * row. Outputs are the grids gi* makes for them with clsRaster.createFromRaster.
''' </summary>
<TestFixture>
Public Class ClipTests
    Private sDir As String
    Private Const N As Integer = 6

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("clip")
    End Sub

    <TearDown>
    Public Sub RemoveFolder()
        TestData.RemoveFolder(sDir)
    End Sub

    Private Function Input() As clsRaster
        Dim z(N * N - 1) As Single
        For i As Integer = 0 To z.Length - 1
            z(i) = i
        Next
        Return FloatRaster(Path.Combine(sDir, "in.tif"), N, N, z, 10)
    End Function

    <Test>
    Public Sub ClipWithEnvelopeTakesTheCellsItTouches()
        ' The envelope x 1012-1038, y 1948-1978 snaps outward to columns 1-3 and rows 2-5
        ' (createFromRaster with an extent): a 3 by 4 window with its top left at (1010, 1980).
        Dim oIn As clsRaster = Input()
        Dim sOut As String = Path.Combine(sDir, "clip.tif")
        Dim oOut As clsRaster = OutputGrid(sOut, 1010, 1980, 10, 3, 4, DataType.GDT_Float32, -9999)
        Assert.IsTrue(RasterConversions.ETR_ClipRaster(oIn, oOut, Nothing))
        oOut.CloseDataset()
        oIn.CloseDataset()
        Dim result() As Single = ReadSingles(sOut)
        For r As Integer = 0 To 3
            For c As Integer = 0 To 2
                Assert.AreEqual((c + 1) + N * (r + 2), result(c + 3 * r), "cell " & c & "," & r)
            Next
        Next
    End Sub

    ' Resamples the input onto an output grid of nX by nY cells of dCell with top left (xMin, yMax).
    Private Function Resample(ByVal xMin As Double, ByVal yMax As Double, ByVal dCell As Double, ByVal nX As Integer, ByVal nY As Integer) As Single()
        Dim oIn As clsRaster = Input()
        Dim sOut As String = Path.Combine(sDir, "res" & dCell & ".tif")
        Dim oOut As clsRaster = OutputGrid(sOut, xMin, yMax, dCell, nX, nY, DataType.GDT_Float32, -9999)
        Assert.IsTrue(RasterResampler.ETR_ResampleRaster(oIn, oOut, "", Nothing))
        oOut.CloseDataset()
        oIn.CloseDataset()
        Return ReadSingles(sOut)
    End Function

    <Test>
    Public Sub ResampleTakesTheCellUnderEachCentre()
        ' 5 m cells: each input cell splits into four.
        Dim fine() As Single = Resample(1000, 2000, 5, 12, 12)
        For k As Integer = 0 To fine.Length - 1
            Assert.AreEqual((k Mod 12) \ 2 + N * ((k \ 12) \ 2), fine(k), "fine cell " & k)
        Next
        ' 10 m cells over x 1020-1050, y 1950-1990: the input window from column 2, row 1.
        Dim part() As Single = Resample(1020, 1990, 10, 3, 4)
        For k As Integer = 0 To part.Length - 1
            Assert.AreEqual((k Mod 3) + 2 + N * (k \ 3 + 1), part(k), "window cell " & k)
        Next
    End Sub

    <Test>
    Public Sub ResampleKeepsTheLastColumnAndRowInsideTheOverlap()
        ' 10 m cells shifted by 3 m (top left 1003, 1997): the overlap ends at x 1060 and y 1940,
        ' past the centres 1058 and 1942 of the last column and row, so every cell takes the
        ' input cell under its centre, the same column and row.
        Dim shifted() As Single = Resample(1003, 1997, 10, N, N)
        For k As Integer = 0 To shifted.Length - 1
            Assert.AreEqual(k, shifted(k), "shifted cell " & k)
        Next
    End Sub

    <Test>
    Public Sub ResampleRefusesGridsThatDoNotOverlap()
        Dim oIn As clsRaster = Input()
        Dim oOut As clsRaster = OutputGrid(Path.Combine(sDir, "away.tif"), 5000, 5000, 10, 2, 2, DataType.GDT_Float32, -9999)
        Assert.IsFalse(RasterResampler.ETR_ResampleRaster(oIn, oOut, "", Nothing))
        oOut.CloseDataset()
        oIn.CloseDataset()
    End Sub
End Class
End Namespace
