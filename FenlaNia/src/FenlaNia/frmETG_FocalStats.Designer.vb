Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_FocalStats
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_FocalStats))
        Me.MainWizard = New ETwizard.Wizard
        Me.OptionsPage = New ETwizard.WizardPage
        Me.cmbStats = New System.Windows.Forms.ComboBox
        Me.labS2 = New System.Windows.Forms.Label
        Me.OptionGroup = New System.Windows.Forms.GroupBox
        Me.SizeCaption = New System.Windows.Forms.Label
        Me.SizeTextBox = New System.Windows.Forms.TextBox
        Me.CircleOption = New System.Windows.Forms.RadioButton
        Me.SquareOption = New System.Windows.Forms.RadioButton
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.labS4 = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.MainWizard.SuspendLayout()
        Me.OptionsPage.SuspendLayout()
        Me.OptionGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.OptionsPage)
        Me.MainWizard.HelpTitle = "Focal Statistics"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.OptionsPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'OptionsPage
        '
        Me.OptionsPage.BackEnabled = True
        Me.OptionsPage.Controls.Add(Me.cmbStats)
        Me.OptionsPage.Controls.Add(Me.labS2)
        Me.OptionsPage.Controls.Add(Me.OptionGroup)
        Me.OptionsPage.Controls.Add(Me.cmbFormat)
        Me.OptionsPage.Controls.Add(Me.labS4)
        Me.OptionsPage.Controls.Add(Me.cmdResultShape)
        Me.OptionsPage.Controls.Add(Me.txtResult)
        Me.OptionsPage.Controls.Add(Me.cmbLay)
        Me.OptionsPage.Controls.Add(Me.labS1)
        Me.OptionsPage.Controls.Add(Me.labS0)
        Me.OptionsPage.FinishEnabled = False
        Me.OptionsPage.HelpText = "Compute statistics based on a neighborhood of cells to each cell in an input grid." & _
            " For further information, see the online help."
        Me.OptionsPage.Location = New System.Drawing.Point(0, 50)
        Me.OptionsPage.Name = "WizardPage1"
        Me.OptionsPage.NextEnabled = False
        Me.OptionsPage.Size = New System.Drawing.Size(285, 200)
        Me.OptionsPage.TabIndex = 21
        Me.OptionsPage.TabStop = False
        '
        'cmbStats
        '
        Me.cmbStats.BackColor = System.Drawing.SystemColors.Window
        Me.cmbStats.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbStats.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbStats.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbStats.Location = New System.Drawing.Point(183, 119)
        Me.cmbStats.Name = "cmbStats"
        Me.cmbStats.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbStats.Size = New System.Drawing.Size(96, 22)
        Me.cmbStats.TabIndex = 24
        Me.cmbStats.Text = "Sum"
        Me.cmbStats.Visible = False
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(15, 122)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(162, 19)
        Me.labS2.TabIndex = 23
        Me.labS2.Text = "Statistic Type:"
        Me.labS2.Visible = False
        '
        'OptionGroup
        '
        Me.OptionGroup.Controls.Add(Me.SizeCaption)
        Me.OptionGroup.Controls.Add(Me.SizeTextBox)
        Me.OptionGroup.Controls.Add(Me.CircleOption)
        Me.OptionGroup.Controls.Add(Me.SquareOption)
        Me.OptionGroup.Location = New System.Drawing.Point(18, 145)
        Me.OptionGroup.Name = "fraOption"
        Me.OptionGroup.Size = New System.Drawing.Size(260, 49)
        Me.OptionGroup.TabIndex = 22
        Me.OptionGroup.TabStop = False
        Me.OptionGroup.Text = "Window"
        Me.OptionGroup.Visible = False
        '
        'SizeCaption
        '
        Me.SizeCaption.Location = New System.Drawing.Point(144, 16)
        Me.SizeCaption.Name = "labSize"
        Me.SizeCaption.Size = New System.Drawing.Size(68, 30)
        Me.SizeCaption.TabIndex = 3
        Me.SizeCaption.Text = "Size:"
        '
        'SizeTextBox
        '
        Me.SizeTextBox.Location = New System.Drawing.Point(216, 19)
        Me.SizeTextBox.Name = "txtSize"
        Me.SizeTextBox.Size = New System.Drawing.Size(38, 20)
        Me.SizeTextBox.TabIndex = 2
        Me.SizeTextBox.Text = "3"
        Me.SizeTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CircleOption
        '
        Me.CircleOption.AutoSize = True
        Me.CircleOption.Location = New System.Drawing.Point(72, 19)
        Me.CircleOption.Name = "opCircle"
        Me.CircleOption.Size = New System.Drawing.Size(51, 17)
        Me.CircleOption.TabIndex = 1
        Me.CircleOption.Text = "Circle"
        Me.CircleOption.UseVisualStyleBackColor = True
        '
        'SquareOption
        '
        Me.SquareOption.AutoSize = True
        Me.SquareOption.Checked = True
        Me.SquareOption.Location = New System.Drawing.Point(6, 19)
        Me.SquareOption.Name = "opSquare"
        Me.SquareOption.Size = New System.Drawing.Size(59, 17)
        Me.SquareOption.TabIndex = 0
        Me.SquareOption.TabStop = True
        Me.SquareOption.Text = "Square"
        Me.SquareOption.UseVisualStyleBackColor = True
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormat.Location = New System.Drawing.Point(183, 86)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFormat.Size = New System.Drawing.Size(96, 22)
        Me.cmbFormat.TabIndex = 21
        Me.cmbFormat.Visible = False
        '
        'labS4
        '
        Me.labS4.BackColor = System.Drawing.SystemColors.Control
        Me.labS4.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS4.Location = New System.Drawing.Point(15, 89)
        Me.labS4.Name = "labS4"
        Me.labS4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS4.Size = New System.Drawing.Size(162, 19)
        Me.labS4.TabIndex = 20
        Me.labS4.Text = "Output Result Format:"
        Me.labS4.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 59)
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
        Me.txtResult.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(15, 60)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(223, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'cmbLay
        '
        Me.cmbLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(148, 13)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(131, 22)
        Me.cmbLay.TabIndex = 17
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(15, 42)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = "Output result file:"
        Me.labS1.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(15, 16)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(177, 17)
        Me.labS0.TabIndex = 15
        Me.labS0.Text = "Input raster file:"
        '
        'frmETG_FocalStats
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_FocalStats"
        Me.Text = "Focal Statistics"
        Me.MainWizard.ResumeLayout(False)
        Me.OptionsPage.ResumeLayout(False)
        Me.OptionsPage.PerformLayout()
        Me.OptionGroup.ResumeLayout(False)
        Me.OptionGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents OptionsPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents labS4 As System.Windows.Forms.Label
    Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents CircleOption As System.Windows.Forms.RadioButton
    Friend WithEvents SquareOption As System.Windows.Forms.RadioButton
    Public WithEvents labS2 As System.Windows.Forms.Label
    Public WithEvents cmbStats As System.Windows.Forms.ComboBox
    Friend WithEvents SizeCaption As System.Windows.Forms.Label
    Friend WithEvents SizeTextBox As System.Windows.Forms.TextBox
End Class
End Namespace
