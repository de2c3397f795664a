Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_CleanBoundaries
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_CleanBoundaries))
        Me.Wizard = New ETwizard.Wizard
        Me.WizardPage = New ETwizard.WizardPage
        Me.NeighborGroup = New System.Windows.Forms.GroupBox
        Me.Op5Radio = New System.Windows.Forms.RadioButton
        Me.Op3Radio = New System.Windows.Forms.RadioButton
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.labS4 = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.Wizard.SuspendLayout()
        Me.WizardPage.SuspendLayout()
        Me.NeighborGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'Wizard
        '
        Me.Wizard.Controls.Add(Me.WizardPage)
        Me.Wizard.HelpTitle = "pippo"
        Me.Wizard.Location = New System.Drawing.Point(12, 12)
        Me.Wizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.Wizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.Wizard.Name = "Wizard1"
        Me.Wizard.Pages.Add(Me.WizardPage)
        Me.Wizard.Size = New System.Drawing.Size(460, 290)
        Me.Wizard.StartItemIndex = 0
        Me.Wizard.TabIndex = 0
        '
        'WizardPage
        '
        Me.WizardPage.BackEnabled = True
        Me.WizardPage.Controls.Add(Me.NeighborGroup)
        Me.WizardPage.Controls.Add(Me.cmbFormat)
        Me.WizardPage.Controls.Add(Me.labS4)
        Me.WizardPage.Controls.Add(Me.cmdResultShape)
        Me.WizardPage.Controls.Add(Me.txtResult)
        Me.WizardPage.Controls.Add(Me.cmbLay)
        Me.WizardPage.Controls.Add(Me.labS1)
        Me.WizardPage.Controls.Add(Me.labS0)
        Me.WizardPage.FinishEnabled = False
        Me.WizardPage.HelpText = "pap"
        Me.WizardPage.Location = New System.Drawing.Point(0, 50)
        Me.WizardPage.Name = "WizardPage1"
        Me.WizardPage.NextEnabled = False
        Me.WizardPage.Size = New System.Drawing.Size(285, 200)
        Me.WizardPage.TabIndex = 21
        Me.WizardPage.TabStop = False
        '
        'NeighborGroup
        '
        Me.NeighborGroup.Controls.Add(Me.Op5Radio)
        Me.NeighborGroup.Controls.Add(Me.Op3Radio)
        Me.NeighborGroup.Location = New System.Drawing.Point(15, 145)
        Me.NeighborGroup.Name = "fraNeighbor"
        Me.NeighborGroup.Size = New System.Drawing.Size(255, 49)
        Me.NeighborGroup.TabIndex = 22
        Me.NeighborGroup.TabStop = False
        Me.NeighborGroup.Text = "Neighbor"
        Me.NeighborGroup.Visible = False
        '
        'Op5Radio
        '
        Me.Op5Radio.AutoSize = True
        Me.Op5Radio.Location = New System.Drawing.Point(150, 19)
        Me.Op5Radio.Name = "op5"
        Me.Op5Radio.Size = New System.Drawing.Size(48, 17)
        Me.Op5Radio.TabIndex = 1
        Me.Op5Radio.TabStop = True
        Me.Op5Radio.Text = "nine"
        Me.Op5Radio.UseVisualStyleBackColor = True
        '
        'Op3Radio
        '
        Me.Op3Radio.AutoSize = True
        Me.Op3Radio.Location = New System.Drawing.Point(34, 19)
        Me.Op3Radio.Name = "op3"
        Me.Op3Radio.Size = New System.Drawing.Size(48, 17)
        Me.Op3Radio.TabIndex = 0
        Me.Op3Radio.TabStop = True
        Me.Op3Radio.Text = "Four"
        Me.Op3Radio.UseVisualStyleBackColor = True
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFormat.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormat.Location = New System.Drawing.Point(183, 115)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFormat.Size = New System.Drawing.Size(86, 22)
        Me.cmbFormat.TabIndex = 21
        Me.cmbFormat.Visible = False
        '
        'labS4
        '
        Me.labS4.BackColor = System.Drawing.SystemColors.Control
        Me.labS4.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS4.Location = New System.Drawing.Point(15, 118)
        Me.labS4.Name = "labS4"
        Me.labS4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS4.Size = New System.Drawing.Size(162, 19)
        Me.labS4.TabIndex = 20
        Me.labS4.Text = "Save Result to format"
        Me.labS4.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 81)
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
        Me.txtResult.Location = New System.Drawing.Point(15, 82)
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
        Me.cmbLay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(15, 30)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(254, 22)
        Me.cmbLay.TabIndex = 17
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(15, 64)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = "Cleaned Watersheds image"
        Me.labS1.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(15, 16)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(177, 17)
        Me.labS0.TabIndex = 15
        Me.labS0.Text = "Source Watersheds image:"
        '
        'frmETG_CleanBoundaries
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.Wizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_CleanBoundaries"
        Me.Text = "Clean Boundaries"
        Me.Wizard.ResumeLayout(False)
        Me.WizardPage.ResumeLayout(False)
        Me.WizardPage.PerformLayout()
        Me.NeighborGroup.ResumeLayout(False)
        Me.NeighborGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Wizard As ETwizard.Wizard
    Friend WithEvents WizardPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents labS4 As System.Windows.Forms.Label
    Friend WithEvents NeighborGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Op5Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Op3Radio As System.Windows.Forms.RadioButton
End Class
End Namespace
