Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_VolumeForPolygons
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETS_VolumeForPolygons))
        Me.WizardHost = New ETwizard.Wizard
        Me.SelectionPage = New ETwizard.WizardPage
        Me.cmbLevelFields = New System.Windows.Forms.ComboBox
        Me.LevelTextBox = New System.Windows.Forms.TextBox
        Me.LevelLabel = New System.Windows.Forms.Label
        Me.UseLevelFieldsCheckBox = New System.Windows.Forms.CheckBox
        Me.TinLayerComboBox = New System.Windows.Forms.ComboBox
        Me.TinLayerLabel = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.LayerComboBox = New System.Windows.Forms.ComboBox
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.LayerLabel = New System.Windows.Forms.Label
        Me.WizardHost.SuspendLayout()
        Me.SelectionPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardHost
        '
        Me.WizardHost.Controls.Add(Me.SelectionPage)
        Me.WizardHost.HelpTitle = "Help - "
        Me.WizardHost.Location = New System.Drawing.Point(12, 12)
        Me.WizardHost.MaximumSize = New System.Drawing.Size(460, 290)
        Me.WizardHost.MinimumSize = New System.Drawing.Size(460, 290)
        Me.WizardHost.Name = "Wizard1"
        Me.WizardHost.Pages.Add(Me.SelectionPage)
        Me.WizardHost.Size = New System.Drawing.Size(460, 290)
        Me.WizardHost.StartItemIndex = 0
        Me.WizardHost.TabIndex = 0
        '
        'SelectionPage
        '
        Me.SelectionPage.BackEnabled = True
        Me.SelectionPage.Controls.Add(Me.cmbLevelFields)
        Me.SelectionPage.Controls.Add(Me.LevelTextBox)
        Me.SelectionPage.Controls.Add(Me.LevelLabel)
        Me.SelectionPage.Controls.Add(Me.UseLevelFieldsCheckBox)
        Me.SelectionPage.Controls.Add(Me.TinLayerComboBox)
        Me.SelectionPage.Controls.Add(Me.TinLayerLabel)
        Me.SelectionPage.Controls.Add(Me.cmdResultShape)
        Me.SelectionPage.Controls.Add(Me.txtResult)
        Me.SelectionPage.Controls.Add(Me.LayerComboBox)
        Me.SelectionPage.Controls.Add(Me.ResultLabel)
        Me.SelectionPage.Controls.Add(Me.LayerLabel)
        Me.SelectionPage.FinishEnabled = True
        Me.SelectionPage.HelpText = "Use this interface to compute the volume of the polygon features."
        Me.SelectionPage.Location = New System.Drawing.Point(0, 50)
        Me.SelectionPage.Name = "WizardPage1"
        Me.SelectionPage.NextEnabled = False
        Me.SelectionPage.Size = New System.Drawing.Size(285, 200)
        Me.SelectionPage.TabIndex = 21
        Me.SelectionPage.TabStop = False
        '
        'cmbLevelFields
        '
        Me.cmbLevelFields.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLevelFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLevelFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLevelFields.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLevelFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLevelFields.Location = New System.Drawing.Point(182, 146)
        Me.cmbLevelFields.Name = "cmbLevelFields"
        Me.cmbLevelFields.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLevelFields.Size = New System.Drawing.Size(97, 22)
        Me.cmbLevelFields.TabIndex = 25
        Me.cmbLevelFields.Visible = False
        '
        'LevelTextBox
        '
        Me.LevelTextBox.Location = New System.Drawing.Point(182, 172)
        Me.LevelTextBox.Name = "txtLevel"
        Me.LevelTextBox.Size = New System.Drawing.Size(97, 20)
        Me.LevelTextBox.TabIndex = 24
        Me.LevelTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.LevelTextBox.Visible = False
        '
        'LevelLabel
        '
        Me.LevelLabel.AutoSize = True
        Me.LevelLabel.Location = New System.Drawing.Point(17, 175)
        Me.LevelLabel.Name = "labLevel"
        Me.LevelLabel.Size = New System.Drawing.Size(127, 13)
        Me.LevelLabel.TabIndex = 23
        Me.LevelLabel.Text = "Level:"
        Me.LevelLabel.Visible = False
        '
        'UseLevelFieldsCheckBox
        '
        Me.UseLevelFieldsCheckBox.AutoSize = True
        Me.UseLevelFieldsCheckBox.Checked = True
        Me.UseLevelFieldsCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseLevelFieldsCheckBox.Location = New System.Drawing.Point(18, 148)
        Me.UseLevelFieldsCheckBox.Name = "chkVertices"
        Me.UseLevelFieldsCheckBox.Size = New System.Drawing.Size(111, 17)
        Me.UseLevelFieldsCheckBox.TabIndex = 22
        Me.UseLevelFieldsCheckBox.Text = "All TIN vertices"
        Me.UseLevelFieldsCheckBox.UseVisualStyleBackColor = True
        Me.UseLevelFieldsCheckBox.Visible = False
        '
        'TinLayerComboBox
        '
        Me.TinLayerComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.TinLayerComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.TinLayerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TinLayerComboBox.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TinLayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TinLayerComboBox.Location = New System.Drawing.Point(141, 109)
        Me.TinLayerComboBox.Name = "cmbTINLay"
        Me.TinLayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TinLayerComboBox.Size = New System.Drawing.Size(138, 22)
        Me.TinLayerComboBox.TabIndex = 21
        Me.TinLayerComboBox.Visible = False
        '
        'TinLayerLabel
        '
        Me.TinLayerLabel.BackColor = System.Drawing.SystemColors.Control
        Me.TinLayerLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TinLayerLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TinLayerLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TinLayerLabel.Location = New System.Drawing.Point(15, 112)
        Me.TinLayerLabel.Name = "labTIN"
        Me.TinLayerLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TinLayerLabel.Size = New System.Drawing.Size(127, 20)
        Me.TinLayerLabel.TabIndex = 20
        Me.TinLayerLabel.Text = "TIN layer:"
        Me.TinLayerLabel.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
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
        Me.txtResult.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(18, 75)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(220, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'LayerComboBox
        '
        Me.LayerComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.LayerComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LayerComboBox.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LayerComboBox.Location = New System.Drawing.Point(141, 22)
        Me.LayerComboBox.Name = "cmbLay"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(138, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'ResultLabel
        '
        Me.ResultLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ResultLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ResultLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResultLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ResultLabel.Location = New System.Drawing.Point(15, 55)
        Me.ResultLabel.Name = "labS1"
        Me.ResultLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ResultLabel.Size = New System.Drawing.Size(254, 17)
        Me.ResultLabel.TabIndex = 16
        Me.ResultLabel.Text = "Result Polygon Shape:"
        Me.ResultLabel.Visible = False
        '
        'LayerLabel
        '
        Me.LayerLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerLabel.Location = New System.Drawing.Point(15, 22)
        Me.LayerLabel.Name = "labS0"
        Me.LayerLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerLabel.Size = New System.Drawing.Size(127, 20)
        Me.LayerLabel.TabIndex = 15
        Me.LayerLabel.Text = "Polygon layer:"
        '
        'frmETS_VolumeForPolygons
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.WizardHost)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETS_VolumeForPolygons"
        Me.Text = "Volume calculation"
        Me.WizardHost.ResumeLayout(False)
        Me.SelectionPage.ResumeLayout(False)
        Me.SelectionPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardHost As ETwizard.Wizard
    Friend WithEvents SelectionPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ResultLabel As System.Windows.Forms.Label
    Public WithEvents LayerLabel As System.Windows.Forms.Label
    Public WithEvents TinLayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents TinLayerLabel As System.Windows.Forms.Label
    Friend WithEvents LevelTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LevelLabel As System.Windows.Forms.Label
    Friend WithEvents UseLevelFieldsCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents cmbLevelFields As System.Windows.Forms.ComboBox
End Class
End Namespace
