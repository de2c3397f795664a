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

    <Test>
    Public Sub VolumesAndCutFillInPolygon()
        Dim pSquare As IFeatureClass = ModuleFlags.OpenShapeFile(WriteShape(Out("sq.shp"), wkbGeometryType.wkbPolygon, {MakePolygon(0, 0, 20, 0, 20, 20, 0, 20)}, "LEV", OSGeo.OGR.FieldType.OFTReal, {5}))
        ' The TIN is handed on by its name, as the map's TIN layer of that name.
        Dim app As New ESRI.ArcGIS.ArcMapUI.MxApplicationClass
        ElevationTools.MxApplication = app
        CType(app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap.AddLayer(New ESRI.ArcGIS.Carto.TinLayerClass With {.Dataset = pTin, .Name = "pyramid"})
        Count(TinVolumeCalculator.ETS_VolumeOfPolygonsEsriTin(pSquare, pTin, Out("vol.shp"), 0, "", sMsg))
        Assert.AreEqual(400 * 10 / 3.0, ReadFields(Out("vol.shp"), "VOL_ABOVE")(0)(0), 0.01, "the pyramid above 0")
        Assert.AreEqual(4, Count(TinVolumeCalculator.ET_GCF_ZTIN(pSquare, ConversionFlags.TinTriangleClass(pTin, Out("tri.shp")), Out("cf.shp"), 0, "LEV", sMsg)))
        Dim v = ReadFields(Out("cf.shp"), "VOL_ABOVE", "VOL_BELOW")
        Assert.AreEqual(100 * 5 / 3.0, v.Sum(Function(x) x(0)), 0.01, "cut: the top above the polygon's level 5")
        Assert.AreEqual(400 * 5 - 400 * 10 / 3.0 + 100 * 5 / 3.0, v.Sum(Function(x) x(1)), 0.01, "fill: from the surface up to 5")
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
End Class
End Namespace
