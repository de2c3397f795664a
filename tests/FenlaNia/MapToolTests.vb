Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports HydrologyTests
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
''' <summary>
''' The map the tools and commands work on: the stand-in ArcMap whose focus map holds layers of files the test writes
''' (in UTM 33N), seen through a view of 10 pixels per metre over them, as the host example shows it.
''' </summary>
Public MustInherit Class MapFixture : Inherits WorkerFixture
    Protected pMap As IMap
    Private Const Utm As String = "PROJCS[""WGS 84 / UTM zone 33N"",GEOGCS[""WGS 84"",DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.257223563]]," &
        "PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0]," &
        "PARAMETER[""central_meridian"",15],PARAMETER[""scale_factor"",0.9996],PARAMETER[""false_easting"",500000],PARAMETER[""false_northing"",0],UNIT[""metre"",1]]"

    <SetUp>
    Public Sub OpenMap()
        Dim app As New MxApplicationClass
        ElevationTools.MxApplication = app
        pMap = CType(app.Document, IMxDocument).FocusMap
        AppGlobals.ProfileName = String.Empty : AppGlobals.ProfileCaption = String.Empty
        AppGlobals.StartPoint = Nothing : AppGlobals.EndPoint = Nothing : AppGlobals.ProfileIndex = 0
    End Sub

    <TearDown>
    Public Sub CloseMap()
        ElevationTools.MxApplication = Nothing
    End Sub

    ' A projected one-band GeoTIFF of nX by nY 10 m cells (top left 1000, 2000) with z = f(column, row), as a map layer.
    Protected Function AddRaster(ByVal sName As String, ByVal nX As Integer, ByVal nY As Integer, ByVal f As Func(Of Integer, Integer, Double),
                                 Optional ByVal eType As DataType = DataType.GDT_Float32) As IRasterLayer
        Dim z() As Double = Enumerable.Range(0, nX * nY).Select(Function(i) f(i Mod nX, i \ nX)).ToArray()
        WriteTif(Out(sName & ".tif"), nX, nY, z, eType, Grid(1000, 2000, 10), -9999)
        Using ds As Dataset = Gdal.Open(Out(sName & ".tif"), Access.GA_Update)
            ds.SetProjection(Utm)
        End Using
        Dim pLayer As IRasterLayer = New RasterLayerClass With {.Name = sName}
        pLayer.CreateFromDataset(RasterOf(sName & ".tif"))
        pMap.AddLayer(pLayer)
        Return pLayer
    End Function

    ' A projected shapefile of the geometries with a field V, as a map layer.
    Protected Function AddShapes(ByVal sName As String, ByVal eGeom As wkbGeometryType, ParamArray geoms() As OSGeo.OGR.Geometry) As IFeatureLayer
        WriteShape(Out(sName & ".shp"), eGeom, geoms, "V", OSGeo.OGR.FieldType.OFTReal, geoms.Select(Function(g, i) CDbl(i)).ToArray())
        IO.File.WriteAllText(Out(sName & ".prj"), Utm)
        Dim pLayer As IFeatureLayer = New FeatureLayerClass With {.Name = sName}
        pLayer.FeatureClass = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory().OpenFromFile(sDir, 0), IFeatureWorkspace).OpenFeatureClass(sName)
        pMap.AddLayer(pLayer)
        Return pLayer
    End Function

    ' The view over the map's layers: 10 pixels a metre, as the host example sets it.
    Protected Sub ShowLayers()
        Dim env As IEnvelope = New EnvelopeClass
        For i As Integer = 0 To pMap.LayerCount - 1
            env.Union(CType(pMap.Layer(i), IGeoDataset).Extent)
        Next
        CType(pMap, IActiveView).Extent = env
        Dim dt As DisplayTransformationClass = CType(CType(pMap, IActiveView).ScreenDisplay.DisplayTransformation, DisplayTransformationClass)
        dt.DeviceWidth = CInt(env.Width * 10) : dt.DeviceHeight = CInt(env.Height * 10)
    End Sub

    ' The map point under the mouse at the screen pixel of (x, y), as a tool's mouse handler gets it.
    Protected Function Click(ByVal x As Double, ByVal y As Double) As IPoint
        Dim b As IEnvelope = CType(pMap, IActiveView).Extent
        Return CType(pMap, IActiveView).ScreenDisplay.DisplayTransformation.ToMapPoint(CInt((x - b.XMin) * 10), CInt((b.YMax - y) * 10))
    End Function

    ' The graphics of the focus map.
    Protected Function Graphics() As List(Of IElement)
        Dim lst As New List(Of IElement), pGC As IGraphicsContainer = CType(pMap, IGraphicsContainer)
        pGC.Reset()
        Dim e As IElement = pGC.Next()
        Do Until e Is Nothing
            lst.Add(e) : e = pGC.Next()
        Loop
        Return lst
    End Function

    Protected Shared Function NameOf_(ByVal e As IElement) As String
        Return CType(e, IElementProperties).Name
    End Function

    ' The vertices of a geometry as (x, y, z).
    Protected Shared Function Vertices(ByVal g As IGeometry) As List(Of Double())
        Dim pts As IPointCollection = CType(g, IPointCollection)
        Return Enumerable.Range(0, pts.PointCount).Select(Function(i) New Double() {pts.Point(i).X, pts.Point(i).Y, pts.Point(i).Z}).ToList()
    End Function
