Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports HydrologyTests
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports RasterTools
Imports System.Reflection
Imports ESRI.ArcGIS.ADF.BaseClasses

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
''' Each map tool (ETS_*, PRIVALIN_*) as ArcMap drives it, on a map with layers the test makes: the tool is created, given
''' the state its OnCreate sets after the licence check (which refuses), selected (OnClick), and fed the mouse at the
''' screen pixels of map points, as the host example feeds it. A message box a tool shows is noted and closed, as a user
''' would. Not here, as their work stops at hidden strings: ETS_PolylineOnSurface (the draped line is drawn with the
''' document's default symbol of a hidden type name, the marker symbol, which is no line symbol; the edit session's
''' editor is found by a hidden id), ETS_PolygonOnSurface (OnDblClick picks the surface by hidden type strings),
''' ETS_ProfileFeature and ETS_PointWatershed (their layer type tests are hidden strings; the watershed worker is tested
''' in HydrologyWorkerTests).
''' </summary>
<TestFixture>
Public Class MapToolTests : Inherits MapFixture

    Private ReadOnly boxes As New List(Of String)
    Private WithEvents watch As New System.Windows.Forms.Timer With {.Interval = 200}

    Private Sub watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles watch.Tick
        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                boxes.Add(f.Text)
                f.Close()
            End If
        Next
    End Sub

    <SetUp>
    Public Sub WatchBoxes()
        boxes.Clear()
        watch.Start()
    End Sub

    <TearDown>
    Public Sub CloseWindows()
        watch.Stop()
        If AppGlobals.ProfileForm IsNot Nothing Then AppGlobals.ProfileForm.Dispose()
        AppGlobals.ProfileForm = Nothing
    End Sub

    ' A field or (WithEvents) property of the tool, as its OnCreate sets it after the licence check.
    Private Shared Sub SetMember(ByVal o As Object, ByVal sName As String, ByVal v As Object)
        Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim p As PropertyInfo = o.GetType().GetProperty(sName, Flags)
        If p IsNot Nothing Then p.SetValue(o, v) Else o.GetType().GetField(sName, Flags).SetValue(o, v)
    End Sub

    ' A method the tool's OnCreate runs after the licence check.
    Private Shared Sub Run(ByVal o As Object, ByVal sName As String)
        o.GetType().GetMethod(sName, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(o, Nothing)
    End Sub

    Private ReadOnly Property App As MxApplicationClass
        Get
            Return CType(ElevationTools.MxApplication, MxApplicationClass)
        End Get
    End Property

    ' The mouse of the host at map point (x, y): its screen pixel at 10 pixels a metre.
    Private Function Px(ByVal x As Double, ByVal y As Double) As Integer()
        Dim b As IEnvelope = CType(pMap, IActiveView).Extent
        Return {CInt((x - b.XMin) * 10), CInt((b.YMax - y) * 10)}
    End Function

    ' The user's gesture with the tool over the map points (x, y): a press at the first, moves, a release at the last.
    Private Sub Drag(ByVal pTool As BaseTool, ByVal ParamArray xy() As Double)
        pTool.OnCreate(ElevationTools.MxApplication)
        pTool.OnClick()
        Dim b As IEnvelope = CType(pMap, IActiveView).Extent
        Dim sd As ScreenDisplayClass = CType(CType(pMap, IActiveView).ScreenDisplay, ScreenDisplayClass)
        For k As Integer = 0 To xy.Length - 1 Step 2
            Dim eAction As MouseAction = If(k = 0, MouseAction.Press, If(k = xy.Length - 2, MouseAction.Release, MouseAction.Move))
            sd.Mouse.Enqueue(New MouseEvent(eAction, CInt((xy(k) - b.XMin) * 10), CInt((b.YMax - xy(k + 1)) * 10)))
        Next
        Do While sd.Mouse.Count > 0
            Dim e As MouseEvent = sd.Mouse.Dequeue()
            sd.MouseAt = e
            Select Case e.Action
                Case MouseAction.Press : pTool.OnMouseDown(1, 0, e.X, e.Y)
                Case MouseAction.Move : pTool.OnMouseMove(1, 0, e.X, e.Y)
                Case MouseAction.Release : pTool.OnMouseUp(1, 0, e.X, e.Y)
            End Select
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    Private Sub Press(ByVal pTool As BaseTool, ByVal x As Double, ByVal y As Double)
        Dim p() As Integer = Px(x, y)
        pTool.OnMouseDown(1, 0, p(0), p(1))
    End Sub

    Private Sub MoveTo(ByVal pTool As BaseTool, ByVal x As Double, ByVal y As Double)
        Dim p() As Integer = Px(x, y)
        pTool.OnMouseMove(1, 0, p(0), p(1))
    End Sub

    Private Sub Release(ByVal pTool As BaseTool, ByVal x As Double, ByVal y As Double)
        Dim p() As Integer = Px(x, y)
        pTool.OnMouseUp(1, 0, p(0), p(1))
    End Sub

    ' z = 10 * row + column on the 6 by 6 DEM "dem", the surface the tools are pointed at.
    Private Shared Function Z(ByVal c As Integer, ByVal r As Integer) As Double
        Return 10 * r + c
    End Function

    ' The DEM as the surface chosen in the surface combo (AppGlobals.ProfileName).
    Private Sub DemLayer()
        AddRaster("dem", 6, 6, AddressOf Z)
        ShowLayers()
        AppGlobals.ProfileName = "dem"
    End Sub

    Private Shared Function MarkersOf(ByVal g As List(Of IElement), ByVal sName As String) As List(Of Double())
        Return g.Where(Function(e) TypeOf e Is IMarkerElement AndAlso CStr(CType(e, IElementProperties2).CustomProperty) = sName).
            Select(Function(e) New Double() {CType(e.Geometry, IPoint).X, CType(e.Geometry, IPoint).Y}).ToList()
    End Function

    <Test>
    Public Sub CrossSectionLineFollowsTheDrag()
        ' ETS_DrawCrossSecLine: the press, a move and the release at (1055, 1945) draw the section line from press to
        ' release in red, and store it in the map's layer of section lines.
        AddShapes(g_pRect_Line, wkbGeometryType.wkbLineString, MakeLine(1000, 1000, 1010, 1010))
        AddRaster("dem", 6, 6, Function(c, r) c + r)
        ShowLayers()
        Drag(New FenlaNia.ETS_DrawCrossSecLine, 1005, 1995, 1030, 1980, 1055, 1945)
        Dim g = Graphics()
        Assert.AreEqual(1, g.Count, String.Join("|", boxes))
        Assert.AreEqual({1005.0, 1995.0, 1055.0, 1945.0}, Vertices(g(0).Geometry).SelectMany(Function(v) v.Take(2)).ToArray())
        Dim pColor As IRgbColor = CType(CType(g(0), ILineElement).Symbol.Color, IRgbColor)
        Assert.AreEqual({255, 0, 0}, {pColor.Red, pColor.Green, pColor.Blue})
        Dim f = ReadFeatures(Out(g_pRect_Line & ".shp"), "")
        Assert.AreEqual(2, f.Count, "added to the line there")
        Assert.AreEqual({1005.0, 1995.0, 1055.0, 1945.0}, {f(1).Item1.GetX(0), f(1).Item1.GetY(0), f(1).Item1.GetX(1), f(1).Item1.GetY(1)})
    End Sub

    <Test>
    Public Sub VisibilityLineMarksItsEnds()
        ' ETS_DrawVisLine: a drag from press to release on the surface puts one start and one end marker (a new drag
        ' replaces both) and hands the line to the profile window, which draws its visibility along it on the map; a drag
        ' that starts off the surface is refused with a message.
        DemLayer()
        Dim pTool As New FenlaNia.ETS_DrawVisLine
        pTool.OnClick()
        For Each xy As Double() In {New Double() {1015, 1985, 1045, 1955}, New Double() {1025, 1975, 1055, 1945}, New Double() {1065, 1985, 1035, 1965}}
            Press(pTool, xy(0), xy(1))
            MoveTo(pTool, xy(2), xy(3))
            Release(pTool, xy(2), xy(3))
        Next
        Dim g = Graphics()
        Assert.AreEqual({1025.0, 1975.0}, MarkersOf(g, c_sLSTmColl).Single())
        Assert.AreEqual({1055.0, 1945.0}, MarkersOf(g, c_sLSEtrM).Single())
        Dim env As IEnvelope = g.Single(Function(e) Not TypeOf e Is IMarkerElement).Geometry.Envelope
        Assert.AreEqual({1025.0, 1945.0, 1055.0, 1975.0}, {env.XMin, env.YMin, env.XMax, env.YMax}, "the visibility of the second line")
        Assert.AreEqual(1, boxes.Count, "the third line refused")
        Assert.AreEqual("dem", AppGlobals.ProfileForm.ProfileTreeList.Items(0).Text, "the profile window lists the surface's profile")
    End Sub

    <Test>
    Public Sub VisibilityLineFollowsItsDeletedMarker()
        ' ETS_DrawVisLine, polled by ArcMap (Enabled) and so bound to the focus map's graphics: a start marker the user
        ' deletes clears the start point, and the marker put back (an undo) sets it again.
        DemLayer()
        Dim pTool As New FenlaNia.ETS_DrawVisLine
        Dim bEnabled As Boolean = pTool.Enabled
        pTool.OnClick()
        Press(pTool, 1015, 1985)
        MoveTo(pTool, 1045, 1955)
        Release(pTool, 1045, 1955)
        Dim pStart As IElement = Nothing
        For Each pElement As IElement In Graphics()
            If CStr(CType(pElement, IElementProperties2).CustomProperty) = c_sLSTmColl Then
                pStart = pElement
            End If
        Next
        CType(pMap, IGraphicsContainer).DeleteElement(pStart)
        Assert.IsNull(AppGlobals.StartPoint, "the deleted observer")
        CType(pMap, IGraphicsContainer).AddElement(pStart, 0)
        Assert.AreEqual({1015.0, 1985.0}, {AppGlobals.StartPoint.X, AppGlobals.StartPoint.Y})
        Assert.AreEqual(0, boxes.Count, String.Join("|", boxes))
    End Sub

    <Test>
    Public Sub ObserverMovesAgainstAFixedTarget()
        ' ETS_DrawVisObserver: a click on the surface chosen in the surface combo moves the observer marker; the target
        ' stays, and the line from observer to target goes to the profile window.
        DemLayer()
        AppGlobals.ProfileOptions.LayerComboBox.Items.Clear()
        AppGlobals.ProfileOptions.LayerComboBox.Items.Add("dem")
        AppGlobals.ProfileOptions.LayerComboBox.SelectedIndex = 0
        AppGlobals.EndPoint = Click(1055, 1945)
        Dim pTool As New FenlaNia.ETS_DrawVisObserver
        pTool.OnClick()
        Press(pTool, 1005, 1995)
        Press(pTool, 1035, 1965)
        Assert.AreEqual({1035.0, 1965.0}, MarkersOf(Graphics(), c_sLSTmColl).Single())
        Assert.AreEqual({1035.0, 1965.0, 1055.0, 1945.0}, {AppGlobals.StartPoint.X, AppGlobals.StartPoint.Y, AppGlobals.EndPoint.X, AppGlobals.EndPoint.Y})
        Assert.IsTrue(AppGlobals.ProfileForm.Visible, "the profile window")
    End Sub

    <Test>
    Public Sub TargetMovesToTheClick()
        ' ETS_DrawVisTarget: the target marker moves to each click; with an observer placed, the line from it goes to
        ' ETS_AddGraphicLine (whose default line symbol is picked by hidden strings, so it draws nothing).
        DemLayer()
        Dim sTarget As String = g_resourcemanager.GetString("fenlaNia62.generalstrings.TargetGraphicLayerName")
        AppGlobals.StartPoint = Click(1005, 1995)
        Dim pTool As New FenlaNia.ETS_DrawVisTarget
        pTool.OnClick()
        Press(pTool, 1045, 1955)
        Press(pTool, 1055, 1985)
        Assert.AreEqual({1055.0, 1985.0}, MarkersOf(Graphics(), sTarget).Single())
        Assert.AreEqual({1055.0, 1985.0}, {AppGlobals.EndPoint.X, AppGlobals.EndPoint.Y})
    End Sub

    <Test>
    Public Sub GraphicUnderTheClickIsSelectedAndTagged()
        ' ETS_ProfileGraphic: the graphic within the search tolerance of the click is selected alone and tagged as the
        ' profile graphic (the tag leaves the one before), and the profile window opens on it; a click on nothing
        ' selects nothing.
        DemLayer()
        MapDrawingHelpers.ETS_DrawPolyline(Line(Click(1005, 1995), Click(1055, 1995)), True, "a")
        Dim pSquare As IPointCollection = New PolygonClass
        For Each xy As Double() In {New Double() {1010, 1950}, New Double() {1040, 1950}, New Double() {1040, 1980}, New Double() {1010, 1980}}
            pSquare.AddPoint(New PointClass With {.X = xy(0), .Y = xy(1)})
        Next
        Dim pElement As IElement = New PolygonElementClass With {.Geometry = CType(pSquare, IGeometry)}
        CType(pMap, IGraphicsContainer).AddElement(pElement, 0)
        Dim pTool As New FenlaNia.ETS_ProfileGraphic
        pTool.OnClick()
        Dim pSel As IGraphicsContainerSelect = CType(pMap, IGraphicsContainerSelect)
        Press(pTool, 1025, 1940)
        Assert.AreEqual(0, pSel.ElementSelectionCount, "nothing near")
        Press(pTool, 1030, 1995.5)
        Press(pTool, 1040.5, 1965)
        Assert.AreEqual(1, pSel.ElementSelectionCount)
        Assert.AreSame(pElement, pSel.SelectedElement(0))
        Dim tags = Graphics().Select(Function(e) CType(e, IElementProperties2).CustomProperty).ToArray()
        Assert.AreEqual({Nothing, FenlaNia.ET_Constants.GraphicProfile}, tags, "the tag moved from the line to the square")
        Assert.IsTrue(AppGlobals.ProfileForm.Visible, "the profile window")
    End Sub

    <Test>
    Public Sub FlowTraceFromAClick()
        ' ETS_FlowTrace on the flow direction layer chosen in the hydrologic combo: the path down from the clicked cell
        ' (0,0) goes to a new layer of the map.
        AddRaster("fdir", 5, 5, Function(c, r) StreamTests.Dirs(c + 5 * r), DataType.GDT_Int32)
        ShowLayers()
        AppGlobals.ProfileCaption = "fdir"
        Dim pTool As New FenlaNia.ETS_FlowTrace
        pTool.OnClick()
        Press(pTool, 1004, 1996)
        Assert.AreEqual(2, pMap.LayerCount, "the trace added")
        Dim sFile As String = CType(pMap.Layer(0), IRasterLayer).FilePath
        Try
            Dim r() As Single = ReadSingles(sFile)
            Assert.AreEqual({0, 6, 12, 17, 22}, Enumerable.Range(0, 25).Where(Function(i) r(i) = 1).ToArray())
        Finally
            For Each f As String In IO.Directory.GetFiles(IO.Path.GetDirectoryName(sFile), IO.Path.GetFileNameWithoutExtension(sFile) & ".*")
                IO.File.Delete(f)
            Next
        End Try
    End Sub

    <Test>
    Public Sub FlowTraceAfterAGraphicProfile()
        ' The D8 raster "fdir" (StreamTests' grid, outlet at column 2, row 4) is chosen in PRIVALIN_HydroLayerCombo. A press
        ' of ETS_ProfileGraphic on a graphic line profiles it; the choice stays, so a press of ETS_FlowTrace on cell (0, 0)
        ' then adds the path down from it (cells 0, 6, 12, 17, 22) to the map.
        AddRaster("fdir", 5, 5, Function(c, iRow) StreamTests.Dirs(c + 5 * iRow), DataType.GDT_Int32)
        ShowLayers()
        AppGlobals.RasterPicker.RasterComboBox.Text = "fdir"
        Dim pLine As IPolyline = New PolylineClass
        pLine.FromPoint = Click(1005, 1985) : pLine.ToPoint = Click(1045, 1985)
        MapDrawingHelpers.ETS_DrawPolyline(pLine, True, "a")
        Drag(New FenlaNia.ETS_ProfileGraphic, 1025, 1985)
        Assert.AreEqual("fdir", AppGlobals.ProfileCaption, "the hydrology raster chosen")
        Drag(New FenlaNia.ETS_FlowTrace, 1004, 1996)
        Assert.AreEqual(2, pMap.LayerCount, String.Join("|", boxes))
        Dim sFile As String = CType(pMap.Layer(0), IRasterLayer).FilePath
        Dim cells() As Single = ReadSingles(sFile)
        For Each f As String In IO.Directory.GetFiles(IO.Path.GetDirectoryName(sFile), IO.Path.GetFileNameWithoutExtension(sFile) & ".*")
            IO.File.Delete(f)
        Next
        Assert.AreEqual({0, 6, 12, 17, 22}, Enumerable.Range(0, 25).Where(Function(i) cells(i) = 1).ToArray())
    End Sub

    <Test>
    Public Sub PointOnSurfaceLabelsTheHeight()
        ' PRIVALIN_PointOnSurface (with the editor OnCreate looks up) outside an edit session: the surface height under
        ' the click is written beside it with two decimals, with a marker at it; a click off the surface draws nothing.
        AddRaster("dem", 6, 6, Function(c, r) 100 + 2.5 * c - r)
        ShowLayers()
        AppGlobals.ProfileName = "dem"
        Dim pTool As New FenlaNia.PRIVALIN_PointOnSurface
        SetMember(pTool, "m_application", App)
        SetMember(pTool, "m_pEditor", App.Editor)
        SetMember(pTool, "m_pEditorEvents", App.Editor)
        pTool.OnClick()
        Press(pTool, 1035, 1965)
        Press(pTool, 1065, 1965)
        Dim g = Graphics()
        Assert.AreEqual(2, g.Count)
        StringAssert.EndsWith(FormatNumber(104.5, 2), CType(g(0), ITextElement).Text)
        Assert.AreEqual({1035.0, 1965.0}, {g(1).Geometry.Envelope.XMin, g(1).Geometry.Envelope.YMin})
        Assert.AreEqual(1, boxes.Count, "NoData off the surface")
    End Sub

    <Test>
    Public Sub SurfaceComboDropsAChoiceNoLongerListed()
        ' ETS_SurfaceLayerCombo (the document and map events OnCreate hooks): a layer added to the map fills the combo
        ' again, and a choice is kept only while its layer is listed. The surfaces are asked for by hidden type strings,
        ' so none is listed here.
        Dim pTool As New FenlaNia.ETS_SurfaceLayerCombo
        Dim pDoc As IMxDocument = CType(App.Document, IMxDocument)
        SetMember(pTool, "m_application", App)
        SetMember(pTool, "m_mxDocument", pDoc)
        SetMember(pTool, "m_map", pDoc.FocusMap)
        AppGlobals.ProfileOptions.MxDocument = pDoc
        Run(pTool, "SetupDocumentEvents")
        AppGlobals.ProfileOptions.Application = App
        AppGlobals.ProfileOptions.LayerComboBox.Text = "removed"
        DemLayer()
        Assert.AreEqual(String.Empty, AppGlobals.ProfileOptions.LayerComboBox.Text)
    End Sub

    <Test>
    Public Sub HydroComboDropsAChoiceNoLongerListed()
        ' PRIVALIN_HydroLayerCombo (the document and map events OnCreate hooks): as the surface combo, with the hydrologic
        ' rasters asked for by a hidden type string.
        Dim pTool As New FenlaNia.PRIVALIN_HydroLayerCombo
        Dim pDoc As IMxDocument = CType(App.Document, IMxDocument)
        SetMember(pTool, "m_mxDocument", pDoc)
        AppGlobals.RasterPicker.MxDocument = pDoc
        Run(pTool, "PRIVALIN_RegisterDocumentEvents")
        Run(pTool, "PRIVALIN_RegisterMapEvents")
        AppGlobals.RasterPicker.ArcApplication = App
        AppGlobals.RasterPicker.RasterComboBox.Text = "removed"
        DemLayer()
        Assert.AreEqual(String.Empty, AppGlobals.RasterPicker.RasterComboBox.Text)
    End Sub

    Private Shared Function Line(ByVal p1 As IPoint, ByVal p2 As IPoint) As IPolyline
        Dim pLine As IPolyline = New PolylineClass
        pLine.FromPoint = p1 : pLine.ToPoint = p2
        Return pLine
    End Function
End Class
End Namespace
