Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_TinVolume
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
    Friend WithEvents SurfaceWizard As ETwizard.Wizard
    Friend WithEvents ResultPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
	Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents Step1Label As System.Windows.Forms.Label
    Public WithEvents Step0Label As System.Windows.Forms.Label
    Public WithEvents Step2Label As System.Windows.Forms.Label
    Friend WithEvents LevelTextBox As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETS_TinVolume))
        Me.SurfaceWizard = New ETwizard.Wizard
        Me.ResultPage = New ETwizard.WizardPage
        Me.LevelTextBox = New System.Windows.Forms.TextBox
        Me.Step2Label = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.Step1Label = New System.Windows.Forms.Label
        Me.Step0Label = New System.Windows.Forms.Label
        Me.SurfaceWizard.SuspendLayout()
        Me.ResultPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'SurfaceWizard
        '
        Me.SurfaceWizard.Controls.Add(Me.ResultPage)
        Me.SurfaceWizard.HelpTitle = "Höhenfläche laden"
        Me.SurfaceWizard.Location = New System.Drawing.Point(12, 12)
        Me.SurfaceWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.Name = "Wizard1"
        Me.SurfaceWizard.Pages.Add(Me.ResultPage)
        Me.SurfaceWizard.Size = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.StartItemIndex = 0
        Me.SurfaceWizard.TabIndex = 0
        '
        'ResultPage
        '
        Me.ResultPage.BackEnabled = True
        Me.ResultPage.Controls.Add(Me.LevelTextBox)
        Me.ResultPage.Controls.Add(Me.Step2Label)
        Me.ResultPage.Controls.Add(Me.cmdResultShape)
        Me.ResultPage.Controls.Add(Me.txtResult)
        Me.ResultPage.Controls.Add(Me.cmbLay)
        Me.ResultPage.Controls.Add(Me.Step1Label)
        Me.ResultPage.Controls.Add(Me.Step0Label)
        Me.ResultPage.FinishEnabled = True
        Me.ResultPage.HelpText = "Wählen Sie die gewünschten Layer und geben Sie die gewünschten Ausgabetabelle an."& _
            ""
        Me.ResultPage.Location = New System.Drawing.Point(0, 50)
        Me.ResultPage.Name = "WizardPage1"
        Me.ResultPage.NextEnabled = False
        Me.ResultPage.Size = New System.Drawing.Size(285, 200)
        Me.ResultPage.TabIndex = 21
        Me.ResultPage.TabStop = False
        '
        'LevelTextBox
        '
        Me.LevelTextBox.Location = New System.Drawing.Point(18, 162)
        Me.LevelTextBox.Name = "txtLevel"
        Me.LevelTextBox.Size = New System.Drawing.Size(220, 20)
        Me.LevelTextBox.TabIndex = 21
        Me.LevelTextBox.Text = "9999"
        Me.LevelTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.LevelTextBox.Visible = False
        '
        'Step2Label
        '
        Me.Step2Label.BackColor = System.Drawing.SystemColors.Control
        Me.Step2Label.Cursor = System.Windows.Forms.Cursors.Default
        Me.Step2Label.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Step2Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Step2Label.Location = New System.Drawing.Point(15, 142)
        Me.Step2Label.Name = "labS2"
        Me.Step2Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Step2Label.Size = New System.Drawing.Size(254, 17)
        Me.Step2Label.TabIndex = 20
        Me.Step2Label.Text = "Level for no Data"
        Me.Step2Label.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 102)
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
        Me.txtResult.Location = New System.Drawing.Point(18, 102)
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
        'Step1Label
        '
        Me.Step1Label.BackColor = System.Drawing.SystemColors.Control
        Me.Step1Label.Cursor = System.Windows.Forms.Cursors.Default
        Me.Step1Label.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Step1Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Step1Label.Location = New System.Drawing.Point(15, 82)
        Me.Step1Label.Name = "labS1"
        Me.Step1Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Step1Label.Size = New System.Drawing.Size(254, 17)
        Me.Step1Label.TabIndex = 16
        Me.Step1Label.Text = "Result Filename"
        Me.Step1Label.Visible = False
        '
        'Step0Label
        '
        Me.Step0Label.BackColor = System.Drawing.SystemColors.Control
        Me.Step0Label.Cursor = System.Windows.Forms.Cursors.Default
        Me.Step0Label.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Step0Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Step0Label.Location = New System.Drawing.Point(15, 25)
        Me.Step0Label.Name = "labS0"
        Me.Step0Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Step0Label.Size = New System.Drawing.Size(220, 17)
        Me.Step0Label.TabIndex = 15
        Me.Step0Label.Text = "Select Surface Layer:"
        '
        'frmETS_TinVolume
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.SurfaceWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETS_TinVolume"
        Me.Text = "Volume in tin Zone"
        Me.SurfaceWizard.ResumeLayout(False)
        Me.ResultPage.ResumeLayout(False)
        Me.ResultPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
End Namespace
