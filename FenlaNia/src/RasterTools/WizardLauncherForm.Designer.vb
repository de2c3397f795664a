Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardLauncherForm
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents RequestButton As System.Windows.Forms.Button
    Friend WithEvents ImageColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents LogButton As System.Windows.Forms.Button
    Friend WithEvents HelpBrowser As System.Windows.Forms.WebBrowser
    Public WithEvents LogoPicture As System.Windows.Forms.PictureBox
    Friend WithEvents WizardsPanel As System.Windows.Forms.Panel
    Friend WithEvents PointsButton As System.Windows.Forms.Button
    Friend WithEvents ConvertButton As System.Windows.Forms.Button
    Friend WithEvents PolygonsButton As System.Windows.Forms.Button
    Friend WithEvents PolylinesButton As System.Windows.Forms.Button
    Friend WithEvents WizardsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents GoGroup As System.Windows.Forms.GroupBox
    Friend WithEvents GoButton As System.Windows.Forms.Button
    Friend WithEvents HelpGroup As System.Windows.Forms.GroupBox
    Friend WithEvents AboutButton As System.Windows.Forms.Button
    Friend WithEvents RegisterButton As System.Windows.Forms.Button
    Friend WithEvents HelpPanel As System.Windows.Forms.Panel
    Friend WithEvents MiscButton As System.Windows.Forms.Button
    Friend WithEvents RasterMathButton As System.Windows.Forms.Button
    Friend WithEvents HydrologyButton As System.Windows.Forms.Button
    Friend WithEvents StatisticsButton As System.Windows.Forms.Button
    Friend WithEvents GeoprocButton As System.Windows.Forms.Button
    Friend WithEvents SurfaceButton As System.Windows.Forms.Button
    Friend WithEvents WizardNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents WizardRunColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents ExpandButton As System.Windows.Forms.Button
    Friend WithEvents SettingsButton As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LogoPicture = New System.Windows.Forms.PictureBox
        Me.WizardsPanel = New System.Windows.Forms.Panel
        Me.SurfaceButton = New System.Windows.Forms.Button
        Me.GeoprocButton = New System.Windows.Forms.Button
        Me.StatisticsButton = New System.Windows.Forms.Button
        Me.HydrologyButton = New System.Windows.Forms.Button
        Me.RasterMathButton = New System.Windows.Forms.Button
        Me.MiscButton = New System.Windows.Forms.Button
        Me.PointsButton = New System.Windows.Forms.Button
        Me.PolylinesButton = New System.Windows.Forms.Button
        Me.PolygonsButton = New System.Windows.Forms.Button
        Me.ConvertButton = New System.Windows.Forms.Button
        Me.WizardsGrid = New System.Windows.Forms.DataGridView
        Me.ImageColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.WizardNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.WizardRunColumn = New System.Windows.Forms.DataGridViewImageColumn
        Me.GoGroup = New System.Windows.Forms.GroupBox
        Me.GoButton = New System.Windows.Forms.Button
        Me.HelpGroup = New System.Windows.Forms.GroupBox
        Me.RequestButton = New System.Windows.Forms.Button
        Me.RegisterButton = New System.Windows.Forms.Button
        Me.AboutButton = New System.Windows.Forms.Button
        Me.SettingsButton = New System.Windows.Forms.Button
        Me.LogButton = New System.Windows.Forms.Button
        Me.ExpandButton = New System.Windows.Forms.Button
        Me.HelpPanel = New System.Windows.Forms.Panel
        Me.HelpBrowser = New System.Windows.Forms.WebBrowser
        Me.WizardsPanel.SuspendLayout()
        Me.GoGroup.SuspendLayout()
        Me.HelpGroup.SuspendLayout()
        Me.HelpPanel.SuspendLayout()
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WizardsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LogoPicture
        '
        Me.LogoPicture.Image = Global.RasterTools.ImageResources.ETST_200x200_color3
        Me.LogoPicture.Location = New System.Drawing.Point(0, 0)
        Me.LogoPicture.Name = "LogoPicture"
        Me.LogoPicture.Size = New System.Drawing.Size(200, 60)
        Me.LogoPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LogoPicture.TabStop = False
        '
        'WizardsPanel
        '
        Me.WizardsPanel.Controls.Add(Me.SurfaceButton)
        Me.WizardsPanel.Controls.Add(Me.GeoprocButton)
        Me.WizardsPanel.Controls.Add(Me.StatisticsButton)
        Me.WizardsPanel.Controls.Add(Me.HydrologyButton)
        Me.WizardsPanel.Controls.Add(Me.RasterMathButton)
        Me.WizardsPanel.Controls.Add(Me.MiscButton)
        Me.WizardsPanel.Controls.Add(Me.PointsButton)
        Me.WizardsPanel.Controls.Add(Me.PolylinesButton)
        Me.WizardsPanel.Controls.Add(Me.PolygonsButton)
        Me.WizardsPanel.Controls.Add(Me.ConvertButton)
        Me.WizardsPanel.Controls.Add(Me.WizardsGrid)
        Me.WizardsPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WizardsPanel.Location = New System.Drawing.Point(0, 62)
        Me.WizardsPanel.Name = "WizardsPanel"
        Me.WizardsPanel.Size = New System.Drawing.Size(200, 330)
        Me.WizardsPanel.TabIndex = 0
        '
        'SurfaceButton
        '
        Me.SurfaceButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.SurfaceButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SurfaceButton.Location = New System.Drawing.Point(5, 2)
        Me.SurfaceButton.Name = "SurfaceButton"
        Me.SurfaceButton.Size = New System.Drawing.Size(190, 30)
        Me.SurfaceButton.TabIndex = 0
        Me.SurfaceButton.Text = "Surface"
        '
        'GeoprocButton
        '
        Me.GeoprocButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.GeoprocButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GeoprocButton.Location = New System.Drawing.Point(5, 34)
        Me.GeoprocButton.Name = "GeoprocButton"
        Me.GeoprocButton.Size = New System.Drawing.Size(190, 30)
        Me.GeoprocButton.TabIndex = 1
        Me.GeoprocButton.Text = "Geoprocessing"
        '
        'StatisticsButton
        '
        Me.StatisticsButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.StatisticsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.StatisticsButton.Location = New System.Drawing.Point(5, 66)
        Me.StatisticsButton.Name = "StatisticsButton"
        Me.StatisticsButton.Size = New System.Drawing.Size(190, 30)
        Me.StatisticsButton.TabIndex = 2
        Me.StatisticsButton.Text = "Statistics"
        '
        'HydrologyButton
        '
        Me.HydrologyButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HydrologyButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.HydrologyButton.Location = New System.Drawing.Point(5, 98)
        Me.HydrologyButton.Name = "HydrologyButton"
        Me.HydrologyButton.Size = New System.Drawing.Size(190, 30)
        Me.HydrologyButton.TabIndex = 3
        Me.HydrologyButton.Text = "Hydrology"
        '
        'RasterMathButton
        '
        Me.RasterMathButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RasterMathButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RasterMathButton.Location = New System.Drawing.Point(5, 130)
        Me.RasterMathButton.Name = "RasterMathButton"
        Me.RasterMathButton.Size = New System.Drawing.Size(190, 30)
        Me.RasterMathButton.TabIndex = 4
        Me.RasterMathButton.Text = "Raster Math"
        '
        'MiscButton
        '
        Me.MiscButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.MiscButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MiscButton.Location = New System.Drawing.Point(5, 162)
        Me.MiscButton.Name = "MiscButton"
        Me.MiscButton.Size = New System.Drawing.Size(190, 30)
        Me.MiscButton.TabIndex = 5
        Me.MiscButton.Text = "Miscellaneous"
        '
        'PointsButton
        '
        Me.PointsButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PointsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PointsButton.Location = New System.Drawing.Point(5, 194)
        Me.PointsButton.Name = "PointsButton"
        Me.PointsButton.Size = New System.Drawing.Size(190, 30)
        Me.PointsButton.TabIndex = 6
        Me.PointsButton.Text = "Points"
        '
        'PolylinesButton
        '
        Me.PolylinesButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PolylinesButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PolylinesButton.Location = New System.Drawing.Point(5, 226)
        Me.PolylinesButton.Name = "PolylinesButton"
        Me.PolylinesButton.Size = New System.Drawing.Size(190, 30)
        Me.PolylinesButton.TabIndex = 7
        Me.PolylinesButton.Text = "Polylines"
        '
        'PolygonsButton
        '
        Me.PolygonsButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PolygonsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PolygonsButton.Location = New System.Drawing.Point(5, 258)
        Me.PolygonsButton.Name = "PolygonsButton"
        Me.PolygonsButton.Size = New System.Drawing.Size(190, 30)
        Me.PolygonsButton.TabIndex = 8
        Me.PolygonsButton.Text = "Polygons"
        '
        'ConvertButton
        '
        Me.ConvertButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ConvertButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConvertButton.Location = New System.Drawing.Point(5, 290)
        Me.ConvertButton.Name = "ConvertButton"
        Me.ConvertButton.Size = New System.Drawing.Size(190, 30)
        Me.ConvertButton.TabIndex = 9
        Me.ConvertButton.Text = "Conversion"
        '
        'WizardsGrid
        '
        Me.WizardsGrid.AllowUserToAddRows = False
        Me.WizardsGrid.AllowUserToDeleteRows = False
        Me.WizardsGrid.BackgroundColor = System.Drawing.Color.White
        Me.WizardsGrid.ColumnHeadersVisible = False
        Me.WizardsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ImageColumn, Me.WizardNameColumn, Me.WizardRunColumn})
        Me.WizardsGrid.Location = New System.Drawing.Point(0, 0)
        Me.WizardsGrid.MultiSelect = False
        Me.WizardsGrid.Name = "WizardsGrid"
        Me.WizardsGrid.ReadOnly = True
        Me.WizardsGrid.RowHeadersVisible = False
        Me.WizardsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.WizardsGrid.Size = New System.Drawing.Size(200, 330)
        Me.WizardsGrid.TabIndex = 10
        '
        'ImageColumn
        '
        Me.ImageColumn.HeaderText = ""
        Me.ImageColumn.Name = "ImageColumn"
        Me.ImageColumn.Width = 24
        '
        'WizardNameColumn
        '
        Me.WizardNameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.WizardNameColumn.HeaderText = "Wizard"
        Me.WizardNameColumn.Name = "WizardNameColumn"
        '
        'WizardRunColumn
        '
        Me.WizardRunColumn.HeaderText = ""
        Me.WizardRunColumn.Name = "WizardRunColumn"
        Me.WizardRunColumn.Width = 24
        '
        'GoGroup
        '
        Me.GoGroup.Controls.Add(Me.GoButton)
        Me.GoGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GoGroup.Location = New System.Drawing.Point(0, 396)
        Me.GoGroup.Name = "GoGroup"
        Me.GoGroup.Size = New System.Drawing.Size(200, 48)
        Me.GoGroup.TabIndex = 1
        '
        'GoButton
        '
        Me.GoButton.Image = Global.RasterTools.ImageResources.Run
        Me.GoButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.GoButton.Location = New System.Drawing.Point(5, 15)
        Me.GoButton.Name = "GoButton"
        Me.GoButton.Size = New System.Drawing.Size(190, 28)
        Me.GoButton.TabIndex = 0
        Me.GoButton.Text = "Run wizard"
        '
        'HelpGroup
        '
        Me.HelpGroup.Controls.Add(Me.RequestButton)
        Me.HelpGroup.Controls.Add(Me.RegisterButton)
        Me.HelpGroup.Controls.Add(Me.AboutButton)
        Me.HelpGroup.Controls.Add(Me.SettingsButton)
        Me.HelpGroup.Controls.Add(Me.LogButton)
        Me.HelpGroup.Controls.Add(Me.ExpandButton)
        Me.HelpGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HelpGroup.Location = New System.Drawing.Point(0, 446)
        Me.HelpGroup.Name = "HelpGroup"
        Me.HelpGroup.Size = New System.Drawing.Size(200, 82)
        Me.HelpGroup.TabIndex = 2
        '
        'RequestButton
        '
        Me.RequestButton.Location = New System.Drawing.Point(5, 14)
        Me.RequestButton.Name = "RequestButton"
        Me.RequestButton.Size = New System.Drawing.Size(92, 28)
        Me.RequestButton.TabIndex = 0
        '
        'RegisterButton
        '
        Me.RegisterButton.Location = New System.Drawing.Point(103, 14)
        Me.RegisterButton.Name = "RegisterButton"
        Me.RegisterButton.Size = New System.Drawing.Size(92, 28)
        Me.RegisterButton.TabIndex = 1
        '
        'AboutButton
        '
        Me.AboutButton.Image = Global.RasterTools.ImageResources.ETS_Icon_16_16
        Me.AboutButton.Location = New System.Drawing.Point(5, 48)
        Me.AboutButton.Name = "AboutButton"
        Me.AboutButton.Size = New System.Drawing.Size(28, 28)
        Me.AboutButton.TabIndex = 2
        '
        'SettingsButton
        '
        Me.SettingsButton.Image = Global.RasterTools.ImageResources.Key
        Me.SettingsButton.Location = New System.Drawing.Point(39, 48)
        Me.SettingsButton.Name = "SettingsButton"
        Me.SettingsButton.Size = New System.Drawing.Size(28, 28)
        Me.SettingsButton.TabIndex = 3
        '
        'LogButton
        '
        Me.LogButton.Image = Global.RasterTools.ImageResources.imgGraphics
        Me.LogButton.Location = New System.Drawing.Point(73, 48)
        Me.LogButton.Name = "LogButton"
        Me.LogButton.Size = New System.Drawing.Size(28, 28)
        Me.LogButton.TabIndex = 4
        '
        'ExpandButton
        '
        Me.ExpandButton.Image = Global.RasterTools.ImageResources.arrows_close
        Me.ExpandButton.Location = New System.Drawing.Point(167, 48)
        Me.ExpandButton.Name = "ExpandButton"
        Me.ExpandButton.Size = New System.Drawing.Size(28, 28)
        Me.ExpandButton.TabIndex = 5
        '
        'HelpPanel
        '
        Me.HelpPanel.Controls.Add(Me.HelpBrowser)
        Me.HelpPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpPanel.Location = New System.Drawing.Point(205, 0)
        Me.HelpPanel.Name = "HelpPanel"
        Me.HelpPanel.Size = New System.Drawing.Size(395, 528)
        Me.HelpPanel.TabIndex = 3
        '
        'HelpBrowser
        '
        Me.HelpBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HelpBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.HelpBrowser.Name = "HelpBrowser"
        Me.HelpBrowser.TabIndex = 0
        '
        'WizardLauncherForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 530)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Wizards"
        Me.Controls.Add(Me.LogoPicture)
        Me.Controls.Add(Me.WizardsPanel)
        Me.Controls.Add(Me.GoGroup)
        Me.Controls.Add(Me.HelpGroup)
        Me.Controls.Add(Me.HelpPanel)
        Me.Name = "WizardLauncherForm"
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WizardsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardsPanel.ResumeLayout(False)
        Me.WizardsPanel.PerformLayout()
        Me.GoGroup.ResumeLayout(False)
        Me.GoGroup.PerformLayout()
        Me.HelpGroup.ResumeLayout(False)
        Me.HelpGroup.PerformLayout()
        Me.HelpPanel.ResumeLayout(False)
        Me.HelpPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
