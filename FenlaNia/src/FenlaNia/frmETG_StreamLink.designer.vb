Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_StreamLink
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_StreamLink))
        Me.MainWizard = New ETwizard.Wizard()
        Me.LayerPage = New ETwizard.WizardPage()
        Me.cmbRasterLay = New System.Windows.Forms.ComboBox()
        Me.RasterLayerLabel = New System.Windows.Forms.Label()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.FormatLabel = New System.Windows.Forms.Label()
        Me.cmdResultShape = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.LayerComboBox = New System.Windows.Forms.ComboBox()
        Me.ResultLabel = New System.Windows.Forms.Label()
        Me.LayerLabel = New System.Windows.Forms.Label()
        Me.MainWizard.SuspendLayout
        Me.LayerPage.SuspendLayout
        Me.SuspendLayout
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.LayerPage)
        Me.MainWizard.HelpTitle = "General_Format_of_streamlink_grid"
        Me.MainWizard.Location = New System.Drawing.Point(12, 6)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "MainWizard"
        Me.MainWizard.Pages.Add(Me.LayerPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'LayerPage
        '
        Me.LayerPage.BackEnabled = true
        Me.LayerPage.Controls.Add(Me.cmbRasterLay)
        Me.LayerPage.Controls.Add(Me.RasterLayerLabel)
        Me.LayerPage.Controls.Add(Me.cmbFormat)
        Me.LayerPage.Controls.Add(Me.FormatLabel)
        Me.LayerPage.Controls.Add(Me.cmdResultShape)
        Me.LayerPage.Controls.Add(Me.txtResult)
        Me.LayerPage.Controls.Add(Me.LayerComboBox)
        Me.LayerPage.Controls.Add(Me.ResultLabel)
        Me.LayerPage.Controls.Add(Me.LayerLabel)
        Me.LayerPage.FinishEnabled = false
        Me.LayerPage.HelpText = "Determines output streamlink values.Each cell of output grid contains link num"& _ 
    "ber of nearest stream to that cell."
        Me.LayerPage.Location = New System.Drawing.Point(0, 50)
        Me.LayerPage.Name = "LayerPage"
        Me.LayerPage.NextEnabled = false
        Me.LayerPage.Size = New System.Drawing.Size(285, 200)
        Me.LayerPage.TabIndex = 21
        Me.LayerPage.TabStop = false
        '
        'cmbRasterLay
        '
        Me.cmbRasterLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbRasterLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbRasterLay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRasterLay.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmbRasterLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbRasterLay.Location = New System.Drawing.Point(9, 86)
        Me.cmbRasterLay.Name = "cmbRasterLay"
        Me.cmbRasterLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbRasterLay.Size = New System.Drawing.Size(270, 22)
        Me.cmbRasterLay.TabIndex = 23
        Me.cmbRasterLay.Visible = false
        '
        'RasterLayerLabel
        '
        Me.RasterLayerLabel.BackColor = System.Drawing.SystemColors.Control
        Me.RasterLayerLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.RasterLayerLabel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.RasterLayerLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RasterLayerLabel.Location = New System.Drawing.Point(6, 68)
        Me.RasterLayerLabel.Name = "RasterLayerLabel"
        Me.RasterLayerLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RasterLayerLabel.Size = New System.Drawing.Size(209, 15)
        Me.RasterLayerLabel.TabIndex = 22
        Me.RasterLayerLabel.Text = "Raster layer for geomorphic mask grid:"
        Me.RasterLayerLabel.Visible = false
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFormat.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormat.Location = New System.Drawing.Point(165, 161)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFormat.Size = New System.Drawing.Size(114, 22)
        Me.cmbFormat.TabIndex = 21
        Me.cmbFormat.Visible = false
        '
        'FormatLabel
        '
        Me.FormatLabel.BackColor = System.Drawing.SystemColors.Control
        Me.FormatLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormatLabel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.FormatLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormatLabel.Location = New System.Drawing.Point(6, 161)
        Me.FormatLabel.Name = "FormatLabel"
        Me.FormatLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FormatLabel.Size = New System.Drawing.Size(127, 36)
        Me.FormatLabel.TabIndex = 20
        Me.FormatLabel.Text = "Output format type:"
        Me.FormatLabel.Visible = false
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"),System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(254, 135)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 19
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = false
        Me.cmdResultShape.Visible = false
        '
        'txtResult
        '
        Me.txtResult.AcceptsReturn = true
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtResult.Enabled = false
        Me.txtResult.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(9, 135)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(239, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = false
        '
        'LayerComboBox
        '
        Me.LayerComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.LayerComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerComboBox.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LayerComboBox.Location = New System.Drawing.Point(9, 38)
        Me.LayerComboBox.Name = "LayerComboBox"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(270, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'ResultLabel
        '
        Me.ResultLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ResultLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ResultLabel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ResultLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ResultLabel.Location = New System.Drawing.Point(6, 115)
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ResultLabel.Size = New System.Drawing.Size(254, 17)
        Me.ResultLabel.TabIndex = 16
        Me.ResultLabel.Text = "Output streamlink grid"
        Me.ResultLabel.Visible = false
        '
        'LayerLabel
        '
        Me.LayerLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerLabel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LayerLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerLabel.Location = New System.Drawing.Point(6, 20)
        Me.LayerLabel.Name = "LayerLabel"
        Me.LayerLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerLabel.Size = New System.Drawing.Size(209, 13)
        Me.LayerLabel.TabIndex = 15
        Me.LayerLabel.Text = "Flowdirection grid:"
        '
        'frmETG_StreamLink
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = true
        Me.Name = "frmETG_StreamLink"
        Me.Text = "General_Format_of_streamlink_grid"
        Me.MainWizard.ResumeLayout(false)
        Me.LayerPage.ResumeLayout(false)
        Me.LayerPage.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents LayerPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ResultLabel As System.Windows.Forms.Label
    Public WithEvents LayerLabel As System.Windows.Forms.Label
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents FormatLabel As System.Windows.Forms.Label
    Public WithEvents cmbRasterLay As System.Windows.Forms.ComboBox
    Public WithEvents RasterLayerLabel As System.Windows.Forms.Label
End Class
End Namespace
