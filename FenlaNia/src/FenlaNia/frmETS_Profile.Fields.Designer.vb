Namespace FenlaNia
Partial Class frmETS_Profile
    Inherits System.Windows.Forms.Form

    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToggleProfileListMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToTxtMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpdateTableMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveProfileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ProfileChart As FenlaNia.ZalsaZo.chartControl
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ZoomInButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ZoomOutButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PanButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ZoomToFullExtentButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ChartContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddFeatureToLayerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents IdentifyButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents LabelButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveLabelButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ViewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowCrosshairsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CrosshairColorMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnitsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LegendMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MarkersMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TitleMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ZoomInMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelPointsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveCurrentLayersMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SecondaryToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents SpinCounterclockwiseButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RotateCounterclockwiseButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SpinClockwiseButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RotateClockwiseButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents StopSpinButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintCurrentViewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProfileTreeList As BrightIdeasSoftware.TreeListView
    Friend WithEvents ProfileColumn As BrightIdeasSoftware.OLVColumn
    Friend WithEvents AnimationToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents MoveFirstButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents MovePreviousButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PauseAnimationButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents MoveNextButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents MoveLastButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents StopAnimationButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents LoadProfileSymbologyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GridMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AxisMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents HideMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowHiddenMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProfileSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveProfileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddLabelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CleanUpAxisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditSymbologyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenProjectMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SurfaceStatisticsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveProfileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveFileButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SetActiveProfileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowCrossSectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowOnLayoutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowOverheadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SampleDistanceMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportSurfaceDataMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddLayerProfileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddSurfaceProfileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveProfileInLayerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveProfileAsNewLayerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowProfileDataMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportChartImageMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatisticsMenuItem As System.Windows.Forms.ToolStripMenuItem

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
End Class
End Namespace
