Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
' The TIN workers of ConversionFlags and TinVolumeCalculator on a pyramid: the corners of a 20 m square at height 0
' and its centre at 10, triangulated into four triangles that meet at the top.
<TestFixture>
Public Class TinWorkerTests
    Private sDir As String
    Private sMsg As String
    Private pTin As ITin

    <SetUp>
    Public Sub MakePyramid()
        sDir = NewFolder("tinw")
        sMsg = String.Empty
        Dim pts() As OSGeo.OGR.Geometry = {MakePoint(0, 0), MakePoint(20, 0), MakePoint(20, 20), MakePoint(0, 20), MakePoint(10, 10)}
        Dim pFC As IFeatureClass = ModuleFlags.OpenShapeFile(WriteShape(Out("pts.shp"), wkbGeometryType.wkbPoint, pts, "H", OSGeo.OGR.FieldType.OFTReal, {0, 0, 0, 0, 10}))
        pTin = ConversionFlags.ET_BuildTin(pFC, Out("pyramid"), "H", "masspoints", sMsg)
        Assert.IsNotNull(pTin, sMsg)
    End Sub

    <TearDown>
    Public Sub Clean()
        ElevationTools.MxApplication = Nothing
        RemoveFolder(sDir)
    End Sub

    Private Function Out(ByVal sName As String) As String
        Return Path.Combine(sDir, sName)
    End Function

    Private Function Count(ByVal pFC As IFeatureClass) As Integer
        Assert.IsNotNull(pFC, sMsg)
        Return pFC.FeatureCount(Nothing)
    End Function

    <Test>
    Public Sub NodesEdgesPeaksOfTin()
        Count(ConversionFlags.ESRITin2Nodes(pTin, Out("nodes.shp"), True, sMsg))
        Assert.AreEqual({0.0, 0, 0, 0, 10}, ReadFields(Out("nodes.shp"), "Z").Select(Function(v) v(0)).OrderBy(Function(v) v).ToArray())
        Assert.AreEqual(8, Count(ConversionFlags.ESRITin2Edges(pTin, Out("edges.shp"), True, String.Empty, sMsg)))
        Assert.AreEqual(4, Count(ConversionFlags.ESRITin2Edges(pTin, Out("hull.shp"), False, "only_hull", sMsg)))
        Assert.AreEqual(1, Count(ConversionFlags.PeakAndSinkCentersTin(pTin, Out("peaks.shp"), True, True, sMsg)))
        Dim f = ReadFeatures(Out("peaks.shp"), "Z")
        Assert.AreEqual({10.0, 10.0, 10.0}, {f(0).Item1.GetX(0), f(0).Item1.GetY(0), f(0).Item2})
    End Sub

    <Test>
    Public Sub PolygonZTinRoundTrip()
        Dim pZTin As IFeatureClass = ConversionFlags.TinTriangleClass(pTin, Out("tri.shp"))
        Assert.AreEqual(4, Count(pZTin))
        Assert.AreEqual(8, Count(ConversionFlags.PolygonZTinEdges2Feature(pZTin, Out("edges.shp"), True, sMsg)))
        Dim pBack As ITin = ConversionFlags.PolygonZ2ESRITin(pZTin, Out("back"), sMsg)
        Assert.IsNotNull(pBack, sMsg)
        Assert.AreEqual(4, pBack.DataTriangleCount)
    End Sub

    <Test>
    Public Sub LineDrapedOnTin()
        Dim pLine As IFeatureClass = ModuleFlags.OpenShapeFile(WriteShape(Out("line.shp"), wkbGeometryType.wkbLineString, {MakeLine(0, 10, 20, 10)}, "ID", OSGeo.OGR.FieldType.OFTInteger, {3}))
        Count(ConversionFlags.ETG_AddFeaturesTo3DTin(pLine, pTin, Out("draped.shp"), False, sMsg))
        Dim f = ReadFeatures(Out("draped.shp"), "ID")
        Assert.AreEqual(3, f(0).Item2, "fields are kept")
        Dim g As OSGeo.OGR.Geometry = f(0).Item1
        Assert.AreEqual({0.0, 10, 20, 0, 10, 0}, {g.GetX(0), g.GetX(1), g.GetX(2), g.GetZ(0), g.GetZ(1), g.GetZ(2)}, "a vertex where it crosses the edges at the top")
    End Sub

    ' The TIN is handed on by its name, as the map's TIN layer of that name.
    Private Sub AddTinLayer()
        Dim app As New ESRI.ArcGIS.ArcMapUI.MxApplicationClass
        ElevationTools.MxApplication = app
        CType(app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap.AddLayer(New ESRI.ArcGIS.Carto.TinLayerClass With {.Dataset = pTin, .Name = "pyramid"})
    End Sub

    <Test>
    Public Sub VolumesAndCutFillInPolygon()
        Dim pSquare As IFeatureClass = ModuleFlags.OpenShapeFile(WriteShape(Out("sq.shp"), wkbGeometryType.wkbPolygon, {MakePolygon(0, 0, 20, 0, 20, 20, 0, 20)}, "LEV", OSGeo.OGR.FieldType.OFTReal, {5}))
        AddTinLayer()
        Count(TinVolumeCalculator.ETS_VolumeOfPolygonsEsriTin(pSquare, pTin, Out("vol.shp"), 0, "", sMsg))
        Assert.AreEqual(400 * 10 / 3.0, ReadFields(Out("vol.shp"), "VOL_ABOVE")(0)(0), 0.01, "the pyramid above 0")
        Assert.AreEqual(4, Count(TinVolumeCalculator.ET_GCF_ZTIN(pSquare, ConversionFlags.TinTriangleClass(pTin, Out("tri.shp")), Out("cf.shp"), 0, "LEV", sMsg)))
        Dim v = ReadFields(Out("cf.shp"), "VOL_ABOVE", "VOL_BELOW")
        Assert.AreEqual(100 * 5 / 3.0, v.Sum(Function(x) x(0)), 0.01, "cut: the top above the polygon's level 5")
        Assert.AreEqual(400 * 5 - 400 * 10 / 3.0 + 100 * 5 / 3.0, v.Sum(Function(x) x(1)), 0.01, "fill: from the surface up to 5")
    End Sub

    ' The totals as ETSCore.VolumeOfEsriTin hands them over: area below, area above, volume below, volume above. At level
    ' 5 the top of the pyramid (a 10 m square, 5 m high) lies above: 100 * 5 / 3 of volume on 100 * Sqrt(2) of its 45
    ' degree faces. Below lie the other 300 * Sqrt(2) of the faces and the box of 400 * 5 less the pyramid's part
    ' under 5 (400 * 10 / 3 - 100 * 5 / 3).
    <Test>
    Public Sub VolumeOfTinAtALevel()
        Dim dABelow, dAAbove, dVolBelow, dVolAbove As Double
        Assert.IsTrue(TinVolumeCalculator.ET_VolumeOfEsriTin(pTin, 5, dABelow, dAAbove, dVolBelow, dVolAbove))
        Assert.AreEqual(300 * Math.Sqrt(2), dABelow, 0.001, "area below")
        Assert.AreEqual(100 * Math.Sqrt(2), dAAbove, 0.001, "area above")
        Assert.AreEqual(2000 - (4000 - 500) / 3.0, dVolBelow, 0.001, "volume below")
        Assert.AreEqual(500 / 3.0, dVolAbove, 0.001, "volume above")
    End Sub

    ' Two zones that cut the faces: zone 1 north of y = 8 (the apex, the whole north face and parts of the others), zone 2
    ' south of it (the rest of the south, east and west faces). Every face rises at 45 degrees.
    Private Function Zones() As IFeatureClass
        AddTinLayer()
        Return ModuleFlags.OpenShapeFile(WriteShape(Out("zones.shp"), wkbGeometryType.wkbPolygon, _
            {MakePolygon(0, 8, 20, 8, 20, 20, 0, 20), MakePolygon(0, 0, 20, 0, 20, 8, 0, 8)}, "ZONE", OSGeo.OGR.FieldType.OFTInteger, {1, 2}))
    End Function

    ' The figures of each zone in the order eslimit (lowest Z), eslimit_1 (highest Z), msarea (steepest slope), Areaparea
    ' (plan area), mparea (3D area), for the surface cut to the zone: zone 1 rises to the apex, zone 2 to 8 at (10, 8).
    Private Shared ReadOnly ZoneFigures As Double()() = {New Double() {0, 10, 45, 240, 240 * Math.Sqrt(2)}, New Double() {0, 8, 45, 160, 160 * Math.Sqrt(2)}}
    Private Shared Sub AssertZoneFigures(ByVal sPath As String)
        Dim rows = ReadFields(sPath, "eslimit", "eslimit_1", "msarea", "Areaparea", "mparea")
        Assert.AreEqual(2, rows.Count, "one feature per zone")
        For z As Integer = 0 To 1
            For i As Integer = 0 To ZoneFigures(z).Length - 1
                Assert.AreEqual(ZoneFigures(z)(i), rows(z)(i), 0.001, "zone " & (z + 1) & " figure " & i)
            Next
        Next
    End Sub

    ' PolygonToMultipatch of the Esri TIN (the tool and ETSCore) and of its Polygon Z TIN: a multipatch of the surface
    ' cut to each zone.
    <Test>
    Public Sub PolygonToMultipatchOfTin()
        Dim pOut As IFeatureClass = TinVolumeCalculator.ETS_PolygonToMultipatchEsriTIN(Zones(), pTin, Out("mp.shp"), sMsg)
        Assert.AreEqual(2, Count(pOut))
        Assert.AreEqual(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultiPatch, ModuleFlags.OpenShapeFile(Out("mp.shp")).ShapeType)
        AssertZoneFigures(Out("mp.shp"))
        Assert.AreEqual({6, 4}, ReadFeatures(Out("mp.shp"), "").Select(Function(f) f.Item1.GetGeometryCount()).ToArray(), "triangles per zone")
        Count(TinVolumeCalculator.ETS_PolygonToMultipatchETTIN(Zones(), ConversionFlags.TinTriangleClass(pTin, Out("tri.shp")), Out("mpz.shp"), sMsg))
        AssertZoneFigures(Out("mpz.shp"))
    End Sub

    ' Polygon3DChars of the Esri TIN and of its Polygon Z TIN: each zone's polygon with the same figures.
    <Test>
    Public Sub Polygon3DCharsOfTin()
        Dim pOut As IFeatureClass = TinVolumeCalculator.ETS_Polygon3DCharsEsriTIN(Zones(), pTin, Out("chars.shp"), sMsg)
        Assert.AreEqual(2, Count(pOut))
        Assert.AreEqual(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, pOut.ShapeType)
        AssertZoneFigures(Out("chars.shp"))
        Count(TinVolumeCalculator.ETS_Polygon3DCharsETTin(Zones(), ConversionFlags.TinTriangleClass(pTin, Out("tri.shp")), Out("charsz.shp"), sMsg))
        AssertZoneFigures(Out("charsz.shp"))
    End Sub

    ' MultipatchToPolygon: a multipatch shapefile of the pyramid's four faces, clockwise seen from above as ArcGIS writes
    ' a surface, gives one polygon per face, each rising at 45 degrees (100 %). The output is a geodatabase class: its
    ' field Slope_String is longer than a shapefile allows.
    <Test>
    Public Sub MultipatchFacesToPolygons()
        Using ds As DataSource = Ogr.GetDriverByName("ESRI Shapefile").CreateDataSource(Out("faces.shp"), Nothing)
            Dim lyr As Layer = ds.CreateLayer("faces", Nothing, wkbGeometryType.wkbMultiPolygon25D, {"SHPT=MULTIPATCH"})
            lyr.CreateField(New FieldDefn("ID", OSGeo.OGR.FieldType.OFTInteger), 0)
            Using f As New Feature(lyr.GetLayerDefn())
                Dim g As New Geometry(wkbGeometryType.wkbMultiPolygon25D)
                Dim c As Double() = {0, 0, 20, 0, 20, 20, 0, 20}
                For k As Integer = 0 To 3
                    g.AddGeometry(MakePolygonZ(c((2 * k + 2) Mod 8), c((2 * k + 3) Mod 8), 0, c(2 * k), c(2 * k + 1), 0, 10, 10, 10))
                Next
                f.SetField("ID", 1)
                f.SetGeometry(g)
                lyr.CreateFeature(f)
            End Using
        End Using
        Dim pOut As IFeatureClass = TinConverter.ETS_MultipatchToPolygons(ModuleFlags.OpenShapeFile(Out("faces.shp")), Out("out.gdb/poly"), "")
        Assert.AreEqual(4, Count(pOut))
        For Each r As Double() In ReadFields(Out("out.gdb"), "Slope", "Slope_String")
            Assert.AreEqual({45.0, 100}, r.Select(Function(v) Math.Round(v, 6)).ToArray())
        Next
    End Sub

    <Test>
    Public Sub PolygonZTinsFromFeatures()
        Dim pPts As IFeatureClass = ModuleFlags.OpenShapeFile(Out("pts.shp"))
        Assert.AreEqual(4, Count(ConversionFlags.ET_CreatePolygonTIN(pPts, Out("ptin.shp"), "H", 315, 45, sMsg)))
        Assert.AreEqual({45.0, 45, 45, 45}, ReadFields(Out("ptin.shp"), "SLOPE").Select(Function(v) Math.Round(v(0), 6)).ToArray(), "each face rises 10 over 10")
        Dim pMore As IFeatureClass = ModuleFlags.OpenShapeFile(WriteShape(Out("more.shp"), wkbGeometryType.wkbPoint, {MakePoint(10, 4)}, "H", OSGeo.OGR.FieldType.OFTReal, {-2}))
        Dim pModified As ITin = ConversionFlags.ET_ModifyESRITIN("pyramid", pMore, Out("mod"), CType(pTin, IGeoDataset), "H", "masspoints", sMsg)
        Assert.IsNotNull(pModified, sMsg)
        Assert.AreEqual(6, pModified.DataTriangleCount, "six points, four on the hull")
        Assert.AreEqual(2, Count(ConversionFlags.CreatePeaksAndSinksFromZTIN(ConversionFlags.TinTriangleClass(pModified, Out("mod.shp")), Out("ps.shp"), True, True, sMsg)))
        Assert.AreEqual(1, Count(ConversionFlags.ET_TinSinksAndPeaks(pModified, Out("sinks.shp"), True, False, sMsg)), "the added point lies below all its neighbours")
    End Sub

    <Test>
    Public Sub CrossingLinesAreCut()
        Dim pLines As IFeatureClass = ModuleFlags.OpenShapeFile(WriteShape(Out("x.shp"), wkbGeometryType.wkbLineString, {MakeLine(0, 0, 20, 20), MakeLine(0, 20, 20, 0)}, "ID", OSGeo.OGR.FieldType.OFTInteger, {1, 2}))
        Dim sName As String = String.Empty, nPieces As Integer = 0
        Assert.AreEqual(4, Count(ConversionFlags.ET_FCLineCut(pLines, Out("cut.shp"), True, 0, 1000, sName, nPieces)))
        Assert.AreEqual(4, nPieces)
        Assert.IsTrue(ReadFeatures(Out("cut.shp"), String.Empty).All(Function(f) Math.Abs(f.Item1.Length() - Math.Sqrt(200)) < 0.000001))
    End Sub
    ' The height of the Polygon Z TIN under a point inside one triangle, (10, 5), and under one on the edge two triangles
    ' share, (5, 5): 5 for both, as every face rises at 45 degrees.
    <Test>
    Public Sub HeightOfPolygonZTinUnderAPoint()
        Dim pZTin As IFeatureClass = ConversionFlags.TinTriangleClass(pTin, Out("tri.shp"))
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = New ESRI.ArcGIS.Geometry.Point
        pPoint.PutCoords(10, 5)
        Assert.AreEqual(5.0, ProfileGenerator.ETS_GetETTinPointValue(pZTin, pPoint), 0.001, "inside one triangle")
        pPoint.PutCoords(5, 5)
        Assert.AreEqual(5.0, ProfileGenerator.ETS_GetETTinPointValue(pZTin, pPoint), 0.001, "on a shared edge")
    End Sub
End Class
End Namespace
