Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports HydrologyTests
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace FenlaNiaTests
''' <summary>Geoprocessing tools run as the host runs them (values from texts, IsLicensed, Validate) on the 6 by 6 grid of WorkerFixture.</summary>
Public MustInherit Class GpGridFixture
    Inherits WorkerFixture
    Protected Pars As IArray

    ' A GeoTIFF on the grid: Float32 falling to the south-east, or the whole numbers 1 to 3 of another type.
    Protected Function Raster(ByVal sName As String, ByVal eType As DataType) As String
        Dim z(N * N - 1) As Single
        For i As Integer = 0 To z.Length - 1
            z(i) = If(eType = DataType.GDT_Float32, 100 - i Mod N - 2 * (i \ N), 1 + i Mod 3)
        Next
        Return WriteTif(Out(sName), N, N, z, eType, Grid(1000, 2000, 10), -9999)
    End Function

    ' Three points with the integer field V, on cells of the grid's diagonal.
    Protected Function Points() As String
        CellPoints("pts", {{0, 0}, {2, 2}, {4, 4}}, {1, 2, 3})
        Return Out("pts.shp")
    End Function

    ' A polygon with the field V over the whole grid.
    Protected Function Zones() As String
        Features("zones", wkbGeometryType.wkbPolygon, {MakePolygon(1000, 1940, 1060, 1940, 1060, 2000, 1000, 2000)}, "V", {1}, OSGeo.OGR.FieldType.OFTInteger)
        Return Out("zones.shp")
    End Function

    Protected Function Check(ByVal sTool As String, ByVal ParamArray values() As String) As IGPMessages
        Dim pTool As IGPFunction = CreateTool(sTool)
        Pars = Parameters(pTool, values)
        pTool.IsLicensed()
        Return pTool.Validate(Pars, True, New GPEnvironmentManagerClass)
    End Function

    ' The value of parameter i after the last Check.
    Protected Function Value(ByVal i As Integer) As IGPValue
        Return CType(Pars.Element(i), IGPParameter).Value
    End Function

    ' E (error), W (warning) or . for each parameter given; messages added after the parameters' follow a "+".
    Protected Function Flags(ByVal msgs As IGPMessages, ByVal ParamArray idx() As Integer) As String
        Dim f = Function(i As Integer) If(msgs.GetMessage(i).IsError(), "E", If(msgs.GetMessage(i).Type = esriGPMessageType.esriGPMessageTypeWarning, "W", "."))
        Dim s As String = String.Concat(idx.Select(f))
        If msgs.Count > Pars.Count Then s &= "+" & String.Concat(Enumerable.Range(Pars.Count, msgs.Count - Pars.Count).Select(f))
        Return s
    End Function
End Class

<TestFixture>
Public Class GpRasterAnalysisToolTests
    Inherits GpGridFixture

    ' Their input type is compared with hidden strings, so only the output name check is reached: inputs left empty,
    ' an output name without its folder is refused on the output parameter.
    <TestCase("InvertRaster", 1), TestCase("PlanCurvature", 1), TestCase("ProfileCurvature", 1), TestCase("ReplaceNoData", 1),
     TestCase("CostDistanceRaster", 2), TestCase("NoFlowAreas", 1), TestCase("FillDepressions", 1), TestCase("FlowDirectionD8", 1),
     TestCase("FlowDirectionDinf", 1)>
    Public Sub OutputWithoutFolder(ByVal sTool As String, ByVal iOut As Integer)
        Dim values(iOut) As String
        values(iOut) = "out.tif"
        Dim msgs As IGPMessages = Check(sTool, values)
        Assert.AreEqual("E", Flags(msgs, iOut))
        StringAssert.Contains("output location", msgs.GetMessage(iOut).Description)
    End Sub

    <Test>
    Public Sub GeneralCurvatureWantsFloat()
        ' Pixel types above the host's PT_FLOAT (9) pass.
        Assert.AreEqual(".", Flags(Check("GeneralCurvature", Raster("dbl.tif", DataType.GDT_Float64)), 0))
        Assert.AreEqual("E", Flags(Check("GeneralCurvature", Raster("int.tif", DataType.GDT_Int32)), 0))
    End Sub

    <Test>
    Public Sub AspectOpensARasterFileAsADataset()
        ' A raster file is a raster dataset (DERasterDatasetType): opened as one, its Float64 cells pass the pixel check.
        Assert.AreEqual(".", Flags(Check("RasterAspect", Raster("dbl.tif", DataType.GDT_Float64)), 0))
    End Sub

    <Test>
    Public Sub HillshadeTakesIntegerAndFloat()
        ' The message asks for an integer or float surface: an Int32 and a Float32 DEM pass.
        Assert.AreEqual(".", Flags(Check("RasterHillshade", Raster("int.tif", DataType.GDT_Int32)), 0))
        Assert.AreEqual(".", Flags(Check("RasterHillshade", Raster("dem.tif", DataType.GDT_Float32)), 0))
    End Sub

    <Test>
    Public Sub WeightedVoronoiCellCoordinate()
        Dim pts As String = Points()
        Assert.AreEqual(".....", Flags(Check("WeightedVoronoi", pts, "", "V", "V", "1005", "1995"), 0, 2, 3, 4, 5))
        Assert.AreEqual("E", Flags(Check("WeightedVoronoi", pts, "", "V", "V", "abc"), 4))
    End Sub

    <Test>
    Public Sub CostAllocationCostRaster()
        ' Cost rasters up to the host's PT_FLOAT (9) pass: a Float32 DEM is a cost raster, a Float64 one is not.
        Dim pts As String = Points()
        Assert.AreEqual("...", Flags(Check("CostAllocationRaster", pts, Raster("dem.tif", DataType.GDT_Float32), "", "V"), 0, 1, 3))
        Assert.AreEqual("E", Flags(Check("CostAllocationRaster", pts, Raster("dbl.tif", DataType.GDT_Float64), "", "V"), 1))
    End Sub

    <Test>
    Public Sub ZonalStatisticsPrefix()
        Dim sZones As String = Zones(), r As String = Raster("int.tif", DataType.GDT_Int32)
        Assert.AreEqual("...", Flags(Check("ZonalStatistics", sZones, r, "", "ab"), 0, 1, 3))
        Assert.AreEqual("W", Flags(Check("ZonalStatistics", sZones, r, "", "abcd"), 3), "a prefix of more than 3 characters is cut")
    End Sub

    ' An output named before the zones gets no error of its own; the empty inputs are only reported as required.
    <Test>
    Public Sub ZonalStatisticsOutputBeforeInput()
        Assert.AreEqual({0, 1}, Errors(Check("ZonalStatistics", "", "", Out("zs.shp"))))
    End Sub

    <Test>
    Public Sub DensityRadius()
        Dim pts As String = Points()
        Assert.AreEqual(".....", Flags(Check("Density", pts, "", "V", "50", "10", "SQUARE_KILOMETERS"), 0, 2, 3, 4, 5))
        Assert.AreEqual("E", Flags(Check("Density", pts, "", "V", "0", "10", "SQUARE_KILOMETERS"), 3))
    End Sub

    <Test>
    Public Sub RasterCalculatorExpression()
        Dim a As String = Raster("dem.tif", DataType.GDT_Float32), b As String = Raster("int.tif", DataType.GDT_Int32)
        Assert.AreEqual("...", Flags(Check("RasterCalculator", a, b, "", "", "", "ceiling(a) + b * 2"), 0, 1, 5), "with a function of the engine's parser")
        Dim msgs As IGPMessages = Check("RasterCalculator", a, b, "", "", "", "a + c")
        Assert.AreEqual("E", Flags(msgs, 5), "raster C is not given")
        StringAssert.EndsWith("c", msgs.GetMessage(5).Description)
    End Sub

    <Test>
    Public Sub FocalStatisticsNeighbourhood()
        Dim r As String = Raster("byte.tif", DataType.GDT_Byte)
        Assert.AreEqual("....", Flags(Check("FocalStatistics", r, "", "Circle", "Majority", "5"), 0, 2, 3, 4))
        Assert.AreEqual("W", Flags(Check("FocalStatistics", r, "", "Circle", "Majority", "4"), 4), "an even neighbourhood is made odd")
    End Sub

    <Test>
    Public Sub PointStatisticsSampleDistance()
        Dim pts As String = Points(), r As String = Raster("dem.tif", DataType.GDT_Float32)
        Assert.AreEqual(".....", Flags(Check("PointStatistics", pts, r, "", "Mean", "5", "ab"), 0, 1, 3, 4, 5))
        Dim msgs As IGPMessages = Check("PointStatistics", pts, r, "", "Mean", "4", "ab")
        Assert.AreEqual("W", Flags(msgs, 4))
        StringAssert.Contains("5", msgs.GetMessage(4).Description, "an even distance is raised to the next odd one")
    End Sub

    <Test>
    Public Sub PointStatisticsHistogramBins()
        ' An output named for a histogram of 12 bins gets the bin fields; one of 30 bins is refused (25 at most).
        Dim pts As String = Points(), r As String = Raster("dem.tif", DataType.GDT_Float32)
        Assert.AreEqual(".", Flags(Check("PointStatistics", pts, r, Out("histogram12.shp"), "Mean", "5"), 2))
        Assert.GreaterOrEqual(CType(Value(2), IDETable).Fields.FindField("_BIN12"), 0)
        Assert.AreEqual("E", Flags(Check("PointStatistics", pts, r, Out("histogram30.shp"), "Mean", "5"), 2))
    End Sub

    <Test>
    Public Sub ResampleExtentFromTemplate()
        Dim r As String = Raster("dem.tif", DataType.GDT_Float32)
        Assert.AreEqual("....", Flags(Check("ResampleRaster", r, "", "5", r), 0, 2, 3, 4))
        Assert.AreEqual("1000 1940 1060 2000", Value(4).GetAsText(), "the processing extent is the template's")
        Assert.AreEqual("E", Flags(Check("ResampleRaster", r, "", "abc"), 2))
    End Sub

    <Test>
    Public Sub ResampleRefusesNegativeCellSize()
        Dim r As String = Raster("dem.tif", DataType.GDT_Float32)
        Assert.AreEqual("E", Flags(Check("ResampleRaster", r, "", "-5"), 2))
    End Sub

    <Test>
    Public Sub ReleaseLicenseWantsOneValue()
        Assert.AreEqual("...", Flags(Check("ReleaseLicense", "", Raster("dem.tif", DataType.GDT_Float32)), 0, 1, 2))
        Assert.AreEqual("...+E", Flags(Check("ReleaseLicense"), 0, 1, 2), "nothing given")
    End Sub
End Class
End Namespace
