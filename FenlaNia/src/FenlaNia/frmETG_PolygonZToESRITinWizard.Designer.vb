Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_PolygonZToESRITinWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_PolygonZToESRITinWizard))
        Me.SetupWizard = New ETwizard.Wizard
        Me.FirstPage = New ETwizard.WizardPage
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.LayerComboBox = New System.Windows.Forms.ComboBox
        Me.StepOneLabel = New System.Windows.Forms.Label
        Me.StepZeroLabel = New System.Windows.Forms.Label
        Me.SetupWizard.SuspendLayout()
        Me.FirstPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'SetupWizard
        '
        Me.SetupWizard.Controls.Add(Me.FirstPage)
        Me.SetupWizard.HelpTitle = "Polygon Z to ESRI Tin Wizard"
        Me.SetupWizard.Location = New System.Drawing.Point(12, 12)
        Me.SetupWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.SetupWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.SetupWizard.Name = "Wizard1"
        Me.SetupWizard.Pages.Add(Me.FirstPage)
        Me.SetupWizard.Size = New System.Drawing.Size(460, 290)
        Me.SetupWizard.StartItemIndex = 0
        Me.SetupWizard.TabIndex = 0
        '
        'FirstPage
        '
        Me.FirstPage.BackEnabled = False
        Me.FirstPage.Controls.Add(Me.cmdResultShape)
        Me.FirstPage.Controls.Add(Me.txtResult)
        Me.FirstPage.Controls.Add(Me.LayerComboBox)
        Me.FirstPage.Controls.Add(Me.StepOneLabel)
        Me.FirstPage.Controls.Add(Me.StepZeroLabel)
        Me.FirstPage.FinishEnabled = False
        Me.FirstPage.HelpText = "This wizard will convert a z polygon layer to an ESRI tin dataset. In page are t" & _
            "he tin dataset output details."
        Me.FirstPage.Location = New System.Drawing.Point(0, 50)
        Me.FirstPage.Name = "WizardPage1"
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
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 149)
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
        Me.txtResult.Location = New System.Drawing.Point(18, 149)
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
        Me.LayerComboBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LayerComboBox.Location = New System.Drawing.Point(18, 55)
        Me.LayerComboBox.Name = "cmbLay"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(251, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'StepOneLabel
        '
        Me.StepOneLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StepOneLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepOneLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepOneLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepOneLabel.Location = New System.Drawing.Point(15, 113)
        Me.StepOneLabel.Name = "labS1"
        Me.StepOneLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepOneLabel.Size = New System.Drawing.Size(254, 17)
        Me.StepOneLabel.TabIndex = 16
        Me.StepOneLabel.Text = "2.  Describe the output Tin polygon layer"
        Me.StepOneLabel.Visible = False
        '
        'StepZeroLabel
        '
        Me.StepZeroLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StepZeroLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepZeroLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepZeroLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepZeroLabel.Location = New System.Drawing.Point(15, 25)
        Me.StepZeroLabel.Name = "labS0"
        Me.StepZeroLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepZeroLabel.Size = New System.Drawing.Size(177, 17)
        Me.StepZeroLabel.TabIndex = 15
        Me.StepZeroLabel.Text = "1.  Choose a input Z Polygon layer "
        '
        'frmETG_PolygonZToESRITinWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.SetupWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_PolygonZToESRITinWizard"
        Me.Text = "Polygon Z to ESRI Tin Wizard"
        Me.SetupWizard.ResumeLayout(False)
        Me.FirstPage.ResumeLayout(False)
        Me.FirstPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SetupWizard As ETwizard.Wizard
    Friend WithEvents FirstPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents StepOneLabel As System.Windows.Forms.Label
    Public WithEvents StepZeroLabel As System.Windows.Forms.Label
End Class
End Namespace
