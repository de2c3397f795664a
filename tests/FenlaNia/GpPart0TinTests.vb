Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports HydrologyTests
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace FenlaNiaTests
''' <summary>Tools of part 0 validated as the host calls them. Parameter texts may hold tokens that name test data made on
''' first use: {dem}/{intdem}/{dbldem} a Float32/Int32/Float64 raster, {poly}/{polyz} a 2D polygon/Polygon Z TIN (triangles) shapefile with
''' field H, {lines}/{pts} lines/points with field V, {tin} a TIN folder, {mp} a multipatch shapefile, {wide} a polygon
''' shapefile of 40 fields, {dir} the test folder.</summary>
Public MustInherit Class GpPart0Fixture
    Inherits WorkerFixture
    Protected pPars As IArray

    ' Validates the tool on the texts; the error indices, the parameters kept in pPars.
    Protected Function Check(ByVal sTool As String, ByVal values() As String) As List(Of Integer)
        Dim pTool As IGPFunction = CreateTool(sTool)
        pPars = Parameters(pTool, values.Select(Function(v) Token(v)).ToArray())
        Return Errors(pTool.Validate(pPars, True, New GPEnvironmentManagerClass))
    End Function

    ' The good texts give no error (iHidden, a check on a hidden string, is not judged); sBad put at iBad gives an error there.
    Protected Sub GoodAndMistake(ByVal sTool As String, ByVal iHidden As Integer, ByVal iBad As Integer, ByVal sBad As String, ByVal values() As String)
        CollectionAssert.IsEmpty(Check(sTool, values).Where(Function(i) i <> iHidden), "good input")
        CollectionAssert.Contains(Check(sTool, Swap(values, iBad, sBad)), iBad, "mistake")
    End Sub

    Protected Function ValueAt(ByVal i As Integer) As IGPValue
        Return New GPUtilitiesClass().UnpackGPValue(pPars.Element(i))
    End Function

    ' The texts with the value at i replaced.
    Private Shared Function Swap(ByVal values() As String, ByVal i As Integer, ByVal sBad As String) As String()
        Dim v As String() = CType(values.Clone(), String())
        If i >= v.Length Then ReDim Preserve v(i)
        v(i) = sBad
        Return v
    End Function

    Private Function Token(ByVal v As String) As String
        If v Is Nothing OrElse Not v.Contains("{") Then Return v
        For Each t In {"dem", "intdem", "dbldem", "poly", "polyz", "lines", "pts", "tin", "mp", "wide"}
            If v.Contains("{" & t & "}") Then v = v.Replace("{" & t & "}", Make(t))
        Next
        Return v.Replace("{dir}", sDir)
    End Function

    Private Function Make(ByVal t As String) As String
        Dim sPath As String = Out(t & If(t.EndsWith("dem"), ".tif", If(t = "tin", "", ".shp")))
        If IO.File.Exists(sPath) OrElse IO.Directory.Exists(sPath) Then Return sPath
        Select Case t
            Case "dem" : Dem("dem.tif", Function(x, y) x + y)
            Case "intdem" : WriteTif(sPath, N, N, Enumerable.Range(0, N * N).ToArray(), DataType.GDT_Int32, Grid(1000, 2000, 10), -9999)
            Case "dbldem" : WriteTif(sPath, N, N, Enumerable.Range(0, N * N).Select(Function(i) CDbl(i)).ToArray(), DataType.GDT_Float64, Grid(1000, 2000, 10), -9999)
            Case "poly" : Features("poly", wkbGeometryType.wkbPolygon, {MakePolygon(0, 0, 20, 0, 20, 20, 0, 20)}, "H", {5})
            Case "polyz" ' the pyramid: four triangles from the corners of a 20 m square at 0 to its centre at 10
                Features("polyz", wkbGeometryType.wkbPolygon25D, {MakePolygonZ(0, 0, 0, 20, 0, 0, 10, 10, 10), MakePolygonZ(20, 0, 0, 20, 20, 0, 10, 10, 10),
                         MakePolygonZ(20, 20, 0, 0, 20, 0, 10, 10, 10), MakePolygonZ(0, 20, 0, 0, 0, 0, 10, 10, 10)}, "H", {1, 2, 3, 4})
            Case "lines" : Features("lines", wkbGeometryType.wkbLineString, {MakeLine(1000, 1990, 1060, 1950)}, "V", {7})
            Case "pts" : CellPoints("pts", {{1, 1}, {4, 4}}, {1, 9})
            Case "tin"
                Dim pTin As ITinEdit = New TinClass
                pTin.InitNew(Nothing)
                Dim p As Double() = {0, 0, 0, 20, 0, 0, 20, 20, 0, 0, 20, 0, 10, 10, 10}
                For k As Integer = 0 To p.Length - 1 Step 3
                    pTin.AddPointZ(New PointClass With {.X = p(k), .Y = p(k + 1), .Z = p(k + 2)}, 0)
                Next
                pTin.SaveAs(sPath)
            Case "mp", "wide" : WriteOgr(sPath, t = "mp")
        End Select
        Return sPath
    End Function

    ' A multipatch shapefile of one pyramid face, or a 2D polygon shapefile of 40 fields.
    Private Shared Sub WriteOgr(ByVal sPath As String, ByVal bMultipatch As Boolean)
        Using ds As DataSource = Ogr.GetDriverByName("ESRI Shapefile").CreateDataSource(sPath, Nothing)
            Dim lyr As Layer = ds.CreateLayer(IO.Path.GetFileNameWithoutExtension(sPath), Nothing,
                If(bMultipatch, wkbGeometryType.wkbMultiPolygon25D, wkbGeometryType.wkbPolygon), If(bMultipatch, {"SHPT=MULTIPATCH"}, Nothing))
            For k As Integer = 1 To If(bMultipatch, 1, 40)
                lyr.CreateField(New FieldDefn("F" & k, OSGeo.OGR.FieldType.OFTReal), 0)
            Next
            Using f As New Feature(lyr.GetLayerDefn())
                If bMultipatch Then
                    Dim g As New Geometry(wkbGeometryType.wkbMultiPolygon25D)
                    g.AddGeometry(MakePolygonZ(0, 0, 0, 20, 0, 0, 10, 10, 10))
                    f.SetGeometry(g)
                Else
                    f.SetGeometry(MakePolygon(0, 0, 20, 0, 20, 20, 0, 20))
                End If
                lyr.CreateFeature(f)
            End Using
            lyr.SyncToDisk()
        End Using
    End Sub
