' A launcher window that finds the wizard forms in its own assembly by reflection, sorts them into
' categories by words in their type names, and lists one category at a time in a grid from which a
' wizard opens modally. The constructor builds the category map, then restores the active
' category, window bounds and help-panel state from AppSettingsModule.Settings. OnDeactivate
' writes those values back. handleBtns must run before fillWizardsGrid, because it sets
' activeCategory from the button's name. activeRow links grid clicks to GoButton_Click.
Imports ESRI.ArcGIS.Framework
Imports System.Runtime.InteropServices.Marshal

Namespace RasterTools
Friend Class WizardLauncherForm
    Private isSA As Boolean
    ''' <summary>
    ''' Zero-based grid row of the chosen wizard; -1 means none is chosen, and GoButton_Click then
    ''' does nothing.
    ''' </summary>
    Private activeRow As Integer = -1
    ''' <summary>
    ''' Application directory joined with a resource string; field initializers run before the
    ''' constructor, which builds the help page address from this value.
    ''' </summary>
    Private iniFile As String = MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
    Private wizardCategories As New Dictionary(Of String, String)
    Dim helpDisplay As Boolean
    ''' <summary>
    ''' One-based position in CategoryButtons, not a zero-based index.
    ''' </summary>
    Dim activeIndex As Integer = 1
    Dim activeCategory As String = EmbeddedResources.GetString(3047)
    Dim buttonImageIdle As Image = ImageResources.btn15
    Dim buttonImageActive As Image = ImageResources.btn25
    Dim buttonImageWhite As Image = ImageResources.btnGrey

    Dim ToolTip1 As New ToolTip

    Dim wizIconHeight As Integer = 100
    Dim wizIconWidth As Integer = 100

    Public Sub New()
        Try
            System.Windows.Forms.Application.VisualStyleState = VisualStyles.VisualStyleState.NonClientAreaEnabled
            System.Windows.Forms.Application.DoEvents()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
            myLoadWizards()

            helpDisplay = AppSettingsModule.Settings.helpDisplay
            If helpDisplay Then
                Me.ExpandButton.Image = ImageResources.arrows_close
                ToolTip1.SetToolTip(Me.ExpandButton, EmbeddedResources.GetString(166276))
            Else
                Me.ExpandButton.Image = ImageResources.arrows_open
                ToolTip1.SetToolTip(Me.ExpandButton, EmbeddedResources.GetString(166257))
            End If

            ToolTip1.SetToolTip(Me.AboutButton, EmbeddedResources.GetString(282))
            ToolTip1.SetToolTip(Me.SettingsButton, EmbeddedResources.GetString(166369))
            ToolTip1.SetToolTip(Me.LogButton, EmbeddedResources.GetString(166410))

            If Not ProductConstants.IsLicenseChecked Then
                Me.RequestButton.Text = EmbeddedResources.GetString(166524)
                Me.RegisterButton.Text = EmbeddedResources.GetString(1368)
                ToolTip1.SetToolTip(Me.RequestButton, EmbeddedResources.GetString(166547))
                ToolTip1.SetToolTip(Me.RegisterButton, EmbeddedResources.GetString(166588))
            Else
                Me.RequestButton.Text = EmbeddedResources.GetString(166443)
                Me.RegisterButton.Text = EmbeddedResources.GetString(166458)
                ToolTip1.SetToolTip(RequestButton, EmbeddedResources.GetString(166473))
                ToolTip1.SetToolTip(RegisterButton, EmbeddedResources.GetString(1337))
            End If

            Dim Status As String = String.Empty
            Dim Wizard As String = String.Empty
            isSA = LookupTables2.IsSpatialAnalyst()


            ' Restores the last category only when a positive index was saved; otherwise the grid
            ' stays empty until a category button is clicked.
            If AppSettingsModule.Settings.activeIndex > 0 Then
                activeIndex = AppSettingsModule.Settings.activeIndex
                If AppSettingsModule.Settings.activeCategory <> String.Empty Then
                    activeCategory = AppSettingsModule.Settings.activeCategory
                End If
                ' handleBtns overwrites the saved activeCategory whenever the index is 1 to 10.
                ' For example, a saved index of 4 picks HydrologyButton and the category
                ' "Hydrology"; an index of 11 makes handleBtns exit, so the saved category stays.
                handleBtns(activeIndex)
                activeRow = -1
                fillWizardsGrid(activeCategory)
                WizardsGrid.Dock = DockStyle.Fill
                WizardsGrid.BringToFront()
                WizardsGrid.Refresh()
                ' Clears the grid's automatic first-row selection so that no wizard looks chosen
                ' while activeRow is -1.
                If WizardsGrid.SelectedRows.Count > 0 Then
                    WizardsGrid.SelectedRows(0).Selected = False
                End If
                WizardsGrid.Refresh()
                activeRow = -1
            End If
            Dim strFile As String = EmbeddedResources.GetString(158080) & iniFile & EmbeddedResources.GetString(166621)
            HelpBrowser.Navigate(strFile)

            Me.Left = AppSettingsModule.Settings.wizLeft
            Me.Top = AppSettingsModule.Settings.wizTop
            Me.Height = AppSettingsModule.Settings.wizHeight
            ' The saved width is used only when the help panel shows; otherwise the window is held
            ' at 215 pixels wide, between 450 and 1500 high, leaving only the button column.
            If helpDisplay Then
                Me.Width = AppSettingsModule.Settings.wizWidth
            Else
                ' Set your window's MinimumSize to the size of your toolbar:
                Me.MaximumSize = New System.Drawing.Size(215, 1500)
                Me.MinimumSize = New System.Drawing.Size(215, 450)
                Me.Width = 215

                Me.ExpandButton.Image = ImageResources.arrows_open

                ' Refresh with arrow points right
                ToolTip1.RemoveAll()
                ToolTip1.SetToolTip(Me.ExpandButton, EmbeddedResources.GetString(166257))
            End If

        Catch ex As Exception
            ' Any failure during setup is reported, and the form opens with whatever was set
            ' before it.
            MsgBox(Err.Description)
        End Try

    End Sub
    ''' <summary>
    ''' Runs each time the window loses activation, not only on close, so settings are saved
    ''' repeatedly.
    ''' </summary>
    Protected Overrides Sub OnDeactivate(ByVal e As System.EventArgs)
        MyBase.OnDeactivate(e)
        AppSettingsModule.Settings.wizLeft = Me.Left
        AppSettingsModule.Settings.wizTop = Me.Top
        AppSettingsModule.Settings.wizWidth = Me.Width
        AppSettingsModule.Settings.wizHeight = Me.Height
        AppSettingsModule.Settings.activeIndex = activeIndex
        AppSettingsModule.Settings.activeCategory = activeCategory
        AppSettingsModule.Settings.helpDisplay = helpDisplay

        AppSettingsModule.Settings.Save()
    End Sub

    ' Category buttons in the order of their index (1 to 10) and the category each one shows.
    Private ReadOnly Property CategoryButtons() As Button()
        Get
            ' The array order defines the index: SurfaceButton is 1 and ConvertButton is 10. A new
            ' array is built on each call.
            Return New Button() {SurfaceButton, GeoprocButton, StatisticsButton, HydrologyButton, RasterMathButton, MiscButton, PointsButton, PolylinesButton, PolygonsButton, ConvertButton}
        End Get
    End Property

    ' Words of a wizard's name and the category it goes under; the first match counts, else Misc.
    Private Shared ReadOnly CategoryWords As String(,) = {{"Flow", "Hydrology"}, {"Stream", "Hydrology"}, {"Watershed", "Hydrology"}, {"Fill", "Hydrology"},
        {"Snap", "Hydrology"}, {"Outlet", "Hydrology"}, {"Stat", "Statistics"}, {"Density", "Statistics"}, {"RasterCalc", "RasterMath"},
        {"Invert", "RasterMath"}, {"Smooth", "RasterMath"}, {"MultiplyOffset", "RasterMath"}, {"Clip", "Geoproc"}, {"Clean", "Geoproc"},
        {"Distance", "Geoproc"}, {"Multipatch", "Polygons"}, {"VolumeForPolygons", "Polygons"}, {"FeaturesTo3D", "Points"},
        {"To", "Convert"}, {"Contour", "Surface"}, {"TIN", "Surface"}, {"Volume", "Surface"}}

    ''' <summary>
    ''' The wizards are the add-in's frmETG_ forms that open on their own, keyed by the rest of
    ''' their name with their category.
    ''' </summary>
    Private Sub myLoadWizards()
        wizardCategories.Clear()
        For Each pType As Type In GetType(WizardLauncherForm).Assembly.GetTypes()
            ' Keeps only Form types whose names start with frmETG_ and that have a public
            ' parameterless constructor, because GoButton_Click creates them with
            ' Activator.CreateInstance.
            If Not pType.Name.StartsWith("frmETG_") OrElse Not GetType(Form).IsAssignableFrom(pType) OrElse pType.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
            ' Seven is the length of "frmETG_", so "frmETG_FlowDir" is keyed as "FlowDir".
            Dim sName As String = pType.Name.Substring(7)
            Dim sCategory As String = "Misc"
            ' Rows are tested in table order and the first match wins. Because "VolumeForPolygons"
            ' comes before "Volume", such names go to Polygons. A name such as "TINToRaster" goes
            ' to Convert, because "To" is checked before "TIN". Matching is case-sensitive.
            For i As Integer = 0 To CategoryWords.GetLength(0) - 1
                If sName.Contains(CategoryWords(i, 0)) Then
                    sCategory = CategoryWords(i, 1)
                    Exit For
                End If
            Next
            ' Indexer assignment, so a repeated name replaces the earlier category instead of
            ' throwing.
            wizardCategories(sName) = sCategory
        Next
    End Sub

    ''' <summary>
    ''' Marks the category button of index (1 to 10) as the active one and makes its category the
    ''' active category.
    ''' </summary>
    Private Sub handleBtns(ByVal iIndex As Integer)
        Dim arrButtons As Button() = CategoryButtons()
        ' An index outside 1 to 10, such as 0 when the sender is not a category button, leaves the
        ' buttons and category unchanged.
        If iIndex < 1 OrElse iIndex > arrButtons.Length Then Exit Sub
        For i As Integer = 0 To arrButtons.Length - 1
            If i = iIndex - 1 Then
                arrButtons(i).BackgroundImage = buttonImageActive
            Else
                arrButtons(i).BackgroundImage = buttonImageIdle
            End If
        Next
        activeIndex = iIndex
        ' "HydrologyButton" becomes "Hydrology". The result must equal the category strings in
        ' CategoryWords, or the grid shows nothing.
        activeCategory = arrButtons(iIndex - 1).Name.Replace("Button", String.Empty)
    End Sub

    ' Fills the grid with the wizards of the category, by name.
    Private Sub fillWizardsGrid(ByVal sCategory As String)
        Dim lstNames As New List(Of String)
        ' Old rows are removed first, so the grid holds only this category, sorted by name.
        WizardsGrid.Rows.Clear()
        For Each pWizard As KeyValuePair(Of String, String) In wizardCategories
            If pWizard.Value = sCategory Then lstNames.Add(pWizard.Key)
        Next
        lstNames.Sort()
        For Each sName As String In lstNames
            ' Three cells: a background image, the name and the Run image. GoButton_Click reads
            ' the name back from cell 1.
            WizardsGrid.Rows.Add(buttonImageWhite, sName, ImageResources.Run)
        Next
    End Sub

    ' A category button lists its wizards, with none chosen.
    Private Sub CategoryButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SurfaceButton.Click, GeoprocButton.Click,
            StatisticsButton.Click, HydrologyButton.Click, RasterMathButton.Click, MiscButton.Click, PointsButton.Click,
            PolylinesButton.Click, PolygonsButton.Click, ConvertButton.Click
        ' IndexOf gives a zero-based position; adding 1 turns it into the one-based index that
        ' handleBtns expects.
        handleBtns(Array.IndexOf(CategoryButtons(), sender) + 1)
        ' Row numbers belonged to the previous list, so the choice is cleared before refilling.
        activeRow = -1
        fillWizardsGrid(activeCategory)
    End Sub

    ' A click on a row chooses its wizard; a click on its Run cell also opens it.
    Private Sub WizardsGrid_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles WizardsGrid.CellClick
        ' Header clicks report row -1 and are ignored.
        If e.RowIndex < 0 Then Exit Sub
        activeRow = e.RowIndex
        ' Routes through GoButton_Click, so the Run cell and the Go button open wizards the same
        ' way.
        If e.ColumnIndex = WizardRunColumn.Index Then GoButton.PerformClick()
    End Sub

    ' Opens the chosen wizard, which runs its step itself.
    Private Sub GoButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GoButton.Click
        If activeRow < 0 Then Exit Sub
        ' Rebuilds the full type name from a fixed namespace prefix and the name in cell 1; only
        ' wizard types in that namespace resolve.
        Dim pType As Type = GetType(WizardLauncherForm).Assembly.GetType("FenlaNia.frmETG_" & CStr(WizardsGrid.Rows(activeRow).Cells(1).Value))
        Dim pWizard As Form = CType(Activator.CreateInstance(pType), Form)
        ' Blocks until the wizard closes.
        Dim dlgResult As DialogResult = pWizard.ShowDialog()
        ' Forms shown with ShowDialog are not disposed when they close, so the wizard is disposed
        ' here.
        pWizard.Dispose()
    End Sub
End Class
End Namespace
Namespace RasterTools
Partial Friend Module ModuleFlags2
    ''' <summary>
    ''' Dim at module level makes the field private to the module.
    ''' </summary>
    Dim popOutBrowserOpened As Boolean = False

End Module
End Namespace
