Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace FenlaNiaTests
' The tools that make rasters from features (rasterize, distance, direction, Voronoi, cost) and contours from a raster,
' validated as the host calls them. Raster outputs are left empty: their name check (TempRasterManager.ETG_IsValidRasterName)
' refuses every location, as the workspace kinds of WorkspaceTypeResolver.ET_GetWSType are hidden strings.
<TestFixture>
Public Class GpRasterDistanceToolTests
    Inherits GpTokenFixture

    ' Point features pass; the numeric parameter (cell size, weight, search radius) must be a number.
    <TestCase("FeaturesToRaster", 3, "PT", "", "V", "NUM")>
    <TestCase("EUCDistance", 2, "PT", "", "NUM")>
    <TestCase("EUCDirection", 2, "PT", "", "NUM")>
    <TestCase("Voronoi", 3, "PT", "", "V", "NUM")>
    <TestCase("CostDistanceSource", 3, "PT", "", "V", "NUM")>
    <TestCase("CostAllocationSource", 4, "PT", "", "V", "V", "NUM")>
    Public Sub NumberChecked(ByVal sTool As String, ByVal iNumber As Integer, ParamArray template() As String)
        Assert.IsEmpty(Errors(Run(sTool, Swap(template, "NUM", "10"))))
        Assert.AreEqual({iNumber}, Errors(Run(sTool, Swap(template, "NUM", "ten"))))
    End Sub

    ' The output is described as a polyline class with the field Z; the interval must be positive. The input is left
    ' out (its required-value error stays): an existing raster is opened by the type names "Raster Layer" and
    ' "Raster Dataset" (IXLABEXContoursFromRaster.vb:94), which the stand-in's GP types do not carry.
    <Test>
    Public Sub ContoursFromRasterDescribesOutput()
        Dim pars As IArray = Nothing
        Assert.AreEqual({0}, Errors(Run("ContoursFromRaster", {"", "OUT", "5", "0"}, pars)))
        Assert.AreEqual(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline, Described(pars, 1).ShapeType)
        Assert.GreaterOrEqual(CType(Described(pars, 1), IDETable).Fields.FindField("Z"), 0)
        Assert.AreEqual({0, 2}, Errors(Run("ContoursFromRaster", {"", "OUT", "0", "0"})))
    End Sub
End Class
End Namespace
