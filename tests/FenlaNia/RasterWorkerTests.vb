Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports OSGeo.GDAL
Imports ModuleFlags = RasterTools.ModuleFlags

Namespace FenlaNiaTests
''' <summary>The raster edit workers of ModuleFlags, called as their tools call them, on a 6 by 6 grid of 10 m cells
''' (top left 1000, 2000) holding z = column + 6 * row unless a test says otherwise.</summary>
<TestFixture>
Public Class RasterWorkerTests : Inherits WorkerFixture

    Private Function Ramp() As IRasterDataset2
        Return Dem("in.tif", Function(c, r) c + N * r)
    End Function

    Private Shared Function Env(ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double) As IEnvelope
        Dim e As IEnvelope = New EnvelopeClass
        e.PutCoords(xMin, yMin, xMax, yMax)
        Return e
    End Function

    <Test>
    Public Sub ClipToEnvelopeSnapsToCells()
        ' x 1012-1038, y 1948-1978 takes columns 1-3 and rows 2-5.
        Dim sMsg As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags.ClipRasterToEnvelope(Ramp(), Out("clip.tif"), Env(1012, 1948, 1038, 1978), sMsg), sMsg)
        Assert.AreEqual(12, r.Length)
        For k As Integer = 0 To 11
            Assert.AreEqual((k Mod 3 + 1) + N * (k \ 3 + 2), r(k), "cell " & k)
        Next
    End Sub

    <Test>
    Public Sub ResampleToHalfCells()
        ' 5 m cells over the raster's own extent: each cell splits into four.
        Dim sMsg As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags.ETG_ResampleRaster(Ramp(), Out("res.tif"), 5, Nothing, sMsg), sMsg)
        Assert.AreEqual(144, r.Length)
        For k As Integer = 0 To r.Length - 1
            Assert.AreEqual((k Mod 12) \ 2 + N * ((k \ 12) \ 2), r(k), "cell " & k)
        Next
    End Sub

    <Test>
    Public Sub InvertSmoothAndClean()
        Dim sMsg As String = String.Empty
        ' Invert within the range 0 to 35.
        Dim inv() As Single = Cells(ModuleFlags.ETG_CreateEmptyRasterDataset(Ramp(), Out("inv.tif"), sMsg), sMsg)
        For k As Integer = 0 To inv.Length - 1
            Assert.AreEqual(35 - k, inv(k), 0.0001, "inverted cell " & k)
        Next
        ' A 3 by 3 smoothing keeps a plane on its inner cells.
        AssertInner(0, Cells(ModuleFlags.ET_SmoothRaster(Ramp(), Out("sm.tif"), 3, sMsg), sMsg).Select(Function(v, k) v - k).ToArray(), "smoothed plane")
        ' A stray cell of zone 2 inside zone 1 takes the majority.
        Dim zones As IRasterDataset2 = Dem("zones.tif", Function(c, r) If(c < 3 And Not (c = 1 And r = 2), 1, 2))
        Assert.AreEqual(1, Cells(ModuleFlags.ETG_CleanBoundaries(zones, Out("clean.tif"), sMsg), sMsg)(1 + 2 * N))
    End Sub

    <Test>
    Public Sub ChangeTypeToWholeNumbers()
        Dim sMsg As String = String.Empty
        Dim pOut As IRasterDataset2 = ModuleFlags.ChangeRasterType(Dem("in.tif", Function(c, r) c + 0.6F), Out("int.tif"), "integer", sMsg)
        Dim r1() As Single = Cells(pOut, sMsg)
        Using ds As Dataset = Gdal.Open(pOut.CompleteName, Access.GA_ReadOnly)
            Assert.AreEqual(DataType.GDT_Int32, ds.GetRasterBand(1).DataType)
        End Using
        Assert.AreEqual(1, r1(0))
        Assert.AreEqual(6, r1(5))
    End Sub

    <Test>
    Public Sub ReplaceNoDataWithValue()
        Dim sMsg As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags.ETR_ReplaceNoDataProcessing(Dem("in.tif", Function(c, r1) If(c = r1, -9999, 1)), Out("fill.tif"), Nothing, 7, sMsg), sMsg)
        For k As Integer = 0 To r.Length - 1
            Assert.AreEqual(If(k Mod N = k \ N, 7, 1), r(k), "cell " & k)
        Next
    End Sub

    <Test>
    Public Sub ConstantAndRandomRasters()
        ' 40 by 30 m at 10 m cells: 4 by 3 cells.
        Dim sMsg As String = String.Empty
        Dim c() As Single = Cells(ModuleFlags.CreateConstantRaster(Out("const.tif"), "single", 10, 2.5F, Env(0, 0, 40, 30), Nothing, sMsg), sMsg)
        Assert.AreEqual(12, c.Length)
        Assert.IsTrue(c.All(Function(v) v = 2.5F))
        Dim r() As Single = Cells(ModuleFlags.CreateRandomRaster(Out("rand.tif"), 10, Env(0, 0, 40, 30), 3, 5, Nothing, sMsg), sMsg)
        Assert.AreEqual(12, r.Length)
        Assert.IsTrue(r.All(Function(v) v >= 3 And v <= 5))
    End Sub

    <Test>
    Public Sub FocalMeanOfPlane()
        Dim sMsg As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags.ETG_FocalStatistic(Ramp(), Out("focal.tif"), "square", "mean", 3, sMsg), sMsg)
        AssertInner(0, r.Select(Function(v, k) v - k).ToArray(), "mean")
    End Sub
End Class
End Namespace
