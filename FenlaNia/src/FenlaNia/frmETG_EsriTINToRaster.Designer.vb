Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_EsriTINToRaster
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_EsriTINToRaster))
        Me.SurfaceWizard = New ETwizard.Wizard()
        Me.SettingsPage = New ETwizard.WizardPage()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.labS4 = New System.Windows.Forms.Label()
        Me.cmdResultShape = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.cmbLay = New System.Windows.Forms.ComboBox()
        Me.labS1 = New System.Windows.Forms.Label()
        Me.labS0 = New System.Windows.Forms.Label()
        Me.ResultPage = New ETwizard.WizardPage()
        Me.UnitsLabel = New System.Windows.Forms.Label()
        Me.CellSizeTextBox = New System.Windows.Forms.TextBox()
        Me.labS2 = New System.Windows.Forms.Label()
        Me.SurfaceWizard.SuspendLayout()
        Me.SettingsPage.SuspendLayout()
        Me.ResultPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'SurfaceWizard
        '
        Me.SurfaceWizard.Controls.Add(Me.SettingsPage)
        Me.SurfaceWizard.Controls.Add(Me.ResultPage)
        Me.SurfaceWizard.HelpTitle = "ETG - Esri TIN to Raster"
        Me.SurfaceWizard.Location = New System.Drawing.Point(12, 12)
        Me.SurfaceWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.Name = "SurfaceWizard"
        Me.SurfaceWizard.Pages.Add(Me.SettingsPage)
        Me.SurfaceWizard.Pages.Add(Me.ResultPage)
        Me.SurfaceWizard.Size = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.StartItemIndex = 0
        Me.SurfaceWizard.TabIndex = 0
        '
        'SettingsPage
        '
        Me.SettingsPage.BackEnabled = True
        Me.SettingsPage.Controls.Add(Me.cmbFormat)
        Me.SettingsPage.Controls.Add(Me.labS4)
        Me.SettingsPage.Controls.Add(Me.cmdResultShape)
        Me.SettingsPage.Controls.Add(Me.txtResult)
        Me.SettingsPage.Controls.Add(Me.cmbLay)
        Me.SettingsPage.Controls.Add(Me.labS1)
        Me.SettingsPage.Controls.Add(Me.labS0)
        Me.SettingsPage.FinishEnabled = False
        Me.SettingsPage.HelpText = "Choose the DEM creation options you want.  When finished, click the Next button " & _
            "to create the DEM."
        Me.SettingsPage.Location = New System.Drawing.Point(0, 50)
        Me.SettingsPage.Name = "SettingsPage"
        Me.SettingsPage.NextEnabled = False
        Me.SettingsPage.Size = New System.Drawing.Size(285, 200)
        Me.SettingsPage.TabIndex = 21
        Me.SettingsPage.TabStop = False
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFormat.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormat.Location = New System.Drawing.Point(15, 161)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFormat.Size = New System.Drawing.Size(223, 22)
        Me.cmbFormat.TabIndex = 21
        Me.cmbFormat.Visible = False
        '
        'labS4
        '
        Me.labS4.BackColor = System.Drawing.SystemColors.Control
        Me.labS4.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS4.Location = New System.Drawing.Point(15, 141)
        Me.labS4.Name = "labS4"
        Me.labS4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS4.Size = New System.Drawing.Size(254, 17)
        Me.labS4.TabIndex = 20
        Me.labS4.Text = "Choose desired output file format:"
        Me.labS4.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 103)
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
        Me.txtResult.Location = New System.Drawing.Point(15, 104)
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
        Me.cmbLay.Location = New System.Drawing.Point(15, 45)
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
        Me.labS1.Location = New System.Drawing.Point(15, 84)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = "Type raster name or browse to select a name:"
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
        Me.labS0.Size = New System.Drawing.Size(177, 17)
        Me.labS0.TabIndex = 15
        Me.labS0.Text = "Choose the input surface layer:"
        '
        'ResultPage
        '
        Me.ResultPage.BackEnabled = True
        Me.ResultPage.Controls.Add(Me.UnitsLabel)
        Me.ResultPage.Controls.Add(Me.CellSizeTextBox)
        Me.ResultPage.Controls.Add(Me.labS2)
        Me.ResultPage.FinishEnabled = False
        Me.ResultPage.HelpText = "Choose the DEM creation options you want.  When finished, click the Next button " & _
            "to create the DEM."
        Me.ResultPage.Location = New System.Drawing.Point(0, 50)
        Me.ResultPage.Name = "ResultPage"
        Me.ResultPage.NextEnabled = False
        Me.ResultPage.Size = New System.Drawing.Size(285, 200)
        Me.ResultPage.TabIndex = 22
        Me.ResultPage.TabStop = False
        '
        'UnitsLabel
        '
        Me.UnitsLabel.AutoSize = True
        Me.UnitsLabel.Location = New System.Drawing.Point(220, 22)
        Me.UnitsLabel.Name = "UnitsLabel"
        Me.UnitsLabel.Size = New System.Drawing.Size(33, 13)
        Me.UnitsLabel.TabIndex = 28
        Me.UnitsLabel.Text = "meters"
        '
        'CellSizeTextBox
        '
        Me.CellSizeTextBox.Location = New System.Drawing.Point(148, 19)
        Me.CellSizeTextBox.Name = "CellSizeTextBox"
        Me.CellSizeTextBox.Size = New System.Drawing.Size(66, 20)
        Me.CellSizeTextBox.TabIndex = 26
        Me.CellSizeTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(21, 22)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(103, 16)
        Me.labS2.TabIndex = 18
        Me.labS2.Text = "Cell size:"
        '
        'frmETG_EsriTINToRaster
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.SurfaceWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_EsriTINToRaster"
        Me.Text = "ETG - Esri TIN to Raster"
        Me.SurfaceWizard.ResumeLayout(False)
        Me.SettingsPage.ResumeLayout(False)
        Me.SettingsPage.PerformLayout()
        Me.ResultPage.ResumeLayout(False)
        Me.ResultPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SurfaceWizard As ETwizard.Wizard
    Friend WithEvents SettingsPage As ETwizard.WizardPage
    Friend WithEvents ResultPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents labS2 As System.Windows.Forms.Label
    Friend WithEvents UnitsLabel As System.Windows.Forms.Label
    Friend WithEvents CellSizeTextBox As System.Windows.Forms.TextBox
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents labS4 As System.Windows.Forms.Label
End Class
End Namespace
