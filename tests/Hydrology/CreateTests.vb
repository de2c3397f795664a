Imports System.IO
Imports DormeRia
Imports OSGeo.GDAL

Namespace HydrologyTests
''' <summary>
''' giCreateConstantRaster and giCreateRandomRaster through clsRaster.FillAllCells and
''' FillRandomInRange, on the 4 by 3 grid of 10 m cells that createRaster makes for the envelope
''' 0-40 by 0-30.
''' </summary>
<TestFixture>
Public Class CreateTests
    Private sDir As String

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("create")
    End Sub

    <TearDown>
    Public Sub RemoveFolder()
        TestData.RemoveFolder(sDir)
    End Sub

    Private Function Fill(ByVal eType As DataType, ByVal dNoData As Double, ByVal job As Func(Of clsRaster, Boolean)) As Single()
        Dim sOut As String = Path.Combine(sDir, eType.ToString() & ".tif")
        Dim oOut As clsRaster = OutputGrid(sOut, 0, 30, 10, 4, 3, eType, dNoData)
        Assert.IsTrue(job(oOut))
        oOut.CloseDataset()
        Return ReadSingles(sOut)
    End Function

    <Test>
    Public Sub ConstantRasterHoldsTheValueInItsType()
        Assert.IsTrue(Fill(DataType.GDT_Float32, Single.MinValue, Function(r) r.FillAllCells(2.5F, Nothing)).All(Function(v) v = 2.5F))
        Assert.IsTrue(Fill(DataType.GDT_Int32, Int32.MinValue, Function(r) r.FillAllCells(-7, Nothing)).All(Function(v) v = -7))
        ' Int16 cells take the value rounded half to even.
        Assert.IsTrue(Fill(DataType.GDT_Int16, Int16.MinValue, Function(r) r.FillAllCells(2.5F, Nothing)).All(Function(v) v = 2))
    End Sub

    <Test>
    Public Sub ConstantRasterRefusesOtherTypes()
        ' Byte and Float64 (which gi* offers) are not filled.
        Dim sOut As String = Path.Combine(sDir, "byte.tif")
        Dim oOut As clsRaster = OutputGrid(sOut, 0, 30, 10, 4, 3, DataType.GDT_Byte, 255)
        Assert.IsFalse(oOut.FillAllCells(1, Nothing))
        oOut.CloseDataset()
    End Sub

    <Test>
    Public Sub RandomRasterStaysWithinItsRange()
        ' giCreateRandomRaster picks Int16 for a range within Int16; both ends can occur.
        Dim values As New List(Of Single)
        For i As Integer = 1 To 20
            values.AddRange(Fill(DataType.GDT_Int16, Int16.MinValue, Function(r) r.FillRandomInRange(3, 5, Nothing)))
        Next
        Assert.IsTrue(values.All(Function(v) v >= 3 And v <= 5))
        Assert.AreEqual(New Single() {3, 4, 5}, values.Distinct().OrderBy(Function(v) v).ToArray())
    End Sub
End Class
End Namespace
