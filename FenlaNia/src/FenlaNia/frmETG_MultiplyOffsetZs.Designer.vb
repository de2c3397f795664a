Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_MultiplyOffsetZs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_MultiplyOffsetZs))
        Me.MainWizard = New ETwizard.Wizard
        Me.FirstPage = New ETwizard.WizardPage
        Me.OffsetTextBox = New System.Windows.Forms.TextBox
        Me.labOffset = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.MainWizard.SuspendLayout()
        Me.FirstPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.FirstPage)
        Me.MainWizard.HelpTitle = "Multiply Offset Zs"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.FirstPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'FirstPage
        '
        Me.FirstPage.BackEnabled = True
        Me.FirstPage.Controls.Add(Me.OffsetTextBox)
        Me.FirstPage.Controls.Add(Me.labOffset)
        Me.FirstPage.Controls.Add(Me.cmdResultShape)
        Me.FirstPage.Controls.Add(Me.txtResult)
        Me.FirstPage.Controls.Add(Me.cmbLay)
        Me.FirstPage.Controls.Add(Me.labS1)
        Me.FirstPage.Controls.Add(Me.labS0)
        Me.FirstPage.FinishEnabled = True
        Me.FirstPage.HelpText = "This tool will multiply the Z values of z-aware polylines or polygons by the give" & _
            "n offset value."
        Me.FirstPage.Location = New System.Drawing.Point(0, 50)
        Me.FirstPage.Name = "WizardPage1"
        Me.FirstPage.NextEnabled = False
        Me.FirstPage.Size = New System.Drawing.Size(285, 200)
        Me.FirstPage.TabIndex = 21
        Me.FirstPage.TabStop = False
        '
        'OffsetTextBox
        '
        Me.OffsetTextBox.Location = New System.Drawing.Point(91, 144)
        Me.OffsetTextBox.Name = "txtOffset"
        Me.OffsetTextBox.Size = New System.Drawing.Size(97, 20)
        Me.OffsetTextBox.TabIndex = 21
        Me.OffsetTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.OffsetTextBox.Visible = False
        '
        'labOffset
        '
        Me.labOffset.BackColor = System.Drawing.SystemColors.Control
        Me.labOffset.Cursor = System.Windows.Forms.Cursors.Default
        Me.labOffset.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labOffset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labOffset.Location = New System.Drawing.Point(15, 147)
        Me.labOffset.Name = "labOffset"
        Me.labOffset.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labOffset.Size = New System.Drawing.Size(70, 17)
        Me.labOffset.TabIndex = 20
        Me.labOffset.Text = "Offset:"
        Me.labOffset.Visible = False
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
        Me.cmbLay.Size = New System.Drawing.Size(251, 22)
        Me.cmbLay.TabIndex = 17
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(15, 82)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = "Where the Output FeatureClass will be saved:"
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
        Me.labS0.Text = "InputLayer (3D Feature Layer):"
        '
        'frmETG_MultiplyOffsetZs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_MultiplyOffsetZs"
        Me.Text = "Multiply Offset Zs"
        Me.MainWizard.ResumeLayout(False)
        Me.FirstPage.ResumeLayout(False)
        Me.FirstPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents FirstPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Friend WithEvents OffsetTextBox As System.Windows.Forms.TextBox
    Public WithEvents labOffset As System.Windows.Forms.Label
End Class
End Namespace