End Class

''' <summary>
''' The work behind the licence gate of each map tool (ETS_*, PRIVALIN_*), done as the tool's mouse handlers do it on a
''' map with layers the test makes: the mouse point turned into map coordinates, the surface layer picked by its name,
''' then the helper or worker the tool hands them to. Workers with tests of their own (HydrologyWorkerTests) are not
''' checked again.
''' </summary>
<TestFixture>
Public Class MapToolTests : Inherits MapFixture

    ' The 5 by 5 D8 grid of StreamTests (outlet at column 2, row 4) as the layer "fdir" the tool is pointed at.
    Private Function ClickOnFlowDirections(ByVal x As Double, ByVal y As Double, ByRef pDir As IRasterDataset2) As IPoint
        AddRaster("fdir", 5, 5, Function(c, r) StreamTests.Dirs(c + 5 * r), DataType.GDT_Int32)
        ShowLayers()
        AppGlobals.ProfileCaption = "fdir"
        Assert.AreEqual(CEtsSFC.RasterSurface, LayerQueries.FenlaNiaLayerType("fdir"), "a raster surface")
        Dim pLayer As IRasterLayer = LayerQueries.ET_GetRasterLayer("fdir")
        ' The tool's D8 check (GridHelpers.ETG_IsFlowDirD8) reads the band as IRasterProps, which the stand-in's band is not.
        pDir = RasterOperations.ETG_RasterDatasetFromLayer(pLayer)
        Dim p As IPoint = Click(x, y), env As IEnvelope = pLayer.AreaOfInterest
        Assert.IsTrue(p.X > env.XMin AndAlso p.X < env.XMax AndAlso p.Y > env.YMin AndAlso p.Y < env.YMax, "inside the layer")
        Dim pSearch As IPoint = New PointClass
        pSearch.PutCoords(p.X, p.Y)
        pSearch.SpatialReference = pMap.SpatialReference
        Return pSearch
    End Function

    ' z = 10 * row + column on the 6 by 6 DEM "dem", the surface the tools are pointed at.
    Private Shared Function Z(ByVal c As Integer, ByVal r As Integer) As Double
        Return 10 * r + c
    End Function

    ' Whether z is the height of a cell touching (x, y) (a vertex on a cell edge may take either side).
    Private Shared Function OnSurface(ByVal v() As Double) As Boolean
        For Each dx As Double In {-0.000001, 0.000001}
            For Each dy As Double In {-0.000001, 0.000001}
                If Math.Abs(Z(CInt(Math.Floor((v(0) + dx - 1000) / 10)), CInt(Math.Floor((2000 - v(1) - dy) / 10))) - v(2)) < 0.0001 Then Return True
            Next
        Next
        Return False
    End Function

    Private Function DemLayer() As IRasterLayer
        Dim pLayer As IRasterLayer = AddRaster("dem", 6, 6, AddressOf Z)
        ShowLayers()
        AppGlobals.ProfileName = "dem"
        Assert.AreEqual(CEtsSFC.RasterSurface, LayerQueries.FenlaNiaLayerType("dem"), "a raster surface")
        Return pLayer
    End Function

    Private Shared Function Line(ByVal p1 As IPoint, ByVal p2 As IPoint) As IPolyline
        Dim pLine As IPolyline = New PolylineClass
        pLine.FromPoint = p1 : pLine.ToPoint = p2
        Return pLine
    End Function

    Private Shared Function MarkersOf(ByVal g As List(Of IElement), ByVal sName As String) As List(Of IPoint)
        Return g.Where(Function(e) TypeOf e Is IMarkerElement AndAlso CStr(CType(e, IElementProperties2).CustomProperty) = sName).Select(Function(e) CType(e.Geometry, IPoint)).ToList()
    End Function

    <Test>
    Public Sub CrossSectionLineReplacesTheLastAndIsStored()
        ' ETS_DrawCrossSecLine.OnMouseDown after its rubber band (IRubberBand.TrackNew, which the stand-in does not do):
        ' the last section line is deleted, the new one drawn in red, then stored in the map's layer "CrossSections".
        AddShapes(g_pRect_Line, wkbGeometryType.wkbLineString, MakeLine(1000, 1000, 1010, 1010))
        DemLayer()
        For Each pLine As IPolyline In {Line(Click(1005, 1995), Click(1055, 1945)), Line(Click(1015, 1955), Click(1045, 1985))}
            MapDrawingHelpers.ETS_DeleteGraphicElements(g_pProfile_DrawLine, True, False)
            MapDrawingHelpers.ETS_DrawPolyline(pLine, True, g_pProfile_DrawLine, Drawing.Color.Red.ToArgb, 1, 0)
            pLine.SpatialReference = pMap.SpatialReference
            Assert.IsTrue(ProfileGenerator.ET_AddFeature(pLine, g_pRect_Line), "stored")
        Next
        Dim g = Graphics()
        Assert.AreEqual(1, g.Count, "one section line")
        Assert.AreEqual({1015.0, 1955.0, 1045.0, 1985.0}, Vertices(g(0).Geometry).SelectMany(Function(v) v.Take(2)).ToArray())
        Dim pColor As IRgbColor = CType(CType(g(0), ILineElement).Symbol.Color, IRgbColor)
        Assert.AreEqual({255, 0, 0}, {pColor.Red, pColor.Green, pColor.Blue})
        Dim f = ReadFeatures(Out(g_pRect_Line & ".shp"), "")
        Assert.AreEqual(3, f.Count, "both lines added to the one there")
        Assert.AreEqual({1015.0, 1955.0, 1045.0, 1985.0}, {f(2).Item1.GetX(0), f(2).Item1.GetY(0), f(2).Item1.GetX(1), f(2).Item1.GetY(1)})
    End Sub

    <Test>
    Public Sub VisibilityLineMarksItsEnds()
        ' ETS_DrawVisLine.OnMouseDown/OnMouseUp: the line from press to release, its start tested on the surface, one start
        ' and one end marker (a new line replaces both); the profile window it then opens is the chart's work.
        DemLayer()
        For Each xy As Double() In {New Double() {1015, 1985, 1045, 1955}, New Double() {1025, 1975, 1055, 1945}}
            Dim pStart As IPoint = Click(xy(0), xy(1)), pEnd As IPoint = Click(xy(2), xy(3))
            pStart.SpatialReference = pMap.SpatialReference : pEnd.SpatialReference = pMap.SpatialReference
            Assert.AreEqual(Z(CInt(xy(0) - 1000) \ 10, CInt(2000 - xy(1)) \ 10), ToolHelpers.ET_GetVerticalPosition("dem", pStart), 0.0001, "start on the surface")
            Assert.Greater(Line(pStart, pEnd).Length, 0)
            MapDrawingHelpers.ETS_DeleteGraphicElements(c_sLSTmColl, True, False)
            MapDrawingHelpers.ETS_DeleteGraphicElements(c_sLSEtrM, True, False)
            AppGlobals.StartPoint = pStart : AppGlobals.EndPoint = pEnd
            MapDrawingHelpers.ETS_DrawVisibilitySymbol(AppGlobals.StartPoint, c_sLSTmColl)
            MapDrawingHelpers.ETS_DrawVisibilitySymbol(AppGlobals.EndPoint, c_sLSEtrM)
        Next
        Dim g = Graphics()
        Assert.AreEqual(2, g.Count)
        Assert.AreEqual({1025.0, 1975.0}, {MarkersOf(g, c_sLSTmColl).Single().X, MarkersOf(g, c_sLSTmColl).Single().Y})
        Assert.AreEqual({1055.0, 1945.0}, {MarkersOf(g, c_sLSEtrM).Single().X, MarkersOf(g, c_sLSEtrM).Single().Y})
        Assert.AreEqual(AppGlobals.NullDistance, ToolHelpers.ET_GetVerticalPosition("dem", Click(1065, 1985)), "a start off the surface is refused")
    End Sub

    <Test>
    Public Sub ObserverMovesAgainstAFixedTarget()
        ' ETS_DrawVisObserver.OnMouseDown: the click is tested on the surface chosen in the surface combo; the observer
        ' marker moves, the target marker stays.
        DemLayer()
        AppGlobals.ProfileOptions.LayerComboBox.Items.Clear()
        AppGlobals.ProfileOptions.LayerComboBox.Items.Add("dem")
        AppGlobals.ProfileOptions.LayerComboBox.SelectedIndex = 0
        AppGlobals.EndPoint = Click(1055, 1945)
        MapDrawingHelpers.ETS_DrawVisibilitySymbol(AppGlobals.EndPoint, c_sLSEtrM)
        For Each xy As Double() In {New Double() {1005, 1995}, New Double() {1035, 1965}}
            Dim p As IPoint = Click(xy(0), xy(1))
            Assert.AreEqual(Z(CInt(xy(0) - 1000) \ 10, CInt(2000 - xy(1)) \ 10), ToolHelpers.ET_GetVerticalPosition(AppGlobals.ProfileOptions.LayerComboBox.Text, p), 0.0001)
            MapDrawingHelpers.ETS_DeleteGraphicElements(c_sLSTmColl, True, False)
            AppGlobals.StartPoint = p
            AppGlobals.StartPoint.SpatialReference = pMap.SpatialReference
            MapDrawingHelpers.ETS_DrawVisibilitySymbol(AppGlobals.StartPoint, c_sLSTmColl)
        Next
        Dim g = Graphics()
        Assert.AreEqual(1035.0, MarkersOf(g, c_sLSTmColl).Single().X)
        Assert.AreEqual(1055.0, MarkersOf(g, c_sLSEtrM).Single().X)
        Assert.AreEqual(Math.Sqrt(2) * 20, Line(AppGlobals.StartPoint, AppGlobals.EndPoint).Length, 0.0001, "the line handed to the profile window")
    End Sub

    <Test>
    Public Sub TargetMovesAndJoinsTheObserver()
        ' ETS_DrawVisTarget.OnMouseDown: the target marker moves to the click; with an observer placed, the line from it to
        ' the target goes to ETS_AddGraphicLine (whose default line symbol is picked by hidden strings, so it draws nothing).
        DemLayer()
        Dim sTarget As String = g_resourcemanager.GetString("fenlaNia62.generalstrings.TargetGraphicLayerName")
        AppGlobals.StartPoint = Click(1005, 1995)
        For Each xy As Double() In {New Double() {1045, 1955}, New Double() {1055, 1985}}
            MapDrawingHelpers.ETS_DeleteGraphicElements(sTarget, True, False)
            AppGlobals.EndPoint = Click(xy(0), xy(1))
            AppGlobals.EndPoint.SpatialReference = pMap.SpatialReference
            MapDrawingHelpers.ETS_DrawVisibilitySymbol(AppGlobals.EndPoint, sTarget)
        Next
        Dim g = Graphics()
        Assert.AreEqual({1055.0, 1985.0}, {MarkersOf(g, sTarget).Single().X, MarkersOf(g, sTarget).Single().Y})
        Assert.AreEqual(Math.Sqrt(50 * 50 + 10 * 10), Line(AppGlobals.StartPoint, AppGlobals.EndPoint).Length, 0.0001, "the line to the observer")
    End Sub

    <Test>
    Public Sub PolylineDrapedOnTheSurface()
        ' ETS_PolylineOnSurface: clicks build the line (NewLineFeedback), the double click drapes it on the surface layer
        ' into a 3D line (then drawn by ETS_DrawPolylineGraphic, whose symbol is picked by hidden strings).
        Dim pSR As ISpatialReference = CType(DemLayer(), IGeoDataset).SpatialReference
        Dim pFeedback As INewLineFeedback = New NewLineFeedbackClass With {.Display = CType(pMap, IActiveView).ScreenDisplay}
        pFeedback.Start(Click(1003, 1994))
        pFeedback.AddPoint(Click(1031, 1951))
        pFeedback.AddPoint(Click(1057, 1948))
        Dim pLine As IPolyline = pFeedback.Stop()
        pLine.SpatialReference = pMap.SpatialReference
        pLine.Project(pSR)
        Dim p3D As IPolyline = MapDrawingHelpers.ETS_ProfileAsPolyline(ProfileGenerator.ET_GzalsaZoFromLayerName("dem", pLine), pLine)
        p3D.SpatialReference = pSR
        p3D.Project(pMap.SpatialReference)
        Dim v = Vertices(p3D)
        Assert.Greater(v.Count, 5, "sampled along the line")
        Assert.AreEqual({1003.0, 1994.0}, v(0).Take(2).ToArray())
        Assert.AreEqual({1057.0, 1948.0}, v.Last().Take(2).ToArray())
        For Each p In v
            Assert.IsTrue(OnSurface(p), "vertex " & String.Join(",", p))
        Next
    End Sub

    <Test>
    Public Sub PolygonDrapedOnTheSurface()
        ' ETS_PolygonOnSurface: clicks build the polygon (NewPolygonFeedback), the double click drapes its outline on the
        ' surface layer into a 3D polygon (then drawn by ETS_DrawPolygonGraphic, whose symbol is picked by hidden strings).
        Dim pSR As ISpatialReference = CType(DemLayer(), IGeoDataset).SpatialReference
        Dim pFeedback As INewPolygonFeedback = New NewPolygonFeedbackClass With {.Display = CType(pMap, IActiveView).ScreenDisplay}
        pFeedback.Start(Click(1003, 1997))
        pFeedback.AddPoint(Click(1043, 1997))
        pFeedback.AddPoint(Click(1043, 1957))
        Dim pPolygon As IPolygon = pFeedback.Stop()
        pPolygon.SpatialReference = pMap.SpatialReference
        pPolygon.Project(pSR)
        Dim pOutline As IPolyline = CType(CType(pPolygon, ITopologicalOperator2).Boundary, IPolyline)
        Assert.AreEqual(40 + 40 + 40 * Math.Sqrt(2), pOutline.Length, 0.0001)
        Dim p3D As IPolygon = MapDrawingHelpers.ETS_ProfileAsPolygon(ProfileGenerator.hc("dem", pOutline), pOutline)
        p3D.SpatialReference = pSR
        p3D.Project(pMap.SpatialReference)
        Dim v = Vertices(p3D)
        Assert.Greater(v.Count, 8, "sampled along the outline")
        For Each p In v
            Assert.IsTrue(OnSurface(p), "vertex " & String.Join(",", p))
        Next
        Assert.AreEqual(v(0), v.Last(), "closed")
    End Sub

    <Test>
    Public Sub FeatureUnderTheClickGivesItsOutline()
        ' ETS_ProfileFeature.OnMouseDown (after its layer type test, a hidden string): the polygon within the search
        ' tolerance of the click is found and its outline is the profile line (drawn by ET_AddProfileElement, whose symbol
        ' is picked by hidden strings); a click away finds nothing.
        Dim pLayer As IFeatureLayer = AddShapes("parcels", wkbGeometryType.wkbPolygon, MakePolygon(1010, 1950, 1040, 1950, 1040, 1980, 1010, 1980))
        ShowLayers()
        AppGlobals.ProfileName = "parcels"
        Dim pDoc As IMxDocument = CType(CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication).Document, IMxDocument)
        Dim pSR As ISpatialReference = CType(pLayer, IGeoDataset).SpatialReference
        Dim Box = Function(x As Double, y As Double) As IEnvelope
                      Dim p As IPoint = Click(x, y)
                      p.SpatialReference = pMap.SpatialReference
                      Dim env As IEnvelope = p.Envelope
                      env.Expand(pDoc.SearchTolerance, pDoc.SearchTolerance, False)
                      env.SpatialReference = pMap.SpatialReference
                      env.Project(pSR)
                      Return env
                  End Function
        Assert.AreEqual(0, ArcGisHelpers.ET_CountFeaturesSpatialy(Box(1005, 1965), pLayer.FeatureClass, pSR, ET_GetString(8341)), "nothing near")
        Assert.AreEqual(1, ArcGisHelpers.ET_CountFeaturesSpatialy(Box(1009.5, 1965), pLayer.FeatureClass, pSR, ET_GetString(8341)))
        Dim pFeature As IFeature = ArcGisHelpers.ET_FindFeaturesSpatialy(Box(1009.5, 1965), pLayer.FeatureClass, pSR, ET_GetString(8341)).NextFeature
        Dim pOutline As IPolyline = CType(CType(pFeature.ShapeCopy, ITopologicalOperator2).Boundary, IPolyline)
        Assert.AreEqual(1, CType(pOutline, IGeometryCollection).GeometryCount, "one path")
        pOutline.SpatialReference = pFeature.Shape.SpatialReference
        pOutline.Project(pSR)
        Assert.AreEqual(120, pOutline.Length, 0.0001, "the profile line")
    End Sub

    <Test>
    Public Sub GraphicUnderTheClickIsSelectedAndTagged()
        ' ETS_ProfileGraphic.OnMouseDown: the graphic within the search tolerance of the click is selected alone and tagged
        ' as the profile graphic; a polygon gives its outline as the line for the profile window.
        DemLayer()
        MapDrawingHelpers.ETS_DrawPolyline(Line(Click(1005, 1995), Click(1055, 1995)), True, "a")
        Dim pSquare As IPointCollection = New PolygonClass
        For Each xy As Double() In {New Double() {1010, 1950}, New Double() {1040, 1950}, New Double() {1040, 1980}, New Double() {1010, 1980}}
            pSquare.AddPoint(New PointClass With {.X = xy(0), .Y = xy(1)})
        Next
        Dim pElement As IElement = New PolygonElementClass With {.Geometry = CType(pSquare, IGeometry)}
        CType(pMap, IGraphicsContainer).AddElement(pElement, 0)
        Dim pDoc As IMxDocument = CType(CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication).Document, IMxDocument)
        Assert.IsNull(CType(pMap, IGraphicsContainer).LocateElements(Click(1025, 1940), pDoc.SearchTolerance), "nothing near")
        Dim pEnum As IEnumElement = CType(pMap, IGraphicsContainer).LocateElements(Click(1040.5, 1965), pDoc.SearchTolerance)
        pEnum.Reset()
        Dim pFound As IElement = pEnum.Next()
        Assert.AreSame(pElement, pFound)
        Dim pSel As IGraphicsContainerSelect = CType(pMap, IGraphicsContainerSelect)
        pSel.UnselectAllElements()
        pSel.SelectElement(pFound)
        Assert.AreEqual(1, pSel.ElementSelectionCount)
        Dim pOutline As IPolyline = CType(CType(pFound.Geometry, ITopologicalOperator2).Boundary, IPolyline)
        Assert.AreEqual(1, CType(pOutline, IGeometryCollection).GeometryCount)
        Assert.AreEqual(120, pOutline.Length, 0.0001)
    End Sub

    <Test>
    Public Sub SurfaceComboDropsAChoiceNoLongerListed()
        ' ETS_SurfaceLayerCombo (its combo is filled again on each change of the map): a choice is kept only while its layer
        ' is listed. The surfaces and feature layers are asked for by hidden type strings, so none is listed here.
        DemLayer()
        AppGlobals.ProfileOptions.LayerComboBox.Text = "removed"
        Assert.IsTrue(ProfileGenerator.ETS_PopulateSurfaceLayersCombo(AppGlobals.ProfileOptions))
        Assert.AreEqual(String.Empty, AppGlobals.ProfileOptions.LayerComboBox.Text)
    End Sub

    <Test>
    Public Sub HydroComboDropsAChoiceNoLongerListed()
        ' PRIVALIN_HydroLayerCombo (its combo is filled again on each change of the map): as the surface combo, with the
        ' hydrologic rasters asked for by a hidden type string.
        DemLayer()
        AppGlobals.RasterPicker.RasterComboBox.Text = "removed"
        Assert.IsTrue(ProfileGenerator.PRIVALIN_PopulateHydroCombo(AppGlobals.RasterPicker))
        Assert.AreEqual(String.Empty, AppGlobals.RasterPicker.RasterComboBox.Text)
    End Sub

    <Test>
    Public Sub FlowTraceFromAClick()
        ' ETS_FlowTrace.OnMouseDown: the path down from the clicked cell (0,0) goes to the layer named for the output.
        Dim pDir As IRasterDataset2 = Nothing, sSaved As String = String.Empty
        Dim pPoint As IPoint = ClickOnFlowDirections(1004, 1996, pDir)
        Dim sName As String = TempRasterManager.ETG_GetHydroRasterName(g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.PathName"), "")
        StringAssert.EndsWith(".img", sName, "an output name")
        ' The tool joins folder and name with the resource separator "\", which GDAL on this system takes as part of the name.
        Dim sFull As String = IO.Path.Combine(TempPathTools.ET_CreateTempFolder(), sName)
        Dim pOut As IRasterDataset2 = ModuleFlags2.ETG_Execute_FlowTrace(pDir, pPoint, sFull, sSaved)
        TempRasterManager.ET_AddRasterLayerToMap(sName, pOut, pMap)
        Assert.AreEqual(sName, pMap.Layer(0).Name)
        Dim r() As Single = ReadSingles(CType(pMap.Layer(0), IRasterLayer).FilePath)
        Assert.AreEqual({0, 6, 12, 17, 22}, Enumerable.Range(0, 25).Where(Function(i) r(i) = 1).ToArray())
        For Each f As String In IO.Directory.GetFiles(IO.Path.GetDirectoryName(sFull), IO.Path.GetFileNameWithoutExtension(sName) & ".*")
            IO.File.Delete(f)
        Next
    End Sub

    <Test>
    Public Sub PointWatershedFromAClick()
        ' ETS_PointWatershed.OnMouseDown after its (hidden) layer type and output name: the cells draining to the
        ' clicked junction (2,2) go to a layer of the map.
        Dim pDir As IRasterDataset2 = Nothing, sSaved As String = String.Empty
        Dim pPoint As IPoint = ClickOnFlowDirections(1021, 1979, pDir)
        Dim pOut As IRasterDataset2 = ModuleFlags2.Raster_WatershedByPoint(pDir, pPoint, Out("ws.tif"), sSaved)
        TempRasterManager.ET_AddRasterLayerToMap("ws", pOut, pMap)
        Dim r() As Single = ReadSingles(CType(pMap.Layer(0), IRasterLayer).FilePath)
        Assert.AreEqual(Enumerable.Range(0, 15).ToArray(), Enumerable.Range(0, 25).Where(Function(i) r(i) = 1).ToArray())
    End Sub

    <Test>
    Public Sub PointOnSurfaceLabelsTheHeight()
        ' PRIVALIN_PointOnSurface.OnMouseDown outside an edit session: the surface height under the click, written
        ' beside it with two decimals, and a marker at it.
        AddRaster("dem", 6, 6, Function(c, r) 100 + 2.5 * c - r)
        ShowLayers()
        AppGlobals.ProfileName = "dem"
        Assert.AreEqual(CEtsSFC.RasterSurface, LayerQueries.FenlaNiaLayerType("dem"))
        Dim p2 As IPoint = Click(1035, 1965)
        p2.SpatialReference = pMap.SpatialReference
        Dim dZ As Double = ProfileGenerator.PRIVALIN_Query_Point_Z("dem", p2)
        Assert.AreEqual(100 + 2.5 * 3 - 3, dZ, 0.0001)
        Dim pPoint As IPoint = New PointClass
        pPoint.PutCoords(p2.X, p2.Y) : pPoint.Z = dZ
        MapDrawingHelpers.PRIVALIN_DrawText(p2, FormatNumber(dZ, 2), True, "|", 0, "Points. 1", 10, True, False, False)
        MapDrawingHelpers.PRIVALIN_DrawSymbol(pPoint, "Poly. 3")
        Dim g = Graphics()
        Assert.AreEqual(2, g.Count)
        StringAssert.EndsWith(FormatNumber(104.5, 2), CType(g(0), ITextElement).Text)
        Assert.AreEqual({1035.0, 1965.0}, {g(1).Geometry.Envelope.XMin, g(1).Geometry.Envelope.YMin})
        Assert.AreEqual(-1000000000.0, ProfileGenerator.PRIVALIN_Query_Point_Z("dem", Click(1065, 1965)), "off the surface")
    End Sub
End Class
End Namespace
