Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_Smooth
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_Smooth))
        Me.MainWizard = New ETwizard.Wizard
        Me.FormatPage = New ETwizard.WizardPage
        Me.NeighborGroup = New System.Windows.Forms.GroupBox
        Me.FiveNeighborRadio = New System.Windows.Forms.RadioButton
        Me.ThreeNeighborRadio = New System.Windows.Forms.RadioButton
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.labS4 = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.MainWizard.SuspendLayout()
        Me.FormatPage.SuspendLayout()
        Me.NeighborGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.FormatPage)
        Me.MainWizard.HelpTitle = "Smooth - Help"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.FormatPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'FormatPage
        '
        Me.FormatPage.BackEnabled = True
        Me.FormatPage.Controls.Add(Me.NeighborGroup)
        Me.FormatPage.Controls.Add(Me.cmbFormat)
        Me.FormatPage.Controls.Add(Me.labS4)
        Me.FormatPage.Controls.Add(Me.cmdResultShape)
        Me.FormatPage.Controls.Add(Me.txtResult)
        Me.FormatPage.Controls.Add(Me.cmbLay)
        Me.FormatPage.Controls.Add(Me.labS1)
        Me.FormatPage.Controls.Add(Me.labS0)
        Me.FormatPage.FinishEnabled = False
        Me.FormatPage.HelpText = "Info intput parameters"
        Me.FormatPage.Location = New System.Drawing.Point(0, 50)
        Me.FormatPage.Name = "WizardPage1"
        Me.FormatPage.NextEnabled = False
        Me.FormatPage.Size = New System.Drawing.Size(285, 200)
        Me.FormatPage.TabIndex = 21
        Me.FormatPage.TabStop = False
        '
        'NeighborGroup
        '
        Me.NeighborGroup.Controls.Add(Me.FiveNeighborRadio)
        Me.NeighborGroup.Controls.Add(Me.ThreeNeighborRadio)
        Me.NeighborGroup.Location = New System.Drawing.Point(15, 145)
        Me.NeighborGroup.Name = "fraNeighbor"
        Me.NeighborGroup.Size = New System.Drawing.Size(255, 49)
        Me.NeighborGroup.TabIndex = 22
        Me.NeighborGroup.TabStop = False
        Me.NeighborGroup.Text = "Neighbor"
        Me.NeighborGroup.Visible = False
        '
        'FiveNeighborRadio
        '
        Me.FiveNeighborRadio.AutoSize = True
        Me.FiveNeighborRadio.Location = New System.Drawing.Point(150, 19)
        Me.FiveNeighborRadio.Name = "op5"
        Me.FiveNeighborRadio.Size = New System.Drawing.Size(48, 17)
        Me.FiveNeighborRadio.TabIndex = 1
        Me.FiveNeighborRadio.TabStop = True
        Me.FiveNeighborRadio.Text = "5 x 5"
        Me.FiveNeighborRadio.UseVisualStyleBackColor = True
        '
        'ThreeNeighborRadio
        '
        Me.ThreeNeighborRadio.AutoSize = True
        Me.ThreeNeighborRadio.Location = New System.Drawing.Point(34, 19)
        Me.ThreeNeighborRadio.Name = "op3"
        Me.ThreeNeighborRadio.Size = New System.Drawing.Size(48, 17)
        Me.ThreeNeighborRadio.TabIndex = 0
        Me.ThreeNeighborRadio.TabStop = True
        Me.ThreeNeighborRadio.Text = "3 x 3"
        Me.ThreeNeighborRadio.UseVisualStyleBackColor = True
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
        Me.labS4.Text = "Format"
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
        Me.labS1.Text = "Output name"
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
        Me.labS0.Text = "Raster layer"
        '
        'frmETG_Smooth
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_Smooth"
        Me.Text = "Smooth - Help"
        Me.MainWizard.ResumeLayout(False)
        Me.FormatPage.ResumeLayout(False)
        Me.FormatPage.PerformLayout()
        Me.NeighborGroup.ResumeLayout(False)
        Me.NeighborGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents FormatPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents labS4 As System.Windows.Forms.Label
    Friend WithEvents NeighborGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FiveNeighborRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ThreeNeighborRadio As System.Windows.Forms.RadioButton
End Class
End Namespace
