Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports HydrologyTests
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
''' <summary>
''' The add-in's forms on a map with a DEM, a D8 direction raster, Z points, a Z line, a Z polygon and a TIN. A message
''' box a form shows on its way (the texts are hidden strings) is noted and closed by a timer, as a user would.
''' </summary>
<TestFixture>
Public Class FormTests : Inherits MapFixture

    Private ReadOnly boxes As New List(Of String)
    ' Wizards a command showed, with the items of their combo boxes, when the test closes them as a user would.
    Private ReadOnly wizards As New List(Of String)
    Private bCloseWizards As Boolean
    Private WithEvents watch As New Timer With {.Interval = 200}

    Private Sub watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                boxes.Add(f.Text)
                f.Close()
            ElseIf bCloseWizards AndAlso f.Modal Then
                wizards.Add(f.GetType().Name & ":" & String.Join(",", Combos(f).SelectMany(Function(c) c.Items.Cast(Of Object)())))
                f.Close()
            End If
        Next
    End Sub

    Private Shared Function Combos(ByVal c As Control) As IEnumerable(Of ComboBox)
        Return c.Controls.OfType(Of ComboBox)().Concat(c.Controls.Cast(Of Control)().SelectMany(Function(x) Combos(x)))
    End Function

    <SetUp>
    Public Sub MakeMap()
        AddRaster("dem", 20, 20, Function(c, r) c + r)
        AddRaster("d8", 20, 20, Function(c, r) 1, DataType.GDT_Int32)
        Dim pts() As Geometry = {New Geometry(wkbGeometryType.wkbPoint25D), New Geometry(wkbGeometryType.wkbPoint25D), New Geometry(wkbGeometryType.wkbPoint25D)}
        pts(0).AddPoint(1050, 1950, 3) : pts(1).AddPoint(1100, 1900, 5) : pts(2).AddPoint(1150, 1990, 4)
        Dim pPoints As IFeatureLayer = AddShapes("pts", wkbGeometryType.wkbPoint25D, pts)
        Dim line As New Geometry(wkbGeometryType.wkbLineString25D)
        line.AddPoint(1010, 1990, 1) : line.AddPoint(1150, 1850, 2)
        AddShapes("lines", wkbGeometryType.wkbLineString25D, line)
        AddShapes("polys", wkbGeometryType.wkbPolygon25D, MakePolygonZ(1010, 1990, 1, 1150, 1990, 2, 1150, 1850, 3))
        Dim sMsg As String = String.Empty
        Dim pTin = ConversionFlags.ET_BuildTin(pPoints.FeatureClass, Out("tin"), "V", "masspoints", sMsg)
        Assert.IsNotNull(pTin, sMsg)
        pMap.AddLayer(New TinLayerClass With {.Name = "tin", .Dataset = pTin})
        ShowLayers()
        boxes.Clear() : wizards.Clear() : bCloseWizards = False
        watch.Start()
    End Sub

    <TearDown>
    Public Sub StopWatch()
        watch.Stop()
    End Sub

    ' The form as its caller makes it: the profile window's dialogs get the profile window, the wizards that serve
    ' several functions get one of them.
    Private Shared Function Open(ByVal t As Type, ByVal profile As FenlaNia.frmETS_Profile) As Form
        Dim functions As New Dictionary(Of String, String) From {{"frmETG_InterpolateContours", EMarsFunction},
            {"frmETG_RasterDistance", "Distance"}, {"frmETG_TIN2EdgesNodes", Global.FenlaNia.ET.ETStringTable.et_TIN2Nodes},
            {"frmETS_VolumeForPolygons", MATH_SpatialVolume3D}}
        Dim ctor As ConstructorInfo = t.GetConstructors().OrderBy(Function(c) c.GetParameters().Length).First()
        Dim args() As Object = ctor.GetParameters().Select(Function(p) If(p.ParameterType.GetElementType() Is GetType(FenlaNia.frmETS_Profile), profile,
            If(p.IsOptional, p.DefaultValue, CObj(If(functions.ContainsKey(t.Name), functions(t.Name), String.Empty))))).ToArray()
        Dim f As Form = CType(ctor.Invoke(args), Form)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' The metadata tokens that a form's InitializeComponent stores to or calls: a control it creates is stored in its
    ' field, or (WithEvents) handed to the field's property setter.
    Private Shared Function DesignerTokens(ByVal t As Type) As HashSet(Of Integer)
        Dim tokens As New HashSet(Of Integer)
        Dim m As MethodInfo = t.GetMethod("InitializeComponent", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
        If m Is Nothing Then Return tokens
        Dim il() As Byte = m.GetMethodBody().GetILAsByteArray()
        For i As Integer = 0 To il.Length - 5
            If il(i) = &H7D OrElse il(i) = &H28 OrElse il(i) = &H6F Then tokens.Add(BitConverter.ToInt32(il, i + 1))
        Next
        Return tokens
    End Function

    Private Shared Function DesignerCreates(ByVal t As Type, ByVal fi As FieldInfo, ByVal tokens As HashSet(Of Integer)) As Boolean
        If tokens.Contains(fi.MetadataToken) Then Return True
        Dim p As PropertyInfo = t.GetProperty(fi.Name.TrimStart("_"c), BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
        Return p IsNot Nothing AndAlso p.GetSetMethod(True) IsNot Nothing AndAlso tokens.Contains(p.GetSetMethod(True).MetadataToken)
    End Function

    <Test>
    Public Sub EveryFormOpens()
        ' Every form constructs and shows with each control its designer creates; the wizards list the map's layers.
        Dim failed As New List(Of String)
        Using profile As New FenlaNia.frmETS_Profile
            For Each t As Type In GetType(FenlaNia.IXLABEXFactory).Assembly.GetTypes().Where(Function(x) GetType(Form).IsAssignableFrom(x) AndAlso Not x.IsAbstract)
                Try
                    Using f As Form = Open(t, profile)
                        Dim tokens As HashSet(Of Integer) = DesignerTokens(t)
                        Dim missing = t.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly).
                            Where(Function(fi) GetType(Control).IsAssignableFrom(fi.FieldType) AndAlso DesignerCreates(t, fi, tokens) AndAlso fi.GetValue(f) Is Nothing).
                            Select(Function(fi) fi.Name).ToArray()
                        If Not f.Visible OrElse f.Controls.Count = 0 OrElse missing.Length > 0 Then failed.Add(t.Name & " lacks " & String.Join(", ", missing))
                    End Using
                Catch ex As Exception
                    failed.Add(t.Name & ": " & If(ex.InnerException, ex).ToString())
                End Try
            Next
        End Using
        Assert.IsEmpty(failed, String.Join(vbLf, failed))
    End Sub

    <Test>
    Public Sub CommandsOpenTheirWizards()
        ' ETSRasterCalc and the hydrology toolbar's commands (behind their licence gate): OnClick shows the wizard
        ' modally, offering the map's rasters.
        bCloseWizards = True
        For Each cmd As ESRI.ArcGIS.ADF.BaseClasses.BaseCommand In {New FenlaNia.ETSRasterCalc(), New FenlaNia.ETSFillSinks(), New FenlaNia.ETSFlowDir(), New FenlaNia.ETSFlowAccu()}
            cmd.OnClick()
        Next
        Assert.AreEqual({"frmETG_RasterCalc", "frmETG_FillDepressions", "frmETG_FlowDirD8", "frmETG_FlowAccD8"}, wizards.Select(Function(w) w.Split(":"c)(0)).ToArray())
        Assert.IsTrue(wizards.All(Function(w) w.Contains("dem")), String.Join(vbLf, wizards))
    End Sub

    <Test>
    Public Sub LauncherRunsTheChosenWizard()
        ' ETSCommandAlternative's launcher: a category button lists its wizards; the Run cell of a row opens that one.
        bCloseWizards = True
        Using f As New WizardLauncherForm
            f.Show()
            f.HydrologyButton.PerformClick()
            Dim row As DataGridViewRow = f.WizardsGrid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(1).Value) = "Watershed")
            GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.WizardsGrid,
                {New DataGridViewCellEventArgs(f.WizardRunColumn.Index, row.Index)})
        End Using
        Assert.AreEqual(1, wizards.Count, String.Join(vbLf, wizards))
        StringAssert.StartsWith("frmETG_Watershed:", wizards(0))
    End Sub

    <Test>
    Public Sub StreamLinkOffersTheD8Raster()
        ' frmETG_StreamLink lists the map's flow-direction rasters as the engine writes them (Int32, the host's PT_LONG 8);
        ' the Float32 DEM is none.
        Using f As New FenlaNia.frmETG_StreamLink
            Assert.AreEqual({"d8"}, f.LayerComboBox.Items.Cast(Of Object)().ToArray(), String.Join("|", boxes))
        End Using
    End Sub

    <Test>
    Public Sub WizardPagesNextBackFinish()
        ' frmETG_Watershed: Next waits for a D8 raster and an output name; the pour-point page allows Finish while no
        ' pour-point layer is chosen; Back returns; Finish checks the output name, whose workspace the stripped
        ' WorkspaceTypeResolver can't tell, so it says so and the wizard stays open.
        Using f As New FenlaNia.frmETG_Watershed
            f.Show()
            Dim w As ETwizard.Wizard = f.MainWizard
            Dim press = Sub(sText As String)
                            Dim b As Button = w.Controls.OfType(Of Button)().Single(Function(x) x.Text = sText)
                            If b.Enabled Then b.PerformClick()
                        End Sub
            Assert.AreSame(f.RasterPage, w.CurrentPage)
            press("Next >")
            Assert.AreSame(f.RasterPage, w.CurrentPage, "no input yet")
            f.txtResult.Text = Out("basins.tif")
            f.cmbLay.SelectedItem = "d8"
            press("Next >")
            Assert.AreSame(f.FeaturePage, w.CurrentPage)
            Assert.IsTrue(f.FeaturePage.FinishEnabled, "no pour points")
            press("< Back")
            Assert.AreSame(f.RasterPage, w.CurrentPage)
            press("Next >")
            press("Finish")
            Application.DoEvents()
            Assert.AreEqual(1, boxes.Count, String.Join("|", boxes))
            Assert.IsFalse(f.IsDisposed)
            Assert.IsFalse(IO.File.Exists(Out("basins.tif")))
        End Using
    End Sub

    ' The profile chart's bars: a category of size zero hides its own bar only; the bar drawn after it keeps the default
    ' width.
    <Test>
    Public Sub ZeroSizeBarCategoryHidesOnlyItsBar()
        Dim pSymb As New FenlaNia.ZalsaZo.profileSymbology("bars", New FenlaNia.ZalsaZo.BaseLine(System.Drawing.Color.Black, 1, True), New FenlaNia.ZalsaZo.Fill(System.Drawing.Color.Red))
        Dim lstDefs As New List(Of FenlaNia.ZalsaZo.graphDefinition) From {New FenlaNia.ZalsaZo.graphDefinition("zero", "7", "zero") With {.pSize = 0}}
        Dim lstPts As New List(Of FenlaNia.ZalsaZo.sPoint) From {New FenlaNia.ZalsaZo.sPoint With {.Station = 10, .bHeight = 15},
            New FenlaNia.ZalsaZo.sPoint With {.Station = 30, .bHeight = 15, .pCategory = "zero"}}
        Using pBitmap As New System.Drawing.Bitmap(40, 20), g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(pBitmap), pMatrix As New System.Drawing.Drawing2D.Matrix()
            g.Clear(System.Drawing.Color.White)
            pSymb.DrawBars(g, lstPts, lstDefs, pMatrix, 0)
            Assert.AreEqual(System.Drawing.Color.Red.ToArgb(), pBitmap.GetPixel(10, 8).ToArgb(), "the uncategorised bar")
            Assert.AreEqual(System.Drawing.Color.White.ToArgb(), pBitmap.GetPixel(30, 8).ToArgb(), "the zero-size bar")
        End Using
    End Sub

    <Test>
    Public Sub CommandsOnAnEmptyMapSayWhyAndClose()
        ' On a map without layers each hydrology wizard says that it needs a raster and closes; the command's
        ' ShowDialog then meets a form that is still whole.
        ElevationTools.MxApplication = New ESRI.ArcGIS.ArcMapUI.MxApplicationClass
        For Each cmd As ESRI.ArcGIS.ADF.BaseClasses.BaseCommand In {New FenlaNia.ETSFillSinks(), New FenlaNia.ETSFlowDir(), New FenlaNia.ETSFlowAccu()}
            cmd.OnClick()
        Next
        Assert.AreEqual(3, boxes.Count, String.Join("|", boxes))
    End Sub

    <Test>
    Public Sub ExtractOutletsKeepsTheOutputToReplaceWhenTheInputIsNoFlowGrid()
        ' A raster from 100 up is no flow direction grid: Finish says so and leaves the existing output that it was to replace.
        bCloseWizards = True
        AddRaster("hill", 20, 20, AddressOf Hill)
        WriteShape(Out("outlets.shp"), wkbGeometryType.wkbPoint, {MakePoint(1050, 1950)}, "V", FieldType.OFTReal, {1.0})
        Dim d As New ElevationTools.FCdetails
        d.locationPath = sDir
        d.baseName = "outlets"
        d.locationCategory = "Folder"
        d.fullName = Out("outlets.shp")
        d.classReplace = True
        Using f As New FenlaNia.frmETG_ExtractOutlets
            f.Show()
            GetType(FenlaNia.frmETG_ExtractOutlets).GetField("outputDetails", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, d)
            f.LayerComboBox.SelectedItem = "hill"
            GetType(FenlaNia.frmETG_ExtractOutlets).GetMethod("MainWizard_FinishClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, Nothing)
        End Using
        ' The opening warning (no layer is judged a D8 grid) and Finish's message.
        Assert.AreEqual(2, boxes.Count, String.Join("|", boxes))
        Assert.IsTrue(IO.File.Exists(Out("outlets.shp")))
    End Sub

    <Test>
    Public Sub TinToPolygonZKeepsTheOutputToReplaceWhenTheSunIsNoNumber()
        ' frmETG_EsriTinToPolygonZWizard: an azimuth of a lone "-" keeps Finish off; Finish, if reached, stops on the
        ' text before the existing output that it was to replace is deleted.
        WriteShape(Out("hill.shp"), wkbGeometryType.wkbPolygon, {MakePolygon(1010, 1990, 1150, 1990, 1150, 1850)}, "V", FieldType.OFTReal, {1.0})
        Dim d As New ElevationTools.FCdetails
        d.locationPath = sDir
        d.baseName = "hill"
        d.locationCategory = "Folder"
        d.fullName = Out("hill.shp")
        d.classReplace = True
        Using f As New FenlaNia.frmETG_EsriTinToPolygonZWizard
            f.Show()
            GetType(FenlaNia.frmETG_EsriTinToPolygonZWizard).GetField("m_resultfcDetails", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, d)
            f.cmbLay.SelectedItem = "tin"
            f.AzimuthTextBox.Text = "-"
            Assert.IsFalse(f.WizardControl.CurrentPage.FinishEnabled)
            Assert.Throws(Of TargetInvocationException)(Sub() GetType(FenlaNia.frmETG_EsriTinToPolygonZWizard).GetMethod("Wizard1_FinishClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, Nothing))
        End Using
        Assert.IsTrue(IO.File.Exists(Out("hill.shp")))
    End Sub

    <Test>
    Public Sub ProfileOptionsShowTheListOfTheFillType()
        ' frmETS_ProfileOptions on a profile with a vertical gradient fill: the gradient list shows, set to Vertical; a
        ' hatched fill shows the hatch list instead. The chart options list the gradient modes too.
        Using profile As New FenlaNia.frmETS_Profile
            profile.cControl.addProfile(New FenlaNia.ZalsaZo.Profile("p"))
            Dim pSym As FenlaNia.ZalsaZo.profileSymbology = profile.cControl.ColSymbology("p")
            pSym.fill.pType = FenlaNia.ZalsaZo.fillType.Gradient
            pSym.fill.pGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
            Using f As New FenlaNia.frmETS_ProfileOptions(profile)
                f.Show()
                f.initProfileProperties(pSym)
                Assert.AreEqual({True, False}, {f.GradientCombo.Visible, f.HatchCombo.Visible}, "gradient")
                Assert.AreEqual("Vertical", f.GradientCombo.Text)
                f.FillTypeCombo.SelectedItem = "Hatch"
                Assert.AreEqual({False, True}, {f.GradientCombo.Visible, f.HatchCombo.Visible}, "hatch")
            End Using
            ' frmETS_Options offers the four gradient modes for the chart's panes.
            Dim sKept As String = AppSettingsModule.Settings.ControlFillGradientStyle
            AppSettingsModule.Settings.ControlFillGradientStyle = "ForwardDiagonal"
            Using f As New FenlaNia.frmETS_Options(profile)
                f.initChartProperties()
                Assert.AreEqual("ForwardDiagonal", f.GradientComboBox.Text, "the chart options")
            End Using
            AppSettingsModule.Settings.ControlFillGradientStyle = sKept
        End Using
    End Sub

    Private Shared Function Hill(ByVal iCol As Integer, ByVal iRow As Integer) As Double
        Return 100 + iCol + iRow
    End Function

    <Test>
    Public Sub ContoursSmoothingRevalidatesFinish()
        ' frmETG_InterpolateContours: ticking smoothing with an empty box turns Finish off; typing a value turns it on.
        Using f As New FenlaNia.frmETG_InterpolateContours(EMarsFunction)
            f.Show()
            f.IntervalTextBox.Text = "10"
            f.SmoothTextBox.Text = String.Empty
            Assert.IsTrue(f.ContourWizard.CurrentPage.FinishEnabled)
            f.SmoothCheckBox.Checked = True
            Assert.IsFalse(f.ContourWizard.CurrentPage.FinishEnabled, "no smoothing value")
            f.SmoothTextBox.Text = "2"
            Assert.IsTrue(f.ContourWizard.CurrentPage.FinishEnabled)
        End Using
    End Sub

    <Test>
    Public Sub RasterCalcDelimiterSeparatesArguments()
        ' frmETG_RasterCalc: the argument delimiter button puts the parser's separator between two arguments.
        Using f As New FenlaNia.frmETG_RasterCalc
            f.Show()
            f.ExpressionBox.Text = "max(2"
            f.ExpressionBox.SelectionStart = f.ExpressionBox.TextLength
            f.DelimiterButton.PerformClick()
            f.ExpressionBox.Text = f.ExpressionBox.Text & "3)"
            f.ValidateButton.PerformClick()
            StringAssert.StartsWith("Expression is valid", f.ResultLabel.Text, f.ExpressionBox.Text)
        End Using
    End Sub

    <Test>
    Public Sub RasterDistanceCellSizeStartedWithTheSeparator()
        ' frmETG_RasterDistance: a cell size typed as ".5" reads "." first; that keeps Finish off, with no exception.
        Using f As New FenlaNia.frmETG_RasterDistance("Distance")
            f.Show()
            f.CellSizeTextBox.Text = "."
            Assert.IsFalse(f.MainWizard.CurrentPage.FinishEnabled)
        End Using
    End Sub

    <Test>
    Public Sub InterLineApplyKeepsAnUnlistedWidth()
        ' frmETS_InterLineOptions on a line 12 wide, a width its list (1 to 10) lacks: Apply keeps that width and
        ' stores the other settings.
        Using profile As New FenlaNia.frmETS_Profile
            profile.cControl.addProfile(New FenlaNia.ZalsaZo.pInter("l"))
            Dim pSym As FenlaNia.ZalsaZo.profileSymbology = profile.cControl.ColSymbology("l")
            pSym.line.width = 12
            pSym.symbol.labelVisible = 8
            Using f As New FenlaNia.frmETS_InterLineOptions(profile)
                f.initInterLineProperties(pSym)
                f.Show()
                f.LabelsCheck.Checked = False
                f.ApplyButton.PerformClick()
            End Using
            Assert.AreEqual(0, pSym.symbol.labelVisible, "the labels hidden")
            Assert.AreEqual(12.0F, pSym.line.width)
        End Using
    End Sub

    <Test>
    Public Sub StatsCountThePointAfterNoData()
        ' frmETS_Stats on a profile NoData, 100, 50: the point after NoData is the highest.
        Using profile As New FenlaNia.frmETS_Profile
            Dim pProf As New FenlaNia.ZalsaZo.Profile("s")
            pProf.pointList = New List(Of FenlaNia.ZalsaZo.profPoint)
            pProf.pointList.Add(New FenlaNia.ZalsaZo.profPoint With {.Station = 0, .Height = -1000000000.0F})
            pProf.pointList.Add(New FenlaNia.ZalsaZo.profPoint With {.Station = 10, .Height = 100})
            pProf.pointList.Add(New FenlaNia.ZalsaZo.profPoint With {.Station = 20, .Height = 50})
            profile.cControl.ColProfiles.Add(pProf, "s")
            Using f As New FenlaNia.frmETS_Stats(profile)
                f.Show()
                f.SurfaceComboBox.Items.Add("s")
                f.SurfaceComboBox.SelectedIndex = 0
                ' Windows raises TextChanged on a pick from a drop-down list; Mono's combo does not.
                GetType(ComboBox).GetMethod("OnTextChanged", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.SurfaceComboBox, {EventArgs.Empty})
                Dim sMax As String = String.Empty
                Dim sMin As String = String.Empty
                For Each pRow As DataGridViewRow In f.SurfaceGrid.Rows
                    If CStr(pRow.Cells(0).Value) = "Maximum Elevation [m]" Then sMax = CStr(pRow.Cells(1).Value)
                    If CStr(pRow.Cells(0).Value) = "Minimum Elevation [m]" Then sMin = CStr(pRow.Cells(1).Value)
                Next
                Assert.AreEqual((100.0).ToString("f2"), sMax)
                Assert.AreEqual((50.0).ToString("f2"), sMin)
            End Using
        End Using
    End Sub
End Class
End Namespace
