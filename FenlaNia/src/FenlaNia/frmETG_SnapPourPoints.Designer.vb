Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_SnapPourPoints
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_SnapPourPoints))
        Me.PourWizard = New ETwizard.Wizard
        Me.LayerPage = New ETwizard.WizardPage
        Me.OptionGroup = New System.Windows.Forms.GroupBox
        Me.AccumulationOption = New System.Windows.Forms.RadioButton
        Me.ElevationOption = New System.Windows.Forms.RadioButton
        Me.StreamOption = New System.Windows.Forms.RadioButton
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.RasterPage = New ETwizard.WizardPage
        Me.CoordUnitsLabel = New System.Windows.Forms.Label
        Me.DistanceTextBox = New System.Windows.Forms.TextBox
        Me.DistanceLabel = New System.Windows.Forms.Label
        Me.cmbRasLay = New System.Windows.Forms.ComboBox
        Me.labRaster = New System.Windows.Forms.Label
        Me.PourWizard.SuspendLayout()
        Me.LayerPage.SuspendLayout()
        Me.OptionGroup.SuspendLayout()
        Me.RasterPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'PourWizard
        '
        Me.PourWizard.Controls.Add(Me.LayerPage)
        Me.PourWizard.Controls.Add(Me.RasterPage)
        Me.PourWizard.HelpTitle = "Snap Pour Points Wizard"
        Me.PourWizard.Location = New System.Drawing.Point(12, 12)
        Me.PourWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.PourWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.PourWizard.Name = "Wizard1"
        Me.PourWizard.Pages.Add(Me.LayerPage)
        Me.PourWizard.Pages.Add(Me.RasterPage)
        Me.PourWizard.Size = New System.Drawing.Size(460, 290)
        Me.PourWizard.StartItemIndex = 0
        Me.PourWizard.TabIndex = 0
        '
        'LayerPage
        '
        Me.LayerPage.BackEnabled = False
        Me.LayerPage.Controls.Add(Me.OptionGroup)
        Me.LayerPage.Controls.Add(Me.cmdResultShape)
        Me.LayerPage.Controls.Add(Me.txtResult)
        Me.LayerPage.Controls.Add(Me.cmbLay)
        Me.LayerPage.Controls.Add(Me.labS1)
        Me.LayerPage.Controls.Add(Me.labS0)
        Me.LayerPage.FinishEnabled = True
        Me.LayerPage.HelpText = "Select the input pour point feature layer containing points of outlets. Select th" & _
            "e output pour point feature layer that will contain the snapped location of pour" & _
            " points."
        Me.LayerPage.Location = New System.Drawing.Point(0, 50)
        Me.LayerPage.Name = "WizardPage1"
        Me.LayerPage.NextEnabled = False
        Me.LayerPage.Size = New System.Drawing.Size(285, 200)
        Me.LayerPage.TabIndex = 21
        Me.LayerPage.TabStop = False
        '
        'OptionGroup
        '
        Me.OptionGroup.Controls.Add(Me.AccumulationOption)
        Me.OptionGroup.Controls.Add(Me.ElevationOption)
        Me.OptionGroup.Controls.Add(Me.StreamOption)
        Me.OptionGroup.Location = New System.Drawing.Point(9, 108)
        Me.OptionGroup.Name = "fraOption"
        Me.OptionGroup.Size = New System.Drawing.Size(260, 86)
        Me.OptionGroup.TabIndex = 26
        Me.OptionGroup.TabStop = False
        Me.OptionGroup.Text = "Base File on Terrian Raster"
        Me.OptionGroup.Visible = False
        '
        'AccumulationOption
        '
        Me.AccumulationOption.AutoSize = True
        Me.AccumulationOption.Location = New System.Drawing.Point(6, 65)
        Me.AccumulationOption.Name = "opAccumulation"
        Me.AccumulationOption.Size = New System.Drawing.Size(216, 17)
        Me.AccumulationOption.TabIndex = 2
        Me.AccumulationOption.Text = "2. Flow accumulation option (used to delineate)"
        Me.AccumulationOption.UseVisualStyleBackColor = True
        '
        'ElevationOption
        '
        Me.ElevationOption.AutoSize = True
        Me.ElevationOption.Location = New System.Drawing.Point(6, 42)
        Me.ElevationOption.Name = "opElevation"
        Me.ElevationOption.Size = New System.Drawing.Size(141, 17)
        Me.ElevationOption.TabIndex = 1
        Me.ElevationOption.Text = "1. Elevation cell option"
        Me.ElevationOption.UseVisualStyleBackColor = True
        '
        'StreamOption
        '
        Me.StreamOption.AutoSize = True
        Me.StreamOption.Checked = True
        Me.StreamOption.Location = New System.Drawing.Point(6, 19)
        Me.StreamOption.Name = "opStream"
        Me.StreamOption.Size = New System.Drawing.Size(134, 17)
        Me.StreamOption.TabIndex = 0
        Me.StreamOption.TabStop = True
        Me.StreamOption.Text = "0. Stream cell option"
        Me.StreamOption.UseVisualStyleBackColor = True
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 75)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 19
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = False
        Me.cmdResultShape.Visible = False
        '
        'txtResult
        '
        Me.txtResult.AcceptsReturn = True
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtResult.Enabled = False
        Me.txtResult.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(18, 75)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(220, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'cmbLay
        '
        Me.cmbLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(155, 22)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(124, 22)
        Me.cmbLay.TabIndex = 17
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(6, 55)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = "Name of Output Feature Class"
        Me.labS1.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(6, 25)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(143, 22)
        Me.labS0.TabIndex = 15
        Me.labS0.Text = "Name of Input Pour Points"
        '
        'RasterPage
        '
        Me.RasterPage.BackEnabled = True
        Me.RasterPage.Controls.Add(Me.CoordUnitsLabel)
        Me.RasterPage.Controls.Add(Me.DistanceTextBox)
        Me.RasterPage.Controls.Add(Me.DistanceLabel)
        Me.RasterPage.Controls.Add(Me.cmbRasLay)
        Me.RasterPage.Controls.Add(Me.labRaster)
        Me.RasterPage.FinishEnabled = False
        Me.RasterPage.HelpText = "Specify the distance tolerance used in the process of searching for points. The U" & _
            "nits for the distance entry are dependent on the Output Pour Point Location Laye" & _
            "r coodinate system. Then select the input flow direction or flow accumulation ra" & _
            "ster."
        Me.RasterPage.Location = New System.Drawing.Point(0, 50)
        Me.RasterPage.Name = "WizardPage2"
        Me.RasterPage.NextEnabled = False
        Me.RasterPage.Size = New System.Drawing.Size(285, 200)
        Me.RasterPage.TabIndex = 22
        Me.RasterPage.TabStop = False
        '
        'CoordUnitsLabel
        '
        Me.CoordUnitsLabel.AutoSize = True
        Me.CoordUnitsLabel.Location = New System.Drawing.Point(236, 125)
        Me.CoordUnitsLabel.Name = "lblUnits"
        Me.CoordUnitsLabel.Size = New System.Drawing.Size(33, 13)
        Me.CoordUnitsLabel.TabIndex = 34
        Me.CoordUnitsLabel.Text = "units"
        '
        'DistanceTextBox
        '
        Me.DistanceTextBox.Location = New System.Drawing.Point(162, 122)
        Me.DistanceTextBox.Name = "txtDistance"
        Me.DistanceTextBox.Size = New System.Drawing.Size(68, 20)
        Me.DistanceTextBox.TabIndex = 33
        Me.DistanceTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'DistanceLabel
        '
        Me.DistanceLabel.AutoSize = True
        Me.DistanceLabel.Location = New System.Drawing.Point(17, 125)
        Me.DistanceLabel.Name = "labSample"
        Me.DistanceLabel.Size = New System.Drawing.Size(139, 13)
        Me.DistanceLabel.TabIndex = 32
        Me.DistanceLabel.Text = "Search Distance Tolerance:"
        '
        'cmbRasLay
        '
        Me.cmbRasLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbRasLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbRasLay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRasLay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbRasLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbRasLay.Location = New System.Drawing.Point(20, 59)
        Me.cmbRasLay.Name = "cmbRasLay"
        Me.cmbRasLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbRasLay.Size = New System.Drawing.Size(210, 22)
        Me.cmbRasLay.TabIndex = 31
        '
        'labRaster
        '
        Me.labRaster.BackColor = System.Drawing.SystemColors.Control
        Me.labRaster.Cursor = System.Windows.Forms.Cursors.Default
        Me.labRaster.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labRaster.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labRaster.Location = New System.Drawing.Point(17, 36)
        Me.labRaster.Name = "labRaster"
        Me.labRaster.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labRaster.Size = New System.Drawing.Size(213, 20)
        Me.labRaster.TabIndex = 30
        Me.labRaster.Text = "Input Surface Raster"
        '
        'frmETG_SnapPourPoints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.PourWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_SnapPourPoints"
        Me.Text = "Snap Pour Points"
        Me.PourWizard.ResumeLayout(False)
        Me.LayerPage.ResumeLayout(False)
        Me.LayerPage.PerformLayout()
        Me.OptionGroup.ResumeLayout(False)
        Me.OptionGroup.PerformLayout()
        Me.RasterPage.ResumeLayout(False)
        Me.RasterPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PourWizard As ETwizard.Wizard
    Friend WithEvents LayerPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Friend WithEvents RasterPage As ETwizard.WizardPage
    Friend WithEvents CoordUnitsLabel As System.Windows.Forms.Label
    Friend WithEvents DistanceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DistanceLabel As System.Windows.Forms.Label
    Public WithEvents cmbRasLay As System.Windows.Forms.ComboBox
    Public WithEvents labRaster As System.Windows.Forms.Label
    Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents AccumulationOption As System.Windows.Forms.RadioButton
    Friend WithEvents ElevationOption As System.Windows.Forms.RadioButton
    Friend WithEvents StreamOption As System.Windows.Forms.RadioButton
End Class
End Namespace
