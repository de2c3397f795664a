Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace HydrologyTests
' giExtractOutlets, giCreateStreamRaster, giStrahlerStreamOrder and giStreamLink through their engine calls on a
' 5 by 5 D8 grid where two branches, (0,0)-(1,1) and (4,0)-(3,1), join at (2,2) and run south to the outlet (2,4).
<TestFixture>
Public Class StreamTests
    Private sDir As String
    Private Const ND As Integer = Int32.MinValue

    ' D8 codes row by row: 1 east, 2 south-east, 4 south, 8 south-west, 16 west; 0 at the outlet.
    Friend Shared ReadOnly Dirs As Integer() = {2, 4, 4, 4, 8,
                                                1, 2, 4, 8, 16,
                                                1, 1, 4, 16, 16,
                                                1, 1, 4, 16, 16,
                                                1, 1, 0, 16, 16}
    Private Shared ReadOnly Streams As Integer() = {1, ND, ND, ND, 1,
                                                    ND, 1, ND, 1, ND,
                                                    ND, ND, 1, ND, ND,
                                                    ND, ND, 1, ND, ND,
                                                    ND, ND, 1, ND, ND}

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("stream")
    End Sub

    <TearDown>
    Public Sub Clean()
        RemoveFolder(sDir)
    End Sub

    Private Function IntRaster(ByVal sName As String, ByVal values() As Integer) As clsRaster
        Return New clsRaster(WriteTif(Path.Combine(sDir, sName), 5, 5, values, DataType.GDT_Int32, Grid(1000, 2000, 10), ND))
    End Function

    Private Function Cells(ByVal r() As Single, ByVal v As Single) As Integer()
        Return Enumerable.Range(0, r.Length).Where(Function(i) r(i) = v).ToArray()
    End Function

    <Test>
    Public Sub StrahlerOrderRisesBelowJunction()
        Dim oStream As clsRaster = IntRaster("str.tif", Streams), oDir As clsRaster = IntRaster("dir.tif", Dirs)
        Dim oOut As clsRaster = OutputLike(Path.Combine(sDir, "order.tif"), oStream, DataType.GDT_Int32, ND)
        Assert.IsTrue(RasterHydrologyTools.ETR_StrahlerStreamOrder(oStream, oDir, oOut, Nothing))
        oOut.CloseDataset()
        Dim r() As Single = ReadSingles(Path.Combine(sDir, "order.tif"))
        Assert.AreEqual({0, 4, 6, 8}, Cells(r, 1))
        Assert.AreEqual({12, 17, 22}, Cells(r, 2))
        Assert.AreEqual(25 - 7, Cells(r, ND).Length, "cells off the streams stay nodata")
    End Sub

    <Test>
    Public Sub StreamLinkNumbersEachLink()
        Dim oStream As clsRaster = IntRaster("str.tif", Streams), oDir As clsRaster = IntRaster("dir.tif", Dirs)
        Dim oOut As clsRaster = OutputLike(Path.Combine(sDir, "link.tif"), oStream, DataType.GDT_Int32, ND)
        Assert.AreEqual(3, RasterHydrologyTools.ETR_StreamLink(oStream, oDir, oOut, Nothing))
        oOut.CloseDataset()
        Dim r() As Single = ReadSingles(Path.Combine(sDir, "link.tif"))
        Assert.AreEqual(r(0), r(6)) : Assert.AreEqual(r(4), r(8))
        Assert.AreEqual(r(12), r(17)) : Assert.AreEqual(r(12), r(22))
        Assert.AreEqual(3, New HashSet(Of Single)({r(0), r(4), r(12)}).Count)
        Assert.AreEqual(18, Cells(r, ND).Length)
    End Sub

    <Test>
    Public Sub OutletIsTheCellWithoutDirection()
        Dim oDir As clsRaster = IntRaster("dir.tif", Dirs)
        ' giExtractOutlets opens its output as an existing point layer.
        Dim sShp As String = WriteShape(Path.Combine(sDir, "outlets.shp"), wkbGeometryType.wkbPoint, {}, "ID", FieldType.OFTInteger, {})
        Dim oLayer As clsLayer = OpenLayer(sShp)
        Assert.IsTrue(RasterHydrologyTools.ETR_ExtractOutlets(oDir, oLayer, Nothing))
        oLayer.finalise()
        Dim f = ReadFeatures(sShp, "ID")
        Assert.AreEqual(1, f.Count)
        Assert.AreEqual(1025, f(0).Item1.GetX(0), 0.000001)
        Assert.AreEqual(1955, f(0).Item1.GetY(0), 0.000001)
    End Sub

    <Test>
    Public Sub StreamCellsFromAccumulationThreshold()
        Dim acc() As Single = {0, 1, 2, 3, 4, -9999, 9, 2.9F, 3, 0}
        Dim oAcc As New clsRaster(WriteTif(Path.Combine(sDir, "acc.tif"), 5, 2, acc, DataType.GDT_Float32, Grid(1000, 2000, 10), -9999))
        Dim oOut As clsRaster = OutputLike(Path.Combine(sDir, "str.tif"), oAcc, DataType.GDT_Int32, ND)
        Assert.IsTrue(RasterHydrologyTools.ETR_CreateStreamRaster(oAcc, oOut, 3, Nothing))
        oOut.CloseDataset()
        Dim r() As Single = ReadSingles(Path.Combine(sDir, "str.tif"))
        Assert.AreEqual({3, 4, 6, 8}, Cells(r, 1))
        Assert.AreEqual(6, Cells(r, ND).Length, "below the threshold and nodata give nodata")
    End Sub
End Class
End Namespace