End Class

' TIN and 3D feature tools. Not tested: Polygon3dCharsEsriTIN and FeaturesTo3DEsriTIN, whose own checks are the TIN data type
' names and output workspace tokens, hidden strings (see the report).
<TestFixture>
Public Class GpPart0TinTests
    Inherits GpPart0Fixture

    <TestCase("BuildESRITINFromPolyZ", -1, 1, "{wide}", "{poly}", "{dir}/ztin.shp", "H")>
    <TestCase("AnalyzeTIN", -1, 0, "{poly}", "{polyz}", "{dir}/an.shp")>
    <TestCase("ContourFromPolyzTIN", -1, 3, "0", "{polyz}", "{dir}/c.shp", "2", "4")>
    <TestCase("ContourFromPolyzTIN", -1, 2, "0", "{polyz}", "{dir}/c.shp", "2", "4")>
    <TestCase("ContourFromEsriTIN", 0, 3, "-1", "{tin}", "{dir}/c.shp", "2", "4")>
    <TestCase("EdgesPolygonZTIN", -1, 0, "{poly}", "{polyz}", "{dir}/e.shp")>
    <TestCase("PeaksAndSinksPolygonZTIN", -1, 0, "{poly}", "{polyz}", "{dir}/ps.shp")>
    <TestCase("NodesPolygonZTIN", -1, 0, "{poly}", "{polyz}", "{dir}/n.shp")>
    <TestCase("ESRITINToRaster", -1, 2, "ten", "{tin}", "", "10")>
    <TestCase("MultipatchToPolygon", -1, 1, "{dir}/out.shp", "{mp}", "{dir}/x.gdb/PointsOfInterest")>
    <TestCase("Polygon3dCharsPolygonZTIN", -1, 1, "{poly}", "{poly}", "{polyz}", "in_memory\chars")>
    <TestCase("PolygonToMultipatchPolygonZTIN", -1, 1, "{poly}", "{poly}", "{polyz}", "{dir}/mp.shp")>
    <TestCase("FeaturesTo3DPolygonZTIN", -1, 1, "{poly}", "{lines}", "{polyz}", "{dir}/f3.shp")>
    <TestCase("FeaturesTo3DRaster", -1, 2, "{poly}", "{lines}", "{dem}", "{dir}/f3.shp")>
    Public Sub GoodInputAndMistake(ByVal sTool As String, ByVal iHidden As Integer, ByVal iBad As Integer, ByVal sBad As String, ByVal ParamArray values() As String)
        GoodAndMistake(sTool, iHidden, iBad, sBad, values)
    End Sub

    ' The output description Validate derives: its shape type and, where sZ says, whether it is Z-aware.
    <TestCase("BuildESRITINFromPolyZ", -1, 1, esriGeometryType.esriGeometryPolygon, "z", "{poly}", "{dir}/ztin.shp", "H")>
    <TestCase("PolyzToESRITIN", 0, 1, esriGeometryType.esriGeometryPolygon, "", "{tin}", "{dir}/ztin.shp")>
    <TestCase("EdgesEsriTIN", -1, 1, esriGeometryType.esriGeometryPolyline, "", "{tin}", "{dir}/e.shp", "true", "Metric")>
    <TestCase("PeaksAndSinksEsriTIN", 0, 1, esriGeometryType.esriGeometryPoint, "", "{tin}", "{dir}/ps.shp")>
    <TestCase("NodesEsriTIN", -1, 1, esriGeometryType.esriGeometryPoint, "z", "{tin}", "{dir}/n.shp", "true")>
    <TestCase("NodesEsriTIN", -1, 1, esriGeometryType.esriGeometryPoint, "2d", "{tin}", "{dir}/n.shp", "false")>
    <TestCase("EdgesPolygonZTIN", -1, 1, esriGeometryType.esriGeometryPolyline, "", "{polyz}", "{dir}/e.shp")>
    <TestCase("ContourFromPolyzTIN", -1, 1, esriGeometryType.esriGeometryPolyline, "", "{polyz}", "{dir}/c.shp", "2", "4")>
    <TestCase("PeaksAndSinksPolygonZTIN", -1, 1, esriGeometryType.esriGeometryPoint, "", "{polyz}", "{dir}/ps.shp")>
    <TestCase("NodesPolygonZTIN", -1, 1, esriGeometryType.esriGeometryPolyline, "", "{polyz}", "{dir}/n.shp")>
    <TestCase("MultipatchToPolygon", -1, 1, esriGeometryType.esriGeometryPolygon, "", "{mp}", "{dir}/x.gdb/PointsOfInterest")>
    <TestCase("Polygon3dCharsPolygonZTIN", -1, 2, esriGeometryType.esriGeometryPolygon, "", "{poly}", "{polyz}", "in_memory\chars")>
    <TestCase("PolygonToMultipatchEsriTIN", -1, 2, esriGeometryType.esriGeometryMultiPatch, "", "{poly}", "{tin}", "{dir}/mp.shp")>
    <TestCase("FeaturesTo3DRaster", -1, 2, esriGeometryType.esriGeometryPolyline, "z", "{lines}", "{dem}", "{dir}/f3.shp")>
    Public Sub DerivedOutput(ByVal sTool As String, ByVal iHidden As Integer, ByVal iOut As Integer, ByVal eShape As esriGeometryType, ByVal sZ As String, ByVal ParamArray values() As String)
        CollectionAssert.IsEmpty(Check(sTool, values).Where(Function(i) i <> iHidden))
        Dim pOut As IDEFeatureClass = CType(ValueAt(iOut), IDEFeatureClass)
        Assert.AreEqual(eShape, pOut.ShapeType)
        If sZ <> "" Then Assert.AreEqual(sZ = "z", pOut.HasZ)
    End Sub

    ' Fields Validate puts on the output description.
    <TestCase("BuildESRITINFromPolyZ", 1, "H", "{poly}", "{dir}/ztin.shp", "H")>
    <TestCase("NodesPolygonZTIN", 1, "XYZ_SOURCE", "{polyz}", "{dir}/n.shp")>
    <TestCase("Polygon3dCharsPolygonZTIN", 2, "LabelText", "{poly}", "{polyz}", "in_memory\chars")>
    <TestCase("PolygonToMultipatchEsriTIN", 2, "ELEV", "{poly}", "{tin}", "{dir}/mp.shp")>
    Public Sub OutputField(ByVal sTool As String, ByVal iOut As Integer, ByVal sField As String, ByVal ParamArray values() As String)
        Check(sTool, values)
        Assert.GreaterOrEqual(CType(ValueAt(iOut), IDETable).Fields.FindField(sField), 0)
    End Sub
End Class
End Namespace
