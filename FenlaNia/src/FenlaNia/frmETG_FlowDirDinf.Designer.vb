Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmETG_FlowDirDinf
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_FlowDirDinf))
        Me.WizardControl = New ETwizard.Wizard
        Me.WizardPageControl = New ETwizard.WizardPage
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.StepFourLabel = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.LayerComboBox = New System.Windows.Forms.ComboBox
        Me.StepOneLabel = New System.Windows.Forms.Label
        Me.StepZeroLabel = New System.Windows.Forms.Label
        Me.WizardControl.SuspendLayout()
        Me.WizardPageControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardControl
        '
        Me.WizardControl.Controls.Add(Me.WizardPageControl)
        Me.WizardControl.HelpTitle = "海拔纠正／坡向分析"
        Me.WizardControl.Location = New System.Drawing.Point(12, 12)
        Me.WizardControl.MaximumSize = New System.Drawing.Size(460, 290)
        Me.WizardControl.MinimumSize = New System.Drawing.Size(460, 290)
        Me.WizardControl.Name = "Wizard1"
        Me.WizardControl.Pages.Add(Me.WizardPageControl)
        Me.WizardControl.Size = New System.Drawing.Size(460, 290)
        Me.WizardControl.StartItemIndex = 0
        Me.WizardControl.TabIndex = 0
        '
        'WizardPageControl
        '
        Me.WizardPageControl.BackEnabled = True
        Me.WizardPageControl.Controls.Add(Me.cmbFormat)
        Me.WizardPageControl.Controls.Add(Me.StepFourLabel)
        Me.WizardPageControl.Controls.Add(Me.cmdResultShape)
        Me.WizardPageControl.Controls.Add(Me.txtResult)
        Me.WizardPageControl.Controls.Add(Me.LayerComboBox)
        Me.WizardPageControl.Controls.Add(Me.StepOneLabel)
        Me.WizardPageControl.Controls.Add(Me.StepZeroLabel)
        Me.WizardPageControl.FinishEnabled = False
        Me.WizardPageControl.HelpText = "Help experimental"
        Me.WizardPageControl.Location = New System.Drawing.Point(0, 50)
        Me.WizardPageControl.Name = "WizardPage1"
        Me.WizardPageControl.NextEnabled = False
        Me.WizardPageControl.Size = New System.Drawing.Size(285, 200)
        Me.WizardPageControl.TabIndex = 21
        Me.WizardPageControl.TabStop = False
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFormat.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormat.Location = New System.Drawing.Point(175, 154)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFormat.Size = New System.Drawing.Size(104, 22)
        Me.cmbFormat.TabIndex = 21
        Me.cmbFormat.Visible = False
        '
        'StepFourLabel
        '
        Me.StepFourLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StepFourLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepFourLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepFourLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepFourLabel.Location = New System.Drawing.Point(7, 157)
        Me.StepFourLabel.Name = "labS4"
        Me.StepFourLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepFourLabel.Size = New System.Drawing.Size(162, 19)
        Me.StepFourLabel.TabIndex = 20
        Me.StepFourLabel.Text = "Result raster format:"
        Me.StepFourLabel.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(238, 100)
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
        Me.txtResult.Location = New System.Drawing.Point(9, 101)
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
        Me.LayerComboBox.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LayerComboBox.Location = New System.Drawing.Point(10, 36)
        Me.LayerComboBox.Name = "cmbLay"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(222, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'StepOneLabel
        '
        Me.StepOneLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StepOneLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepOneLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepOneLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepOneLabel.Location = New System.Drawing.Point(6, 81)
        Me.StepOneLabel.Name = "labS1"
        Me.StepOneLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepOneLabel.Size = New System.Drawing.Size(254, 17)
        Me.StepOneLabel.TabIndex = 16
        Me.StepOneLabel.Text = "Set the name for output hillshade raster dataset."
        Me.StepOneLabel.Visible = False
        '
        'StepZeroLabel
        '
        Me.StepZeroLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StepZeroLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepZeroLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepZeroLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepZeroLabel.Location = New System.Drawing.Point(6, 16)
        Me.StepZeroLabel.Name = "labS0"
        Me.StepZeroLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepZeroLabel.Size = New System.Drawing.Size(177, 17)
        Me.StepZeroLabel.TabIndex = 15
        Me.StepZeroLabel.Text = "Select input elevation layer.        "
        '
        'frmETG_FlowDirDinf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.WizardControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_FlowDirDinf"
        Me.Text = "海拔纠正／坡向分析"
        Me.WizardControl.ResumeLayout(False)
        Me.WizardPageControl.ResumeLayout(False)
        Me.WizardPageControl.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl As ETwizard.Wizard
    Friend WithEvents WizardPageControl As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents StepOneLabel As System.Windows.Forms.Label
    Public WithEvents StepZeroLabel As System.Windows.Forms.Label
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents StepFourLabel As System.Windows.Forms.Label
End Class
End Namespace
