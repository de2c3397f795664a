Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_ClipRasterEnvelope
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

    'Hinweis: Die folgende Prozedur wird vom Windows Form-Designer benötigt.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_ClipRasterEnvelope))
        Me.MainWizard = New ETwizard.Wizard
        Me.LayerPage = New ETwizard.WizardPage
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.labS4 = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.ExtentPage = New ETwizard.WizardPage
        Me._txtYmax = New System.Windows.Forms.TextBox
        Me._txtYmin = New System.Windows.Forms.TextBox
        Me._txtXmax = New System.Windows.Forms.TextBox
        Me._txtXmin = New System.Windows.Forms.TextBox
        Me._lblYmax = New System.Windows.Forms.Label
        Me._lblYmin = New System.Windows.Forms.Label
        Me._lblXmax = New System.Windows.Forms.Label
        Me._lblXmin = New System.Windows.Forms.Label
        Me.cmbLayExtent = New System.Windows.Forms.ComboBox
        Me.labS0 = New System.Windows.Forms.Label
        Me.MainWizard.SuspendLayout()
        Me.LayerPage.SuspendLayout()
        Me.ExtentPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.LayerPage)
        Me.MainWizard.Controls.Add(Me.ExtentPage)
        Me.MainWizard.HelpTitle = "Clip by Envelope"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.LayerPage)
        Me.MainWizard.Pages.Add(Me.ExtentPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'LayerPage
        '
        Me.LayerPage.BackEnabled = True
        Me.LayerPage.Controls.Add(Me.cmbLay)
        Me.LayerPage.Controls.Add(Me.Label1)
        Me.LayerPage.Controls.Add(Me.cmbFormat)
        Me.LayerPage.Controls.Add(Me.labS4)
        Me.LayerPage.Controls.Add(Me.cmdResultShape)
        Me.LayerPage.Controls.Add(Me.txtResult)
        Me.LayerPage.Controls.Add(Me.labS1)
        Me.LayerPage.FinishEnabled = False
        Me.LayerPage.HelpText = "General input information of the conversion"
        Me.LayerPage.Location = New System.Drawing.Point(0, 50)
        Me.LayerPage.Name = "WizardPage1"
        Me.LayerPage.NextEnabled = False
        Me.LayerPage.Size = New System.Drawing.Size(285, 200)
        Me.LayerPage.TabIndex = 21
        Me.LayerPage.TabStop = False
        '
        'cmbLay
        '
        Me.cmbLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(15, 33)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(254, 22)
        Me.cmbLay.TabIndex = 23
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(15, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(177, 17)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Input Raster :"
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFormat.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormat.Location = New System.Drawing.Point(18, 159)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFormat.Size = New System.Drawing.Size(248, 22)
        Me.cmbFormat.TabIndex = 21
        '
        'labS4
        '
        Me.labS4.BackColor = System.Drawing.SystemColors.Control
        Me.labS4.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS4.Location = New System.Drawing.Point(15, 137)
        Me.labS4.Name = "labS4"
        Me.labS4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS4.Size = New System.Drawing.Size(163, 19)
        Me.labS4.TabIndex = 20
        Me.labS4.Text = "Choose Output Format :"
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 98)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 19
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = False
        '
        'txtResult
        '
        Me.txtResult.AcceptsReturn = True
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtResult.Enabled = False
        Me.txtResult.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(15, 99)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(223, 20)
        Me.txtResult.TabIndex = 18
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(12, 79)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = "Name of Output Raster :"
        '
        'ExtentPage
        '
        Me.ExtentPage.BackEnabled = True
        Me.ExtentPage.Controls.Add(Me._txtYmax)
        Me.ExtentPage.Controls.Add(Me._txtYmin)
        Me.ExtentPage.Controls.Add(Me._txtXmax)
        Me.ExtentPage.Controls.Add(Me._txtXmin)
        Me.ExtentPage.Controls.Add(Me._lblYmax)
        Me.ExtentPage.Controls.Add(Me._lblYmin)
        Me.ExtentPage.Controls.Add(Me._lblXmax)
        Me.ExtentPage.Controls.Add(Me._lblXmin)
        Me.ExtentPage.Controls.Add(Me.cmbLayExtent)
        Me.ExtentPage.Controls.Add(Me.labS0)
        Me.ExtentPage.FinishEnabled = False
        Me.ExtentPage.HelpText = "Specify values for Envelope"
        Me.ExtentPage.Location = New System.Drawing.Point(0, 50)
        Me.ExtentPage.Name = "WizardPage2"
        Me.ExtentPage.NextEnabled = False
        Me.ExtentPage.Size = New System.Drawing.Size(285, 200)
        Me.ExtentPage.TabIndex = 22
        Me.ExtentPage.TabStop = False
        '
        '_txtYmax
        '
        Me._txtYmax.Location = New System.Drawing.Point(102, 77)
        Me._txtYmax.Name = "txtYmax"
        Me._txtYmax.Size = New System.Drawing.Size(85, 20)
        Me._txtYmax.TabIndex = 50
        Me._txtYmax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        '_txtYmin
        '
        Me._txtYmin.Location = New System.Drawing.Point(102, 154)
        Me._txtYmin.Name = "txtYmin"
        Me._txtYmin.Size = New System.Drawing.Size(85, 20)
        Me._txtYmin.TabIndex = 49
        Me._txtYmin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        '_txtXmax
        '
        Me._txtXmax.Location = New System.Drawing.Point(153, 112)
        Me._txtXmax.Name = "txtXmax"
        Me._txtXmax.Size = New System.Drawing.Size(85, 20)
        Me._txtXmax.TabIndex = 48
        Me._txtXmax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        '_txtXmin
        '
        Me._txtXmin.Location = New System.Drawing.Point(56, 112)
        Me._txtXmin.Name = "txtXmin"
        Me._txtXmin.Size = New System.Drawing.Size(85, 20)
        Me._txtXmin.TabIndex = 47
        Me._txtXmin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        '_lblYmax
        '
        Me._lblYmax.AutoSize = True
        Me._lblYmax.Location = New System.Drawing.Point(59, 80)
        Me._lblYmax.Name = "lblYmax"
        Me._lblYmax.Size = New System.Drawing.Size(40, 13)
        Me._lblYmax.TabIndex = 46
        Me._lblYmax.Text = "Y max:"
        '
        '_lblYmin
        '
        Me._lblYmin.AutoSize = True
        Me._lblYmin.Location = New System.Drawing.Point(59, 157)
        Me._lblYmin.Name = "lblYmin"
        Me._lblYmin.Size = New System.Drawing.Size(37, 13)
        Me._lblYmin.TabIndex = 45
        Me._lblYmin.Text = "Y min:"
        '
        '_lblXmax
        '
        Me._lblXmax.AutoSize = True
        Me._lblXmax.Location = New System.Drawing.Point(244, 115)
        Me._lblXmax.Name = "lblXmax"
        Me._lblXmax.Size = New System.Drawing.Size(40, 13)
        Me._lblXmax.TabIndex = 44
        Me._lblXmax.Text = "X max:"
        '
        '_lblXmin
        '
        Me._lblXmin.AutoSize = True
        Me._lblXmin.Location = New System.Drawing.Point(11, 115)
        Me._lblXmin.Name = "lblXmin"
        Me._lblXmin.Size = New System.Drawing.Size(37, 13)
        Me._lblXmin.TabIndex = 43
        Me._lblXmin.Text = "X min:"
        '
        'cmbLayExtent
        '
        Me.cmbLayExtent.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLayExtent.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLayExtent.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLayExtent.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLayExtent.Location = New System.Drawing.Point(165, 19)
        Me.cmbLayExtent.Name = "cmbLayExtent"
        Me.cmbLayExtent.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLayExtent.Size = New System.Drawing.Size(109, 22)
        Me.cmbLayExtent.TabIndex = 19
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(10, 22)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(177, 17)
        Me.labS0.TabIndex = 18
        Me.labS0.Text = "Use extent of this layer :"
        '
        'frmETG_ClipRasterEnvelope
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_ClipRasterEnvelope"
        Me.Text = "Clip by Envelope"
        Me.MainWizard.ResumeLayout(False)
        Me.LayerPage.ResumeLayout(False)
        Me.LayerPage.PerformLayout()
        Me.ExtentPage.ResumeLayout(False)
        Me.ExtentPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents LayerPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents labS4 As System.Windows.Forms.Label
    Friend WithEvents ExtentPage As ETwizard.WizardPage
    Public WithEvents cmbLayExtent As System.Windows.Forms.ComboBox
    Public WithEvents labS0 As System.Windows.Forms.Label
    Friend WithEvents _txtYmax As System.Windows.Forms.TextBox
    Friend WithEvents _txtYmin As System.Windows.Forms.TextBox
    Friend WithEvents _txtXmax As System.Windows.Forms.TextBox
    Friend WithEvents _txtXmin As System.Windows.Forms.TextBox
    Friend WithEvents _lblYmax As System.Windows.Forms.Label
    Friend WithEvents _lblYmin As System.Windows.Forms.Label
    Friend WithEvents _lblXmax As System.Windows.Forms.Label
    Friend WithEvents _lblXmin As System.Windows.Forms.Label
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
