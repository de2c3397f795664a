Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_FlowAccDinf
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_FlowAccDinf))
        Me.MainWizard = New ETwizard.Wizard
        Me.FirstPage = New ETwizard.WizardPage
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.labS2 = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.SecondPage = New ETwizard.WizardPage
        Me.labS3 = New System.Windows.Forms.Label
        Me.UseD8CheckBox = New System.Windows.Forms.CheckBox
        Me.ThresholdTextBox = New System.Windows.Forms.TextBox
        Me.labS4 = New System.Windows.Forms.Label
        Me.labS5 = New System.Windows.Forms.Label
        Me.cmbLay1 = New System.Windows.Forms.ComboBox
        Me.MainWizard.SuspendLayout()
        Me.FirstPage.SuspendLayout()
        Me.SecondPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.FirstPage)
        Me.MainWizard.Controls.Add(Me.SecondPage)
        Me.MainWizard.HelpTitle = "ET GeoWizards | Local Hydrology | Flow Accumulation"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.FirstPage)
        Me.MainWizard.Pages.Add(Me.SecondPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'FirstPage
        '
        Me.FirstPage.BackEnabled = True
        Me.FirstPage.Controls.Add(Me.cmbFormat)
        Me.FirstPage.Controls.Add(Me.labS2)
        Me.FirstPage.Controls.Add(Me.cmdResultShape)
        Me.FirstPage.Controls.Add(Me.txtResult)
        Me.FirstPage.Controls.Add(Me.cmbLay)
        Me.FirstPage.Controls.Add(Me.labS1)
        Me.FirstPage.Controls.Add(Me.labS0)
        Me.FirstPage.FinishEnabled = False
        Me.FirstPage.HelpText = "Flow Accumulation (D-Infinity)"
        Me.FirstPage.Location = New System.Drawing.Point(0, 50)
        Me.FirstPage.Name = "WizardPage1"
        Me.FirstPage.NextEnabled = False
        Me.FirstPage.Size = New System.Drawing.Size(285, 200)
        Me.FirstPage.TabIndex = 21
        Me.FirstPage.TabStop = False
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFormat.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormat.Location = New System.Drawing.Point(174, 146)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFormat.Size = New System.Drawing.Size(104, 22)
        Me.cmbFormat.TabIndex = 21
        Me.cmbFormat.Visible = False
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(7, 149)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(162, 19)
        Me.labS2.TabIndex = 20
        Me.labS2.Text = "Storage format:"
        Me.labS2.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(253, 100)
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
        Me.txtResult.Location = New System.Drawing.Point(9, 101)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(238, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'cmbLay
        '
        Me.cmbLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(10, 36)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(268, 22)
        Me.cmbLay.TabIndex = 17
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(6, 81)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = "New name for result grid layer:"
        Me.labS1.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(6, 16)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(177, 17)
        Me.labS0.TabIndex = 15
        Me.labS0.Text = "Flow direction grid layer:"
        '
        'SecondPage
        '
        Me.SecondPage.BackEnabled = True
        Me.SecondPage.Controls.Add(Me.labS3)
        Me.SecondPage.Controls.Add(Me.UseD8CheckBox)
        Me.SecondPage.Controls.Add(Me.ThresholdTextBox)
        Me.SecondPage.Controls.Add(Me.labS4)
        Me.SecondPage.Controls.Add(Me.labS5)
        Me.SecondPage.Controls.Add(Me.cmbLay1)
        Me.SecondPage.FinishEnabled = False
        Me.SecondPage.HelpText = "Flow Accumulation (D-Infinity)"
        Me.SecondPage.Location = New System.Drawing.Point(0, 50)
        Me.SecondPage.Name = "WizardPage2"
        Me.SecondPage.NextEnabled = False
        Me.SecondPage.Size = New System.Drawing.Size(285, 200)
        Me.SecondPage.TabIndex = 22
        Me.SecondPage.TabStop = False
        '
        'labS3
        '
        Me.labS3.BackColor = System.Drawing.SystemColors.Control
        Me.labS3.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS3.Location = New System.Drawing.Point(6, 30)
        Me.labS3.Name = "labS3"
        Me.labS3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS3.Size = New System.Drawing.Size(214, 35)
        Me.labS3.TabIndex = 44
        Me.labS3.Text = "Saved grid layer has a value 1 appended at the end of its name"
        '
        'UseD8CheckBox
        '
        Me.UseD8CheckBox.AutoSize = True
        Me.UseD8CheckBox.Checked = True
        Me.UseD8CheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseD8CheckBox.Location = New System.Drawing.Point(250, 40)
        Me.UseD8CheckBox.Name = "chkUseD8"
        Me.UseD8CheckBox.Size = New System.Drawing.Size(15, 14)
        Me.UseD8CheckBox.TabIndex = 43
        Me.UseD8CheckBox.UseVisualStyleBackColor = True
        '
        'ThresholdTextBox
        '
        Me.ThresholdTextBox.Location = New System.Drawing.Point(180, 90)
        Me.ThresholdTextBox.Name = "txtThreshhold"
        Me.ThresholdTextBox.Size = New System.Drawing.Size(91, 20)
        Me.ThresholdTextBox.TabIndex = 35
        Me.ThresholdTextBox.Text = "0"
        Me.ThresholdTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labS4
        '
        Me.labS4.BackColor = System.Drawing.SystemColors.Control
        Me.labS4.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS4.Location = New System.Drawing.Point(6, 80)
        Me.labS4.Name = "labS4"
        Me.labS4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS4.Size = New System.Drawing.Size(165, 29)
        Me.labS4.TabIndex = 20
        Me.labS4.Text = "Use flow accumulation values as input with threshhold value of:"
        '
        'labS5
        '
        Me.labS5.BackColor = System.Drawing.SystemColors.Control
        Me.labS5.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS5.Location = New System.Drawing.Point(6, 130)
        Me.labS5.Name = "labS5"
        Me.labS5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS5.Size = New System.Drawing.Size(177, 20)
        Me.labS5.TabIndex = 19
        Me.labS5.Text = "Flow accumulation grid layer:"
        '
        'cmbLay1
        '
        Me.cmbLay1.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay1.Location = New System.Drawing.Point(9, 153)
        Me.cmbLay1.Name = "cmbLay1"
        Me.cmbLay1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay1.Size = New System.Drawing.Size(262, 22)
        Me.cmbLay1.TabIndex = 18
        '
        'frmETG_FlowAccDinf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_FlowAccDinf"
        Me.Text = "Flow Accumulation (D-Infinity)"
        Me.MainWizard.ResumeLayout(False)
        Me.FirstPage.ResumeLayout(False)
        Me.FirstPage.PerformLayout()
        Me.SecondPage.ResumeLayout(False)
        Me.SecondPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents FirstPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents labS2 As System.Windows.Forms.Label
    Friend WithEvents SecondPage As ETwizard.WizardPage
    Public WithEvents labS5 As System.Windows.Forms.Label
    Public WithEvents cmbLay1 As System.Windows.Forms.ComboBox
    Public WithEvents labS4 As System.Windows.Forms.Label
    Friend WithEvents ThresholdTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UseD8CheckBox As System.Windows.Forms.CheckBox
    Public WithEvents labS3 As System.Windows.Forms.Label
End Class
End Namespace
