Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports OSGeo.GDAL

Namespace FenlaNiaTests
' The hydrology geoprocessing tools as the host runs them (the output name check of the others is in GpRasterAnalysisToolTests).
<TestFixture>
Public Class GpHydrologyToolTests
    Inherits GpGridFixture

    ' Flow direction, stream and accumulation grids must be integer rasters: integer inputs pass, a Float64 last input is refused
    ' (the host's pixel types 4 to 9 pass, which takes in Float32).
    <TestCase("FlowAccumulationD8", 1), TestCase("StrahlerStreamOrder", 2), TestCase("StreamLink", 2)>
    Public Sub IntegerInputs(ByVal sTool As String, ByVal nIn As Integer)
        Dim values() As String = Enumerable.Repeat(Raster("int.tif", DataType.GDT_Int32), nIn).ToArray()
        Dim idx() As Integer = Enumerable.Range(0, nIn).ToArray()
        Assert.AreEqual(New String("."c, nIn), Flags(Check(sTool, values), idx))
        values(nIn - 1) = Raster("dbl.tif", DataType.GDT_Float64)
        Assert.AreEqual(New String("."c, nIn - 1) & "E", Flags(Check(sTool, values), idx))
    End Sub

    <Test>
    Public Sub FlowAccumulationDinfThreshold()
        Dim r As String = Raster("dem.tif", DataType.GDT_Float32)
        Assert.AreEqual("..", Flags(Check("FlowAccumulationDinf", r, "", "", "5"), 0, 3))
        Assert.AreEqual("E", Flags(Check("FlowAccumulationDinf", r, "", "", "0"), 3))
    End Sub

    <Test>
    Public Sub ExtractOutletsPointsWithGridCode()
        Assert.AreEqual("..", Flags(Check("ExtractOutlets", Raster("int.tif", DataType.GDT_Int32), Out("outlets.shp")), 0, 1))
        Dim pOut As IDEFeatureClass = CType(Value(1), IDEFeatureClass)
        Assert.AreEqual(esriGeometryType.esriGeometryPoint, pOut.ShapeType)
        Assert.IsTrue(CType(pOut, IDETable).Fields.FindField("GRID_CODE") >= 0)
        Assert.AreEqual(1060, CType(pOut, IDEGeoDataset).Extent.XMax, "the input's extent")
        Assert.AreEqual("E", Flags(Check("ExtractOutlets", Raster("dbl.tif", DataType.GDT_Float64)), 0))
    End Sub

    <Test>
    Public Sub CreateStreamRasterWidth()
        Dim r As String = Raster("dem.tif", DataType.GDT_Float32)
        Assert.AreEqual("..", Flags(Check("CreateStreamRaster", r, "", "3"), 0, 2))
        Assert.AreEqual("E", Flags(Check("CreateStreamRaster", r, "", "abc"), 2))
    End Sub

    <Test>
    Public Sub StreamRasterToFeaturesOutputs()
        Dim r As String = Raster("int.tif", DataType.GDT_Int32)
        Assert.AreEqual("....", Flags(Check("StreamRasterToFeatures", r, r, Out("streams.shp"), Out("nodes.shp")), 0, 1, 2, 3))
        Assert.AreEqual(esriGeometryType.esriGeometryPolyline, CType(Value(2), IDEFeatureClass).ShapeType)
        Assert.AreEqual(esriGeometryType.esriGeometryPoint, CType(Value(3), IDEFeatureClass).ShapeType)
        Assert.AreEqual("E", Flags(Check("StreamRasterToFeatures", Raster("dbl.tif", DataType.GDT_Float64), r), 0))
    End Sub

    <Test>
    Public Sub SnapPourPointsOutputFields()
        Dim pts As String = Points(), r As String = Raster("dem.tif", DataType.GDT_Float32)
        Assert.AreEqual(".....", Flags(Check("SnapPourPoints", pts, r, Out("snap.shp"), "INSIDE", "10"), 0, 1, 2, 3, 4))
        Dim pOut As IDEFeatureClass = CType(Value(2), IDEFeatureClass)
        Assert.AreEqual(esriGeometryType.esriGeometryPoint, pOut.ShapeType)
        Dim fields As IFields = CType(pOut, IDETable).Fields
        Assert.IsTrue(fields.FindField("V") >= 0 AndAlso fields.FindField("Pick") >= 0, "the input's fields and Pick")
        Assert.AreEqual("E", Flags(Check("SnapPourPoints", pts, r, Out("none.gdb/snap"), "INSIDE", "10"), 2), "no such geodatabase")
    End Sub

    <Test>
    Public Sub WatershedPourPointField()
        Dim r As String = Raster("int.tif", DataType.GDT_Int32), pts As String = Points()
        Assert.AreEqual("...", Flags(Check("Watershed", r, "", pts, "V"), 0, 2, 3))
        Assert.AreEqual("E", Flags(Check("Watershed", r, "", pts), 3), "pour points need their field")
    End Sub

    <Test>
    Public Sub StreamsAndWatershedThreshold()
        Dim r As String = Raster("dem.tif", DataType.GDT_Float32)
        Assert.AreEqual(".....", Flags(Check("StreamsAndWatershed", r, "D8", "10", Out("streams.shp"), Out("outlets.shp")), 0, 1, 2, 3, 4))
        Assert.AreEqual(esriGeometryType.esriGeometryPolyline, CType(Value(3), IDEFeatureClass).ShapeType)
        Assert.AreEqual(esriGeometryType.esriGeometryPoint, CType(Value(4), IDEFeatureClass).ShapeType)
        Assert.AreEqual("E", Flags(Check("StreamsAndWatershed", r, "D8", "0"), 2))
    End Sub
End Class
End Namespace
