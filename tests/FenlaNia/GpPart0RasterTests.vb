Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing

Namespace FenlaNiaTests
' Raster tools of part 0. An output raster with a folder never passes their name check (TempRasterManager.ETG_IsValidRasterName
' asks ET_GetWSType, whose workspace words are hidden strings), so good inputs leave the output empty.
<TestFixture>
Public Class GpPart0RasterTests
    Inherits GpPart0Fixture

    <TestCase("CleanBoundaries", -1, 0, "{dbldem}", "{intdem}")>
    <TestCase("ChangeRasterType", -1, 1, "out.tif", "{dem}", "", "8_Bit_Unsigned")>
    <TestCase("ClipRasterWithPolygons", -1, 2, "out.tif", "{dem}", "{poly}")>
    <TestCase("ClipRasterWithEnvelope", 0, 1, "out.tif", "{dem}", "", "{dem}")>
    <TestCase("ConstantRaster", -1, 4, "0", "", "", "{dem}", "", "10", "5", "Single")>
    <TestCase("RandomRaster", -1, 6, "-1", "", "", "{dem}", "", "10", "1", "2")>
    <TestCase("ContourToRaster", -1, 3, "ten", "{lines}", "", "V", "10")>
    <TestCase("IDW", -1, 4, "two", "{pts}", "", "V", "10", "2", "2")>
    Public Sub GoodInputAndMistake(ByVal sTool As String, ByVal iHidden As Integer, ByVal iBad As Integer, ByVal sBad As String, ByVal ParamArray values() As String)
        GoodAndMistake(sTool, iHidden, iBad, sBad, values)
    End Sub

    ' Their input rasters are opened by data type names that are hidden strings, so only the output name check is reached.
    <TestCase("SmoothRaster", 1, "", "out.tif")>
    <TestCase("EraseRasterWithPolygons", 2, "", "{poly}", "out.tif")>
    Public Sub OutputNameWithoutFolder(ByVal sTool As String, ByVal iOut As Integer, ByVal ParamArray values() As String)
        CollectionAssert.Contains(Check(sTool, values), iOut)
    End Sub

    ' An extent layer fills the empty extent parameter with its extent.
    <TestCase("ConstantRaster", "", "", "{dem}")>
    <TestCase("RandomRaster", "", "", "{dem}")>
    <TestCase("ClipRasterWithEnvelope", "{dem}", "", "{dem}")>
    Public Sub ExtentFromLayer(ByVal sTool As String, ByVal ParamArray values() As String)
        Check(sTool, values)
        Dim e = CType(ValueAt(3), IGPEnvelope).Extent
        Assert.AreEqual({1000.0, 1940, 1060, 2000}, {e.XMin, e.YMin, e.XMax, e.YMax})
    End Sub
End Class
End Namespace
