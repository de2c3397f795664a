Namespace FenlaNia
Partial Class frmETS_Profile
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETS_Profile))
        Me.MainMenu = New System.Windows.Forms.MenuStrip
        Me.FileMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToggleProfileListMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ProfileSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.UpdateTableMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveProfileMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportToTxtMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SeparatorFour2 = New System.Windows.Forms.ToolStripSeparator
        Me.PrintCurrentViewMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveCurrentLayersMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SeparatorFive2 = New System.Windows.Forms.ToolStripSeparator
        Me.LoadProfileSymbologyMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GridMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AxisMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ProfileSettingsMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.LosSettingsMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowCrosshairsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CrosshairColorMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UnitsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LegendMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MarkersMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TitleMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HideMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowHiddenMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.SaveProfileDialog = New System.Windows.Forms.SaveFileDialog
        Me.ChartContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddFeatureToLayerMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowDataPointsMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomInMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LabelPointsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PanMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.ZoomInButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomOutButton = New System.Windows.Forms.ToolStripButton
        Me.PanButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomToFullExtentButton = New System.Windows.Forms.ToolStripButton
        Me.ContextSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ZoomInFixedButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomOutFixedButton = New System.Windows.Forms.ToolStripButton
        Me.SeparatorTwo = New System.Windows.Forms.ToolStripSeparator
        Me.IdentifyButton = New System.Windows.Forms.ToolStripButton
        Me.MeasureButton = New System.Windows.Forms.ToolStripButton
        Me.MeasureTextBox = New System.Windows.Forms.ToolStripTextBox
        Me.LabelButton = New System.Windows.Forms.ToolStripButton
        Me.RemoveLabelButton = New System.Windows.Forms.ToolStripButton
        Me.ToolbarSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.StatusLabel = New System.Windows.Forms.ToolStripLabel
        Me.SecondaryToolStrip = New System.Windows.Forms.ToolStrip
        Me.RotateClockwiseButton = New System.Windows.Forms.ToolStripButton
        Me.RotateCounterclockwiseButton = New System.Windows.Forms.ToolStripButton
        Me.StopSpinButton = New System.Windows.Forms.ToolStripButton
        Me.SpinCounterclockwiseButton = New System.Windows.Forms.ToolStripButton
        Me.SpinClockwiseButton = New System.Windows.Forms.ToolStripButton
        Me.VisExtentButton = New System.Windows.Forms.ToolStripButton
        Me.AnimationToolStrip = New System.Windows.Forms.ToolStrip
        Me.MoveFirstButton = New System.Windows.Forms.ToolStripButton
        Me.MovePreviousButton = New System.Windows.Forms.ToolStripButton
        Me.PauseAnimationButton = New System.Windows.Forms.ToolStripButton
        Me.MoveNextButton = New System.Windows.Forms.ToolStripButton
        Me.MoveLastButton = New System.Windows.Forms.ToolStripButton
        Me.StopAnimationButton = New System.Windows.Forms.ToolStripButton
        Me.AniExtentButton = New System.Windows.Forms.ToolStripButton
        Me.ExportFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.ProfileTreeList = New BrightIdeasSoftware.TreeListView
        Me.ProfileColumn = New BrightIdeasSoftware.OLVColumn
        Me.SaveProfileSymbologyMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenProjectMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AddSurfaceProfileMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AddLayerProfileMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveProfileInLayerMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveProfileAsNewLayerMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowProfileDataMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportSurfaceDataMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportChartImageMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StatisticsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SurfaceStatisticsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SampleDistanceMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AddLabelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CleanUpAxisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowCrossSectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowOverheadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowOnLayoutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditSymbologyMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SetActiveProfileMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RemoveProfileMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveFileButton = New System.Windows.Forms.ToolStripButton
        Me.SaveAsButton = New System.Windows.Forms.ToolStripButton
        Me.cControl = New FenlaNia.ZalsaZo.chartControl
        Me.MainMenu.SuspendLayout()
        Me.ChartContextMenu.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.SecondaryToolStrip.SuspendLayout()
        Me.AnimationToolStrip.SuspendLayout()
        CType(Me.ProfileTreeList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Dock = System.Windows.Forms.DockStyle.None
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenuItem, Me.ExportMenuItem, Me.ViewMenuItem, Me.UnitsMenuItem})
        Me.MainMenu.Location = New System.Drawing.Point(200, 0)
        Me.MainMenu.Name = "MenuStrip1"
        Me.MainMenu.Size = New System.Drawing.Size(284, 24)
        Me.MainMenu.TabIndex = 1
        Me.MainMenu.Text = "MenuStrip1"
        '
        'FileMenuItem
        '
        Me.FileMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToggleProfileListMenuItem, Me.ProfileSeparator, Me.UpdateTableMenuItem, Me.SaveProfileMenuItem, Me.ExportToTxtMenuItem, Me.SeparatorFour2, Me.PrintCurrentViewMenuItem, Me.SaveCurrentLayersMenuItem, Me.SeparatorFive2, Me.LoadProfileSymbologyMenuItem, Me.GridMenuItem, Me.AxisMenuItem, Me.SaveProfileSymbologyMenuItem, Me.OpenProjectMenuItem, Me.AddSurfaceProfileMenuItem, Me.AddLayerProfileMenuItem, Me.SaveProfileInLayerMenuItem, Me.SaveProfileAsNewLayerMenuItem, Me.ShowProfileDataMenuItem, Me.ExportSurfaceDataMenuItem, Me.ExportChartImageMenuItem, Me.StatisticsMenuItem, Me.SurfaceStatisticsMenuItem, Me.ExitMenuItem})
        Me.FileMenuItem.Name = "FileToolStripMenuItem"
        Me.FileMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileMenuItem.Text = "File"
        '
        'ToggleProfileListMenuItem
        '
        Me.ToggleProfileListMenuItem.Name = "LoadProfileToolStripMenuItem"
        Me.ToggleProfileListMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ToggleProfileListMenuItem.Text = "Load Profile Values from file..."
        '
        'ProfileSeparator
        '
        Me.ProfileSeparator.Name = "ToolStripSeparator1"
        Me.ProfileSeparator.Size = New System.Drawing.Size(256, 6)
        '
        'UpdateTableMenuItem
        '
        Me.UpdateTableMenuItem.Name = "UpdateTableToolStripMenuItem"
        Me.UpdateTableMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.UpdateTableMenuItem.Text = "Update Table Attributes"
        '
        'SaveProfileMenuItem
        '
        Me.SaveProfileMenuItem.Name = "SaveProfileToolStripMenuItem"
        Me.SaveProfileMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SaveProfileMenuItem.Text = "Save Profile..."
        '
        'ExportToTxtMenuItem
        '
        Me.ExportToTxtMenuItem.Name = "ExportToTXTToolStripMenuItem"
        Me.ExportToTxtMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ExportToTxtMenuItem.Text = "Export Profile table to TXT..."
        '
        'SeparatorFour2
        '
        Me.SeparatorFour2.Name = "ToolStripSeparator2"
        Me.SeparatorFour2.Size = New System.Drawing.Size(256, 6)
        '
        'PrintCurrentViewMenuItem
        '
        Me.PrintCurrentViewMenuItem.Name = "PrintCurrentViewToolStripMenuItem"
        Me.PrintCurrentViewMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.PrintCurrentViewMenuItem.Text = "Print"
        '
        'SaveCurrentLayersMenuItem
        '
        Me.SaveCurrentLayersMenuItem.Name = "SaveProfileSymbologyToolStripMenuItem"
        Me.SaveCurrentLayersMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SaveCurrentLayersMenuItem.Text = "Save current layers"
        '
        'SeparatorFive2
        '
        Me.SeparatorFive2.Name = "ToolStripSeparator4"
        Me.SeparatorFive2.Size = New System.Drawing.Size(256, 6)
        '
        'LoadProfileSymbologyMenuItem
        '
        Me.LoadProfileSymbologyMenuItem.Name = "LoadProfileSymbologyToolStripMenuItem"
        Me.LoadProfileSymbologyMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.LoadProfileSymbologyMenuItem.Text = "Load profile symbology and layers to ArcMap"
        '
        'GridMenuItem
        '
        Me.GridMenuItem.Name = "GridMenuItem"
        Me.GridMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.GridMenuItem.Text = "GridMenuItem"
        '
        'AxisMenuItem
        '
        Me.AxisMenuItem.Name = "AxisMenuItem"
        Me.AxisMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.AxisMenuItem.Text = "AxisMenuItem"
        '
        'ExitMenuItem
        '
        Me.ExitMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ExitMenuItem.Text = "Exit"
        '
        'ExportMenuItem
        '
        Me.ExportMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProfileSettingsMenu, Me.LosSettingsMenu, Me.PrintMenuItem, Me.SampleDistanceMenuItem})
        Me.ExportMenuItem.Name = "ExportMenuItem"
        Me.ExportMenuItem.Size = New System.Drawing.Size(58, 20)
        Me.ExportMenuItem.Text = "ExportMenuItem"
        '
        'ProfileSettingsMenu
        '
        Me.ProfileSettingsMenu.Name = "ProfileSettingsMenu"
        Me.ProfileSettingsMenu.Size = New System.Drawing.Size(184, 22)
        Me.ProfileSettingsMenu.Text = "ProfileSettingsMenu"
        '
        'LosSettingsMenu
        '
        Me.LosSettingsMenu.Name = "LosSettingsMenu"
        Me.LosSettingsMenu.Size = New System.Drawing.Size(184, 22)
        Me.LosSettingsMenu.Text = "LosSettingsMenu"
        '
        'PrintMenuItem
        '
        Me.PrintMenuItem.Name = "PrintMenuItem"
        Me.PrintMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.PrintMenuItem.Text = "PrintMenuItem"
        '
        'ViewMenuItem
        '
        Me.ViewMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowCrosshairsMenuItem, Me.CrosshairColorMenuItem, Me.AddLabelToolStripMenuItem, Me.CleanUpAxisToolStripMenuItem, Me.ShowCrossSectionToolStripMenuItem, Me.ShowOverheadToolStripMenuItem, Me.ShowOnLayoutToolStripMenuItem})
        Me.ViewMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewMenuItem.Size = New System.Drawing.Size(42, 20)
        Me.ViewMenuItem.Text = "View"
        '
        'ShowCrosshairsMenuItem
        '
        Me.ShowCrosshairsMenuItem.Name = "ShowCrossHairsToolStripMenuItem"
        Me.ShowCrosshairsMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ShowCrosshairsMenuItem.Text = "Show Crosshairs"
        '
        'CrosshairColorMenuItem
        '
        Me.CrosshairColorMenuItem.Name = "CrosshairColorToolStripMenuItem"
        Me.CrosshairColorMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.CrosshairColorMenuItem.Text = "Crosshair Color..."
        '
        'UnitsMenuItem
        '
        Me.UnitsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LegendMenuItem, Me.MarkersMenuItem, Me.TitleMenuItem, Me.HideMenuItem, Me.ShowHiddenMenuItem})
        Me.UnitsMenuItem.Name = "UnitsMenuItem"
        Me.UnitsMenuItem.Size = New System.Drawing.Size(49, 20)
        Me.UnitsMenuItem.Text = "UnitsMenuItem"
        '
        'LegendMenuItem
        '
        Me.LegendMenuItem.Name = "LegendMenuItem"
        Me.LegendMenuItem.Size = New System.Drawing.Size(250, 22)
        Me.LegendMenuItem.Text = "LegendMenuItem"
        '
        'MarkersMenuItem
        '
        Me.MarkersMenuItem.Name = "MarkersMenuItem"
        Me.MarkersMenuItem.Size = New System.Drawing.Size(250, 22)
        Me.MarkersMenuItem.Text = "MarkersMenuItem"
        '
        'TitleMenuItem
        '
        Me.TitleMenuItem.Name = "TitleMenuItem"
        Me.TitleMenuItem.Size = New System.Drawing.Size(250, 22)
        Me.TitleMenuItem.Text = "TitleMenuItem"
        '
        'HideMenuItem
        '
        Me.HideMenuItem.Name = "HideMenuItem"
        Me.HideMenuItem.Size = New System.Drawing.Size(250, 22)
        Me.HideMenuItem.Text = "HideMenuItem"
        '
        'ShowHiddenMenuItem
        '
        Me.ShowHiddenMenuItem.Name = "ShowHiddenMenuItem"
        Me.ShowHiddenMenuItem.Size = New System.Drawing.Size(250, 22)
        Me.ShowHiddenMenuItem.Text = "ShowHiddenMenuItem"
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.Filter = "Ems or txt File (*.txt,*.ems )|*.txt;*.ems"
        '
        'SaveProfileDialog
        '
        Me.SaveProfileDialog.Filter = "Ems or txt File (*.txt,*.ems )|*.txt;*.ems"
        '
        'ChartContextMenu
        '
        Me.ChartContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddFeatureToLayerMenuItem, Me.ShowDataPointsMenu, Me.ZoomInMenuItem, Me.LabelPointsMenuItem, Me.PanMenuItem, Me.EditSymbologyMenuItem, Me.SetActiveProfileMenuItem, Me.RemoveProfileMenuItem})
        Me.ChartContextMenu.Name = "cmuDisplay"
        Me.ChartContextMenu.Size = New System.Drawing.Size(185, 114)
        '
        'AddFeatureToLayerMenuItem
        '
        Me.AddFeatureToLayerMenuItem.Name = "cmuAddFeatureToLayer"
        Me.AddFeatureToLayerMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.AddFeatureToLayerMenuItem.Text = "Add Feature to Layer"
        '
        'ShowDataPointsMenu
        '
        Me.ShowDataPointsMenu.CheckOnClick = True
        Me.ShowDataPointsMenu.Name = "ToolStripMenuItem1"
        Me.ShowDataPointsMenu.Size = New System.Drawing.Size(184, 22)
        Me.ShowDataPointsMenu.Text = "Toggle Edit Attributes"
        '
        'ZoomInMenuItem
        '
        Me.ZoomInMenuItem.Name = "cmuZoomIn"
        Me.ZoomInMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.ZoomInMenuItem.Text = "Zoom In"
        '
        'LabelPointsMenuItem
        '
        Me.LabelPointsMenuItem.Checked = True
        Me.LabelPointsMenuItem.CheckOnClick = True
        Me.LabelPointsMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.LabelPointsMenuItem.Name = "cmuZoomOut"
        Me.LabelPointsMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.LabelPointsMenuItem.Text = "Zoom Out"
        '
        'PanMenuItem
        '
        Me.PanMenuItem.Name = "cmuPan"
        Me.PanMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.PanMenuItem.Text = "Pan"
        '
        'MainToolStrip
        '
        Me.MainToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZoomInButton, Me.ZoomOutButton, Me.PanButton, Me.ZoomToFullExtentButton, Me.ContextSeparator, Me.ZoomInFixedButton, Me.ZoomOutFixedButton, Me.SeparatorTwo, Me.IdentifyButton, Me.MeasureButton, Me.MeasureTextBox, Me.LabelButton, Me.RemoveLabelButton, Me.ToolbarSeparator, Me.StatusLabel, Me.SaveFileButton, Me.SaveAsButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(392, 0)
        Me.MainToolStrip.Name = "ToolStripMain_blended"
        Me.MainToolStrip.Size = New System.Drawing.Size(350, 25)
        Me.MainToolStrip.TabIndex = 18
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'ZoomInButton
        '
        Me.ZoomInButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomInButton.Image = Global.RasterTools.ImageResources.ZoomInTool_B_16
        Me.ZoomInButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomInButton.Name = "btnZoomIn"
        Me.ZoomInButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomInButton.Text = "Zoom In"
        '
        'ZoomOutButton
        '
        Me.ZoomOutButton.CheckOnClick = True
        Me.ZoomOutButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomOutButton.Image = Global.RasterTools.ImageResources.ZoomOutTool_B_16
        Me.ZoomOutButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomOutButton.Name = "btnZoomOut"
        Me.ZoomOutButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomOutButton.Text = "Zoom Out"
        '
        'PanButton
        '
        Me.PanButton.CheckOnClick = True
        Me.PanButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PanButton.Image = Global.RasterTools.ImageResources.PanTool16
        Me.PanButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PanButton.Name = "btnPan"
        Me.PanButton.Size = New System.Drawing.Size(23, 22)
        Me.PanButton.Text = "Pan"
        '
        'ZoomToFullExtentButton
        '
        Me.ZoomToFullExtentButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomToFullExtentButton.Image = Global.RasterTools.ImageResources.ZoomFullExtent16
        Me.ZoomToFullExtentButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomToFullExtentButton.Name = "btnZoomToFullExtent"
        Me.ZoomToFullExtentButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomToFullExtentButton.Text = "Zoom to Full Extent"
        '
        'ContextSeparator
        '
        Me.ContextSeparator.Name = "ToolStripSeparator6"
        Me.ContextSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ZoomInFixedButton
        '
        Me.ZoomInFixedButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomInFixedButton.Image = Global.RasterTools.ImageResources.ZoomFixedZoomIn_B_16
        Me.ZoomInFixedButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomInFixedButton.Name = "btnFixedZoomIn"
        Me.ZoomInFixedButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomInFixedButton.Text = "Fixed Zoom In"
        Me.ZoomInFixedButton.ToolTipText = "Fixed Zoom In"
        '
        'ZoomOutFixedButton
        '
        Me.ZoomOutFixedButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomOutFixedButton.Image = Global.RasterTools.ImageResources.ZoomFixedZoomOut_B_16
        Me.ZoomOutFixedButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomOutFixedButton.Name = "btnFixedZoomOut"
        Me.ZoomOutFixedButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomOutFixedButton.Text = "Fixed Zoom out"
        '
        'SeparatorTwo
        '
        Me.SeparatorTwo.Name = "ToolStripSeparator9"
        Me.SeparatorTwo.Size = New System.Drawing.Size(6, 25)
        '
        'IdentifyButton
        '
        Me.IdentifyButton.CheckOnClick = True
        Me.IdentifyButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.IdentifyButton.Image = Global.RasterTools.ImageResources.IdentifyTool16
        Me.IdentifyButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.IdentifyButton.Name = "btnIdentify"
        Me.IdentifyButton.Size = New System.Drawing.Size(23, 22)
        Me.IdentifyButton.Text = "Identify"
        '
        'MeasureButton
        '
        Me.MeasureButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MeasureButton.Image = Global.RasterTools.ImageResources.MeasureTool16
        Me.MeasureButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MeasureButton.Name = "btnMeasure"
        Me.MeasureButton.Size = New System.Drawing.Size(23, 22)
        Me.MeasureButton.Text = "Measure"
        '
        'MeasureTextBox
        '
        Me.MeasureTextBox.Name = "tbxMeasureResults"
        Me.MeasureTextBox.Size = New System.Drawing.Size(60, 25)
        Me.MeasureTextBox.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.MeasureTextBox.Visible = False
        '
        'LabelButton
        '
        Me.LabelButton.CheckOnClick = True
        Me.LabelButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LabelButton.Image = Global.RasterTools.ImageResources.LabelPoint
        Me.LabelButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LabelButton.Name = "btnLabel"
        Me.LabelButton.Size = New System.Drawing.Size(23, 22)
        Me.LabelButton.Text = "Label"
        '
        'RemoveLabelButton
        '
        Me.RemoveLabelButton.CheckOnClick = True
        Me.RemoveLabelButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RemoveLabelButton.Image = Global.RasterTools.ImageResources.RemoveLabel
        Me.RemoveLabelButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveLabelButton.Name = "btnRemoveLabel"
        Me.RemoveLabelButton.Size = New System.Drawing.Size(23, 22)
        Me.RemoveLabelButton.Text = "Remove Label"
        '
        'ToolbarSeparator
        '
        Me.ToolbarSeparator.Name = "ToolStripSeparator13"
        Me.ToolbarSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = False
        Me.StatusLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.StatusLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StatusLabel.Name = "lblExaggeration"
        Me.StatusLabel.Size = New System.Drawing.Size(90, 22)
        Me.StatusLabel.Text = "Exaggeration"
        '
        'SecondaryToolStrip
        '
        Me.SecondaryToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.SecondaryToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RotateClockwiseButton, Me.RotateCounterclockwiseButton, Me.StopSpinButton, Me.SpinCounterclockwiseButton, Me.SpinClockwiseButton, Me.VisExtentButton})
        Me.SecondaryToolStrip.Location = New System.Drawing.Point(742, 0)
        Me.SecondaryToolStrip.Name = "ToolStripMain_3D"
        Me.SecondaryToolStrip.Size = New System.Drawing.Size(150, 25)
        Me.SecondaryToolStrip.TabIndex = 19
        Me.SecondaryToolStrip.Text = "ToolStrip1"
        '
        'RotateClockwiseButton
        '
        Me.RotateClockwiseButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RotateClockwiseButton.Image = Global.RasterTools.ImageResources.RotB360
        Me.RotateClockwiseButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RotateClockwiseButton.Name = "btnRotateCW"
        Me.RotateClockwiseButton.Size = New System.Drawing.Size(23, 22)
        Me.RotateClockwiseButton.Text = "Rotate clockwise"
        '
        'RotateCounterclockwiseButton
        '
        Me.RotateCounterclockwiseButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RotateCounterclockwiseButton.Image = CType(resources.GetObject("btnRotateCCW.Image"), System.Drawing.Image)
        Me.RotateCounterclockwiseButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RotateCounterclockwiseButton.Name = "btnRotateCCW"
        Me.RotateCounterclockwiseButton.Size = New System.Drawing.Size(23, 22)
        Me.RotateCounterclockwiseButton.Text = "Rotate counterclockwise"
        '
        'StopSpinButton
        '
        Me.StopSpinButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.StopSpinButton.Image = Global.RasterTools.ImageResources.imgPause
        Me.StopSpinButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StopSpinButton.Name = "btnTiltForward"
        Me.StopSpinButton.Size = New System.Drawing.Size(23, 22)
        Me.StopSpinButton.Text = "Pause"
        '
        'SpinCounterclockwiseButton
        '
        Me.SpinCounterclockwiseButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SpinCounterclockwiseButton.Image = CType(resources.GetObject("btnTiltBack.Image"), System.Drawing.Image)
        Me.SpinCounterclockwiseButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SpinCounterclockwiseButton.Name = "btnTiltBack"
        Me.SpinCounterclockwiseButton.Size = New System.Drawing.Size(23, 22)
        Me.SpinCounterclockwiseButton.Text = "Tilt back"
        '
        'SpinClockwiseButton
        '
        Me.SpinClockwiseButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SpinClockwiseButton.Image = Global.RasterTools.ImageResources.RotF360
        Me.SpinClockwiseButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SpinClockwiseButton.Name = "btnRotateFixedCW"
        Me.SpinClockwiseButton.Size = New System.Drawing.Size(23, 22)
        Me.SpinClockwiseButton.Text = "Rotate fixed clockwise"
        '
        'VisExtentButton
        '
        Me.VisExtentButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.VisExtentButton.Image = Global.RasterTools.ImageResources.RecalcExtent
        Me.VisExtentButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.VisExtentButton.Name = "btnSun"
        Me.VisExtentButton.Size = New System.Drawing.Size(23, 22)
        Me.VisExtentButton.Text = "Recalculate Full Extent"
        '
        'AnimationToolStrip
        '
        Me.AnimationToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.AnimationToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MoveFirstButton, Me.MovePreviousButton, Me.PauseAnimationButton, Me.MoveNextButton, Me.MoveLastButton, Me.StopAnimationButton, Me.AniExtentButton})
        Me.AnimationToolStrip.Location = New System.Drawing.Point(770, 0)
        Me.AnimationToolStrip.Name = "ToolStripMovie"
        Me.AnimationToolStrip.Size = New System.Drawing.Size(173, 25)
        Me.AnimationToolStrip.TabIndex = 22
        Me.AnimationToolStrip.Text = "ToolStrip1"
        '
        'MoveFirstButton
        '
        Me.MoveFirstButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MoveFirstButton.Image = Global.RasterTools.ImageResources.imgMoveFirst
        Me.MoveFirstButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MoveFirstButton.Name = "btnMoveFirst"
        Me.MoveFirstButton.Size = New System.Drawing.Size(23, 22)
        Me.MoveFirstButton.Text = "Move first"
        '
        'MovePreviousButton
        '
        Me.MovePreviousButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MovePreviousButton.Image = Global.RasterTools.ImageResources.imgMovePrevious
        Me.MovePreviousButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MovePreviousButton.Name = "btnMovePrevious"
        Me.MovePreviousButton.Size = New System.Drawing.Size(23, 22)
        Me.MovePreviousButton.Text = "Move previous"
        '
        'PauseAnimationButton
        '
        Me.PauseAnimationButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PauseAnimationButton.Image = Global.RasterTools.ImageResources.imgPause
        Me.PauseAnimationButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PauseAnimationButton.Name = "btnPause"
        Me.PauseAnimationButton.Size = New System.Drawing.Size(23, 22)
        Me.PauseAnimationButton.Text = "Pause"
        '
        'MoveNextButton
        '
        Me.MoveNextButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MoveNextButton.Image = Global.RasterTools.ImageResources.imgMoveNext
        Me.MoveNextButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MoveNextButton.Name = "btnMoveNext"
        Me.MoveNextButton.Size = New System.Drawing.Size(23, 22)
        Me.MoveNextButton.Text = "Move next"
        '
        'MoveLastButton
        '
        Me.MoveLastButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MoveLastButton.Image = Global.RasterTools.ImageResources.imgMoveLast
        Me.MoveLastButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MoveLastButton.Name = "btnMoveLast"
        Me.MoveLastButton.Size = New System.Drawing.Size(23, 22)
        Me.MoveLastButton.Text = "Move last"
        '
        'StopAnimationButton
        '
        Me.StopAnimationButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.StopAnimationButton.Image = Global.RasterTools.ImageResources.imgStop
        Me.StopAnimationButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StopAnimationButton.Name = "btnStop"
        Me.StopAnimationButton.Size = New System.Drawing.Size(23, 22)
        Me.StopAnimationButton.Text = "ToolStripButton1"
        '
        'AniExtentButton
        '
        Me.AniExtentButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AniExtentButton.Image = Global.RasterTools.ImageResources.RecalcExtent
        Me.AniExtentButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AniExtentButton.Name = "btnRecalcExtent"
        Me.AniExtentButton.Size = New System.Drawing.Size(23, 22)
        Me.AniExtentButton.Text = "Recalculate Full Extent"
        '
        'ExportFileDialog
        '
        Me.ExportFileDialog.Title = "Save optional profile symbology and map layers file (.lyr)"
        '
        'ProfileTreeList
        '
        Me.ProfileTreeList.AllColumns.Add(Me.ProfileColumn)
        Me.ProfileTreeList.CheckBoxes = True
        Me.ProfileTreeList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ProfileColumn})
        Me.ProfileTreeList.Dock = System.Windows.Forms.DockStyle.Left
        Me.ProfileTreeList.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProfileTreeList.FullRowSelect = True
        Me.ProfileTreeList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ProfileTreeList.Location = New System.Drawing.Point(0, 0)
        Me.ProfileTreeList.MultiSelect = False
        Me.ProfileTreeList.Name = "trlvLayers"
        Me.ProfileTreeList.OwnerDraw = True
        Me.ProfileTreeList.RowHeight = 25
        Me.ProfileTreeList.SelectColumnsOnRightClick = False
        Me.ProfileTreeList.ShowGroups = False
        Me.ProfileTreeList.ShowImagesOnSubItems = True
        Me.ProfileTreeList.ShowItemToolTips = True
        Me.ProfileTreeList.ShowSortIndicators = False
        Me.ProfileTreeList.Size = New System.Drawing.Size(200, 517)
        Me.ProfileTreeList.TabIndex = 20
        Me.ProfileTreeList.TriStateCheckBoxes = True
        Me.ProfileTreeList.UseCompatibleStateImageBehavior = False
        Me.ProfileTreeList.UseTranslucentSelection = True
        Me.ProfileTreeList.View = System.Windows.Forms.View.Details
        Me.ProfileTreeList.VirtualMode = True
        '
        'ProfileColumn
        '
        Me.ProfileColumn.AspectName = "obj.Text"
        Me.ProfileColumn.FillsFreeSpace = True
        Me.ProfileColumn.IsEditable = False
        Me.ProfileColumn.MaximumWidth = 196
        Me.ProfileColumn.MinimumWidth = 196
        Me.ProfileColumn.Text = "Name"
        Me.ProfileColumn.Width = 196
        '
        'SaveProfileSymbologyMenuItem
        '
        Me.SaveProfileSymbologyMenuItem.Name = "SaveProfileSymbology"
        Me.SaveProfileSymbologyMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SaveProfileSymbologyMenuItem.Text = "Save Profile Symbology and Layers"
        '
        'OpenProjectMenuItem
        '
        Me.OpenProjectMenuItem.Name = "OpenProjectMenuItem"
        Me.OpenProjectMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.OpenProjectMenuItem.Text = "Open Profile Project..."
        '
        'AddSurfaceProfileMenuItem
        '
        Me.AddSurfaceProfileMenuItem.Name = "gxj"
        Me.AddSurfaceProfileMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.AddSurfaceProfileMenuItem.Text = "Add Surface Profile..."
        '
        'AddLayerProfileMenuItem
        '
        Me.AddLayerProfileMenuItem.Name = "gxa"
        Me.AddLayerProfileMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.AddLayerProfileMenuItem.Text = "Add Layer Profile..."
        '
        'SaveProfileInLayerMenuItem
        '
        Me.SaveProfileInLayerMenuItem.Name = "gxt"
        Me.SaveProfileInLayerMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SaveProfileInLayerMenuItem.Text = "Save Profile in Layer..."
        '
        'SaveProfileAsNewLayerMenuItem
        '
        Me.SaveProfileAsNewLayerMenuItem.Name = "gxu"
        Me.SaveProfileAsNewLayerMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SaveProfileAsNewLayerMenuItem.Text = "Save Profile as New Layer..."
        '
        'ShowProfileDataMenuItem
        '
        Me.ShowProfileDataMenuItem.Name = "gxv"
        Me.ShowProfileDataMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ShowProfileDataMenuItem.Text = "Show Profile Data..."
        '
        'ExportSurfaceDataMenuItem
        '
        Me.ExportSurfaceDataMenuItem.Name = "gwr"
        Me.ExportSurfaceDataMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ExportSurfaceDataMenuItem.Text = "Export Surface Data..."
        '
        'ExportChartImageMenuItem
        '
        Me.ExportChartImageMenuItem.Name = "gxw"
        Me.ExportChartImageMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ExportChartImageMenuItem.Text = "Export Chart Image..."
        '
        'StatisticsMenuItem
        '
        Me.StatisticsMenuItem.Name = "gyo"
        Me.StatisticsMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.StatisticsMenuItem.Text = "Statistics..."
        '
        'SurfaceStatisticsMenuItem
        '
        Me.SurfaceStatisticsMenuItem.Name = "ProfileToolStripMenuItem1"
        Me.SurfaceStatisticsMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SurfaceStatisticsMenuItem.Text = "Surface Statistics..."
        '
        'SampleDistanceMenuItem
        '
        Me.SampleDistanceMenuItem.Name = "gwa"
        Me.SampleDistanceMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SampleDistanceMenuItem.Text = "Sample Distance..."
        '
        'AddLabelToolStripMenuItem
        '
        Me.AddLabelToolStripMenuItem.Name = "AddLabelToolStripMenuItem"
        Me.AddLabelToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.AddLabelToolStripMenuItem.Text = "Add Label..."
        '
        'CleanUpAxisToolStripMenuItem
        '
        Me.CleanUpAxisToolStripMenuItem.Name = "CleanUpAxisToolStripMenuItem"
        Me.CleanUpAxisToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.CleanUpAxisToolStripMenuItem.Text = "Clean Up Axis"
        '
        'ShowCrossSectionToolStripMenuItem
        '
        Me.ShowCrossSectionToolStripMenuItem.Name = "ShowCrossSectionToolStripMenuItem"
        Me.ShowCrossSectionToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ShowCrossSectionToolStripMenuItem.Text = "Cross Section..."
        '
        'ShowOverheadToolStripMenuItem
        '
        Me.ShowOverheadToolStripMenuItem.Name = "ShowOverheadToolStripMenuItem"
        Me.ShowOverheadToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ShowOverheadToolStripMenuItem.Text = "Show Profile on Map..."
        '
        'ShowOnLayoutToolStripMenuItem
        '
        Me.ShowOnLayoutToolStripMenuItem.Name = "ShowOnLayoutToolStripMenuItem"
        Me.ShowOnLayoutToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.ShowOnLayoutToolStripMenuItem.Text = "Show Profile on Layout..."
        '
        'EditSymbologyMenuItem
        '
        Me.EditSymbologyMenuItem.Name = "EditSymbologyMenuItem"
        Me.EditSymbologyMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.EditSymbologyMenuItem.Text = "Symbology..."
        '
        'SetActiveProfileMenuItem
        '
        Me.SetActiveProfileMenuItem.Name = "SetActiveProfileMenuItem"
        Me.SetActiveProfileMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SetActiveProfileMenuItem.Text = "Set Active Profile"
        '
        'RemoveProfileMenuItem
        '
        Me.RemoveProfileMenuItem.Name = "RemoveProfileMenuItem"
        Me.RemoveProfileMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.RemoveProfileMenuItem.Text = "Remove Profile"
        '
        'SaveFileButton
        '
        Me.SaveFileButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SaveFileButton.Name = "SaveFileButton"
        Me.SaveFileButton.Size = New System.Drawing.Size(50, 22)
        Me.SaveFileButton.Text = "Save"
        '
        'SaveAsButton
        '
        Me.SaveAsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SaveAsButton.Name = "SaveAsButton"
        Me.SaveAsButton.Size = New System.Drawing.Size(50, 22)
        Me.SaveAsButton.Text = "Save As"
        '
        'cControl
        '
        Me.cControl.Location = New System.Drawing.Point(200, 25)
        Me.cControl.Name = "cControl"
        Me.cControl.Size = New System.Drawing.Size(850, 492)
        Me.cControl.TabIndex = 23
        '
        'frmETS_Profile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.ClientSize = New System.Drawing.Size(1050, 517)
        Me.Controls.Add(Me.cControl)
        Me.Controls.Add(Me.ProfileTreeList)
        Me.Controls.Add(Me.MainMenu)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.SecondaryToolStrip)
        Me.Controls.Add(Me.AnimationToolStrip)
        Me.Name = "frmETS_Profile"
        Me.Text = "Enhanced Terrain Surface Profile"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.ChartContextMenu.ResumeLayout(False)
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.SecondaryToolStrip.ResumeLayout(False)
        Me.SecondaryToolStrip.PerformLayout()
        Me.AnimationToolStrip.ResumeLayout(False)
        Me.AnimationToolStrip.PerformLayout()
        CType(Me.ProfileTreeList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
