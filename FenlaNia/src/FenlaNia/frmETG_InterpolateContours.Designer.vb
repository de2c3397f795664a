Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_InterpolateContours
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_InterpolateContours))
        Me.ContourWizard = New ETwizard.Wizard
        Me.FirstPage = New ETwizard.WizardPage
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.SecondPage = New ETwizard.WizardPage
        Me.Label2 = New System.Windows.Forms.Label
        Me.IntervalUnitsLabel = New System.Windows.Forms.Label
        Me.IntervalTextBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.BaseUnitsLabel = New System.Windows.Forms.Label
        Me.BaseTextBox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ZCheckBox = New System.Windows.Forms.CheckBox
        Me.SmoothCheckBox = New System.Windows.Forms.CheckBox
        Me.WarningLabel = New System.Windows.Forms.Label
        Me.SmoothLabel = New System.Windows.Forms.Label
        Me.SmoothTextBox = New System.Windows.Forms.TextBox
        Me.ContourWizard.SuspendLayout()
        Me.FirstPage.SuspendLayout()
        Me.SecondPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContourWizard
        '
        Me.ContourWizard.Controls.Add(Me.FirstPage)
        Me.ContourWizard.Controls.Add(Me.SecondPage)
        Me.ContourWizard.HelpTitle = "Interpolate Contours Wizard"
        Me.ContourWizard.Location = New System.Drawing.Point(12, 12)
        Me.ContourWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.ContourWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.ContourWizard.Name = "ContourWizard"
        Me.ContourWizard.Pages.Add(Me.FirstPage)
        Me.ContourWizard.Pages.Add(Me.SecondPage)
        Me.ContourWizard.Size = New System.Drawing.Size(460, 290)
        Me.ContourWizard.StartItemIndex = 0
        Me.ContourWizard.TabIndex = 0
        '
        'FirstPage
        '
        Me.FirstPage.BackEnabled = False
        Me.FirstPage.Controls.Add(Me.cmdResultShape)
        Me.FirstPage.Controls.Add(Me.txtResult)
        Me.FirstPage.Controls.Add(Me.cmbLay)
        Me.FirstPage.Controls.Add(Me.labS1)
        Me.FirstPage.Controls.Add(Me.labS0)
        Me.FirstPage.FinishEnabled = True
        Me.FirstPage.HelpText = ""
        Me.FirstPage.Location = New System.Drawing.Point(0, 50)
        Me.FirstPage.Name = "FirstPage"
        Me.FirstPage.NextEnabled = False
        Me.FirstPage.Size = New System.Drawing.Size(285, 200)
        Me.FirstPage.TabIndex = 21
        Me.FirstPage.TabStop = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 134)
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
        Me.txtResult.Location = New System.Drawing.Point(18, 134)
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
        Me.cmbLay.Location = New System.Drawing.Point(18, 45)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(220, 22)
        Me.cmbLay.TabIndex = 17
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(15, 114)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = "Interpolated Contour Features"
        Me.labS1.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(15, 25)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(220, 17)
        Me.labS0.TabIndex = 15
        Me.labS0.Text = "Select the Surface Layer:"
        '
        'SecondPage
        '
        Me.SecondPage.BackEnabled = True
        Me.SecondPage.Controls.Add(Me.SmoothTextBox)
        Me.SecondPage.Controls.Add(Me.SmoothLabel)
        Me.SecondPage.Controls.Add(Me.WarningLabel)
        Me.SecondPage.Controls.Add(Me.SmoothCheckBox)
        Me.SecondPage.Controls.Add(Me.ZCheckBox)
        Me.SecondPage.Controls.Add(Me.Label2)
        Me.SecondPage.Controls.Add(Me.IntervalUnitsLabel)
        Me.SecondPage.Controls.Add(Me.IntervalTextBox)
        Me.SecondPage.Controls.Add(Me.Label1)
        Me.SecondPage.Controls.Add(Me.BaseUnitsLabel)
        Me.SecondPage.Controls.Add(Me.BaseTextBox)
        Me.SecondPage.Controls.Add(Me.Label3)
        Me.SecondPage.FinishEnabled = False
        Me.SecondPage.HelpText = "This feature performs Contour based on the selected surface layer."
        Me.SecondPage.Location = New System.Drawing.Point(0, 50)
        Me.SecondPage.Name = "SecondPage"
        Me.SecondPage.NextEnabled = False
        Me.SecondPage.Size = New System.Drawing.Size(285, 200)
        Me.SecondPage.TabIndex = 22
        Me.SecondPage.TabStop = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(10, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(173, 18)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "Set Contour Parameters:"
        '
        'IntervalUnitsLabel
        '
        Me.IntervalUnitsLabel.AutoSize = True
        Me.IntervalUnitsLabel.Location = New System.Drawing.Point(222, 67)
        Me.IntervalUnitsLabel.Name = "IntervalUnitsLabel"
        Me.IntervalUnitsLabel.Size = New System.Drawing.Size(52, 13)
        Me.IntervalUnitsLabel.TabIndex = 38
        Me.IntervalUnitsLabel.Text = "<Units>"
        '
        'IntervalTextBox
        '
        Me.IntervalTextBox.AcceptsReturn = True
        Me.IntervalTextBox.Location = New System.Drawing.Point(125, 63)
        Me.IntervalTextBox.Name = "IntervalTextBox"
        Me.IntervalTextBox.Size = New System.Drawing.Size(91, 20)
        Me.IntervalTextBox.TabIndex = 37
        Me.IntervalTextBox.Text = "0"
        Me.IntervalTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(10, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(100, 18)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Contour interval"
        '
        'BaseUnitsLabel
        '
        Me.BaseUnitsLabel.AutoSize = True
        Me.BaseUnitsLabel.Location = New System.Drawing.Point(222, 41)
        Me.BaseUnitsLabel.Name = "BaseUnitsLabel"
        Me.BaseUnitsLabel.Size = New System.Drawing.Size(52, 13)
        Me.BaseUnitsLabel.TabIndex = 35
        Me.BaseUnitsLabel.Text = "<Units>"
        '
        'BaseTextBox
        '
        Me.BaseTextBox.Location = New System.Drawing.Point(125, 37)
        Me.BaseTextBox.Name = "BaseTextBox"
        Me.BaseTextBox.Size = New System.Drawing.Size(91, 20)
        Me.BaseTextBox.TabIndex = 34
        Me.BaseTextBox.Text = "0"
        Me.BaseTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(10, 38)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(100, 18)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Base contour"
        '
        'ZCheckBox
        '
        Me.ZCheckBox.AutoSize = True
        Me.ZCheckBox.Location = New System.Drawing.Point(13, 102)
        Me.ZCheckBox.Name = "ZCheckBox"
        Me.ZCheckBox.Size = New System.Drawing.Size(118, 17)
        Me.ZCheckBox.TabIndex = 40
        Me.ZCheckBox.Text = "Include Z values"
        Me.ZCheckBox.UseVisualStyleBackColor = True
        '
        'SmoothCheckBox
        '
        Me.SmoothCheckBox.AutoSize = True
        Me.SmoothCheckBox.Location = New System.Drawing.Point(13, 129)
        Me.SmoothCheckBox.Name = "SmoothCheckBox"
        Me.SmoothCheckBox.Size = New System.Drawing.Size(106, 17)
        Me.SmoothCheckBox.TabIndex = 41
        Me.SmoothCheckBox.Text = "Smooth contours"
        Me.SmoothCheckBox.UseVisualStyleBackColor = True
        '
        'WarningLabel
        '
        Me.WarningLabel.ForeColor = System.Drawing.Color.Red
        Me.WarningLabel.Location = New System.Drawing.Point(10, 160)
        Me.WarningLabel.Name = "WarningLabel"
        Me.WarningLabel.Size = New System.Drawing.Size(230, 27)
        Me.WarningLabel.TabIndex = 42
        Me.WarningLabel.Text = "NOTE:  Z values cannot be aided with the Bézier Interpolation (smoothing) process"
        '
        'SmoothLabel
        '
        Me.SmoothLabel.AutoSize = True
        Me.SmoothLabel.Location = New System.Drawing.Point(144, 130)
        Me.SmoothLabel.Name = "SmoothLabel"
        Me.SmoothLabel.Size = New System.Drawing.Size(68, 13)
        Me.SmoothLabel.TabIndex = 43
        Me.SmoothLabel.Text = ""
        Me.SmoothLabel.Visible = False
        '
        'SmoothTextBox
        '
        Me.SmoothTextBox.AcceptsReturn = True
        Me.SmoothTextBox.Location = New System.Drawing.Point(225, 127)
        Me.SmoothTextBox.Name = "SmoothTextBox"
        Me.SmoothTextBox.Size = New System.Drawing.Size(49, 20)
        Me.SmoothTextBox.TabIndex = 44
        Me.SmoothTextBox.Text = "1"
        Me.SmoothTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.SmoothTextBox.Visible = False
        '
        'frmInterpolateContours
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.ContourWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmInterpolateContours"
        Me.Text = "Interpolate Contours Wizard"
        Me.ContourWizard.ResumeLayout(False)
        Me.FirstPage.ResumeLayout(False)
        Me.FirstPage.PerformLayout()
        Me.SecondPage.ResumeLayout(False)
        Me.SecondPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContourWizard As ETwizard.Wizard
    Friend WithEvents FirstPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Friend WithEvents SecondPage As ETwizard.WizardPage
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents IntervalUnitsLabel As System.Windows.Forms.Label
    Friend WithEvents IntervalTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BaseUnitsLabel As System.Windows.Forms.Label
    Friend WithEvents BaseTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SmoothCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ZCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
    Friend WithEvents SmoothTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SmoothLabel As System.Windows.Forms.Label
End Class
End Namespace
