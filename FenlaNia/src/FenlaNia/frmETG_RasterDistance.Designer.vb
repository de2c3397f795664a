Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_RasterDistance
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_RasterDistance))
        Me.MainWizard = New ETwizard.Wizard
        Me.OutputPage = New ETwizard.WizardPage
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.FormatLabel = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.LayerComboBox = New System.Windows.Forms.ComboBox
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.LayerPromptLabel = New System.Windows.Forms.Label
        Me.ParametersPage = New ETwizard.WizardPage
        Me.UnitsLabel = New System.Windows.Forms.Label
        Me.CellSizeTextBox = New System.Windows.Forms.TextBox
        Me.FieldComboBox = New System.Windows.Forms.ComboBox
        Me.FieldPromptLabel = New System.Windows.Forms.Label
        Me.CellSizePromptLabel = New System.Windows.Forms.Label
        Me.MainWizard.SuspendLayout()
        Me.OutputPage.SuspendLayout()
        Me.ParametersPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.OutputPage)
        Me.MainWizard.Controls.Add(Me.ParametersPage)
        Me.MainWizard.HelpTitle = "Create Distance Grid"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.OutputPage)
        Me.MainWizard.Pages.Add(Me.ParametersPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'OutputPage
        '
        Me.OutputPage.BackEnabled = True
        Me.OutputPage.Controls.Add(Me.cmbFormat)
        Me.OutputPage.Controls.Add(Me.FormatLabel)
        Me.OutputPage.Controls.Add(Me.cmdResultShape)
        Me.OutputPage.Controls.Add(Me.txtResult)
        Me.OutputPage.Controls.Add(Me.LayerComboBox)
        Me.OutputPage.Controls.Add(Me.ResultLabel)
        Me.OutputPage.Controls.Add(Me.LayerPromptLabel)
        Me.OutputPage.FinishEnabled = False
        Me.OutputPage.HelpText = "To Calculate Distances / Allocation, Enter the required parameters."
        Me.OutputPage.Location = New System.Drawing.Point(0, 50)
        Me.OutputPage.Name = "WizardPage1"
        Me.OutputPage.NextEnabled = False
        Me.OutputPage.Size = New System.Drawing.Size(285, 200)
        Me.OutputPage.TabIndex = 21
        Me.OutputPage.TabStop = False
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFormat.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormat.Location = New System.Drawing.Point(15, 161)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFormat.Size = New System.Drawing.Size(223, 22)
        Me.cmbFormat.TabIndex = 21
        Me.cmbFormat.Visible = False
        '
        'FormatLabel
        '
        Me.FormatLabel.BackColor = System.Drawing.SystemColors.Control
        Me.FormatLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormatLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormatLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormatLabel.Location = New System.Drawing.Point(15, 141)
        Me.FormatLabel.Name = "labS4"
        Me.FormatLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FormatLabel.Size = New System.Drawing.Size(254, 17)
        Me.FormatLabel.TabIndex = 20
        Me.FormatLabel.Text = "Select The Grid Format You Wish To Create:"
        Me.FormatLabel.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 103)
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
        Me.txtResult.Location = New System.Drawing.Point(15, 104)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(223, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'LayerComboBox
        '
        Me.LayerComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.LayerComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerComboBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LayerComboBox.Location = New System.Drawing.Point(15, 45)
        Me.LayerComboBox.Name = "cmbLay"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(254, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'ResultLabel
        '
        Me.ResultLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ResultLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ResultLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResultLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ResultLabel.Location = New System.Drawing.Point(15, 84)
        Me.ResultLabel.Name = "labS1"
        Me.ResultLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ResultLabel.Size = New System.Drawing.Size(254, 17)
        Me.ResultLabel.TabIndex = 16
        Me.ResultLabel.Text = "Enter The Name Of The Output Grid Here:"
        Me.ResultLabel.Visible = False
        '
        'LayerPromptLabel
        '
        Me.LayerPromptLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerPromptLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerPromptLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerPromptLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerPromptLabel.Location = New System.Drawing.Point(15, 25)
        Me.LayerPromptLabel.Name = "labS0"
        Me.LayerPromptLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerPromptLabel.Size = New System.Drawing.Size(177, 17)
        Me.LayerPromptLabel.TabIndex = 15
        Me.LayerPromptLabel.Text = "Select Input Point Feature Class:"
        '
        'ParametersPage
        '
        Me.ParametersPage.BackEnabled = True
        Me.ParametersPage.Controls.Add(Me.UnitsLabel)
        Me.ParametersPage.Controls.Add(Me.CellSizeTextBox)
        Me.ParametersPage.Controls.Add(Me.FieldComboBox)
        Me.ParametersPage.Controls.Add(Me.FieldPromptLabel)
        Me.ParametersPage.Controls.Add(Me.CellSizePromptLabel)
        Me.ParametersPage.FinishEnabled = False
        Me.ParametersPage.HelpText = "To Calculate Distances / Allocation, Enter the required parameters."
        Me.ParametersPage.Location = New System.Drawing.Point(0, 50)
        Me.ParametersPage.Name = "WizardPage2"
        Me.ParametersPage.NextEnabled = False
        Me.ParametersPage.Size = New System.Drawing.Size(285, 200)
        Me.ParametersPage.TabIndex = 22
        Me.ParametersPage.TabStop = False
        '
        'UnitsLabel
        '
        Me.UnitsLabel.AutoSize = True
        Me.UnitsLabel.Location = New System.Drawing.Point(217, 22)
        Me.UnitsLabel.Name = "lblUnits"
        Me.UnitsLabel.Size = New System.Drawing.Size(33, 13)
        Me.UnitsLabel.TabIndex = 28
        Me.UnitsLabel.Text = "Units"
        '
        'CellSizeTextBox
        '
        Me.CellSizeTextBox.Location = New System.Drawing.Point(145, 19)
        Me.CellSizeTextBox.Name = "txtCellSize"
        Me.CellSizeTextBox.Size = New System.Drawing.Size(66, 20)
        Me.CellSizeTextBox.TabIndex = 26
        Me.CellSizeTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FieldComboBox
        '
        Me.FieldComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FieldComboBox.FormattingEnabled = True
        Me.FieldComboBox.Location = New System.Drawing.Point(145, 62)
        Me.FieldComboBox.Name = "lstFields"
        Me.FieldComboBox.Size = New System.Drawing.Size(98, 21)
        Me.FieldComboBox.TabIndex = 27
        '
        'FieldPromptLabel
        '
        Me.FieldPromptLabel.BackColor = System.Drawing.SystemColors.Control
        Me.FieldPromptLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FieldPromptLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FieldPromptLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FieldPromptLabel.Location = New System.Drawing.Point(15, 65)
        Me.FieldPromptLabel.Name = "labS3"
        Me.FieldPromptLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FieldPromptLabel.Size = New System.Drawing.Size(124, 18)
        Me.FieldPromptLabel.TabIndex = 20
        Me.FieldPromptLabel.Text = "Sort By Field:"
        '
        'CellSizePromptLabel
        '
        Me.CellSizePromptLabel.BackColor = System.Drawing.SystemColors.Control
        Me.CellSizePromptLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CellSizePromptLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CellSizePromptLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CellSizePromptLabel.Location = New System.Drawing.Point(15, 22)
        Me.CellSizePromptLabel.Name = "labS2"
        Me.CellSizePromptLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CellSizePromptLabel.Size = New System.Drawing.Size(103, 16)
        Me.CellSizePromptLabel.TabIndex = 18
        Me.CellSizePromptLabel.Text = "Grid Cell Size:"
        '
        'frmETG_RasterDistance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_RasterDistance"
        Me.Text = "Create Distance Grid"
        Me.MainWizard.ResumeLayout(False)
        Me.OutputPage.ResumeLayout(False)
        Me.OutputPage.PerformLayout()
        Me.ParametersPage.ResumeLayout(False)
        Me.ParametersPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents OutputPage As ETwizard.WizardPage
    Friend WithEvents ParametersPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ResultLabel As System.Windows.Forms.Label
    Public WithEvents LayerPromptLabel As System.Windows.Forms.Label
    Public WithEvents CellSizePromptLabel As System.Windows.Forms.Label
    Public WithEvents FieldPromptLabel As System.Windows.Forms.Label
    Friend WithEvents FieldComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents UnitsLabel As System.Windows.Forms.Label
    Friend WithEvents CellSizeTextBox As System.Windows.Forms.TextBox
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents FormatLabel As System.Windows.Forms.Label
End Class
End Namespace
