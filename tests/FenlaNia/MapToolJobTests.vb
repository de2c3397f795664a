Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports HydrologyTests
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
''' <summary>
''' Map tools driven as the host example drives them: the tool is made and handed the application (OnCreate, whose
''' licence sum refuses here), selected (OnClick), and the user's press, moves and release at screen pixels of map points
''' go to the map window's mouse queue and from there to the tool's own handlers. A message box a tool shows is noted and
''' closed by a timer, as a user would.
''' </summary>
<TestFixture>
Public Class MapToolJobTests : Inherits MapFixture

    Private ReadOnly boxes As New List(Of String)
    Private WithEvents watch As New Timer With {.Interval = 200}

    Private Sub watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal OrElse x.GetType().Name = "MessageBoxForm").ToArray()
            boxes.Add(f.Text)
            f.Close()
        Next
    End Sub

    <SetUp>
    Public Sub StartWatch()
        boxes.Clear()
        watch.Start()
    End Sub

    <TearDown>
    Public Sub StopWatch()
        If AppGlobals.ProfileForm IsNot Nothing AndAlso Not AppGlobals.ProfileForm.IsDisposed Then AppGlobals.ProfileForm.Close()
        watch.Stop()
    End Sub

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
            Application.DoEvents()
        Loop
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
End Class
End Namespace
