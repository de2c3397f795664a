Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_ContoursToRaster
    Inherits System.Windows.Forms.Form

    '''<summary>
    '''Required designer variable.
    '''</summary>
    Private components As System.ComponentModel.IContainer

    '''<summary>
    '''Clean up any resources being used.
    '''</summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_ContoursToRaster))
        Me.MainWizard = New ETwizard.Wizard
        Me.LayerPage = New ETwizard.WizardPage
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.labS4 = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.CellSizePage = New ETwizard.WizardPage
        Me.UnitsLabel = New System.Windows.Forms.Label
        Me.CellSizeBox = New System.Windows.Forms.TextBox
        Me.FieldList = New System.Windows.Forms.ComboBox
        Me.labS3 = New System.Windows.Forms.Label
        Me.labS2 = New System.Windows.Forms.Label
        Me.MainWizard.SuspendLayout()
        Me.LayerPage.SuspendLayout()
        Me.CellSizePage.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.LayerPage)
        Me.MainWizard.Controls.Add(Me.CellSizePage)
        Me.MainWizard.HelpTitle = "Convert Contours To Raster Settings"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "MainWizard"
        Me.MainWizard.Pages.Add(Me.LayerPage)
        Me.MainWizard.Pages.Add(Me.CellSizePage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'LayerPage
        '
        Me.LayerPage.BackEnabled = True
        Me.LayerPage.Controls.Add(Me.cmbFormat)
        Me.LayerPage.Controls.Add(Me.labS4)
        Me.LayerPage.Controls.Add(Me.cmdResultShape)
        Me.LayerPage.Controls.Add(Me.txtResult)
        Me.LayerPage.Controls.Add(Me.cmbLay)
        Me.LayerPage.Controls.Add(Me.labS1)
        Me.LayerPage.Controls.Add(Me.labS0)
        Me.LayerPage.FinishEnabled = False
        Me.LayerPage.HelpText = "Use the 'Fishnet' tool to create a line feature class defining the selected inpu" & _
            "t layer extent in a user-specified coordinate system."
        Me.LayerPage.Location = New System.Drawing.Point(0, 50)
        Me.LayerPage.Name = "LayerPage"
        Me.LayerPage.NextEnabled = False
        Me.LayerPage.Size = New System.Drawing.Size(285, 200)
        Me.LayerPage.TabIndex = 21
        Me.LayerPage.TabStop = False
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
        Me.labS4.Text = "Result Raster format:"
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
        Me.labS1.Text = "Save result as:"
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
        Me.labS0.Text = "Select Input layer:"
        '
        'CellSizePage
        '
        Me.CellSizePage.BackEnabled = True
        Me.CellSizePage.Controls.Add(Me.UnitsLabel)
        Me.CellSizePage.Controls.Add(Me.CellSizeBox)
        Me.CellSizePage.Controls.Add(Me.FieldList)
        Me.CellSizePage.Controls.Add(Me.labS3)
        Me.CellSizePage.Controls.Add(Me.labS2)
        Me.CellSizePage.FinishEnabled = False
        Me.CellSizePage.HelpText = "Use the 'Fishnet' tool to create a line feature class defining the selected inpu" & _
            "t layer extent in a user-specified coordinate system."
        Me.CellSizePage.Location = New System.Drawing.Point(0, 50)
        Me.CellSizePage.Name = "CellSizePage"
        Me.CellSizePage.NextEnabled = False
        Me.CellSizePage.Size = New System.Drawing.Size(285, 200)
        Me.CellSizePage.TabIndex = 22
        Me.CellSizePage.TabStop = False
        '
        'UnitsLabel
        '
        Me.UnitsLabel.AutoSize = True
        Me.UnitsLabel.Location = New System.Drawing.Point(208, 119)
        Me.UnitsLabel.Name = "UnitsLabel"
        Me.UnitsLabel.Size = New System.Drawing.Size(33, 13)
        Me.UnitsLabel.TabIndex = 28
        Me.UnitsLabel.Text = "pixels"
        '
        'CellSizeBox
        '
        Me.CellSizeBox.Location = New System.Drawing.Point(136, 116)
        Me.CellSizeBox.Name = "CellSizeBox"
        Me.CellSizeBox.Size = New System.Drawing.Size(66, 20)
        Me.CellSizeBox.TabIndex = 26
        Me.CellSizeBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FieldList
        '
        Me.FieldList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FieldList.FormattingEnabled = True
        Me.FieldList.Location = New System.Drawing.Point(12, 47)
        Me.FieldList.Name = "FieldList"
        Me.FieldList.Size = New System.Drawing.Size(229, 21)
        Me.FieldList.TabIndex = 27
        '
        'labS3
        '
        Me.labS3.BackColor = System.Drawing.SystemColors.Control
        Me.labS3.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS3.Location = New System.Drawing.Point(15, 16)
        Me.labS3.Name = "labS3"
        Me.labS3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS3.Size = New System.Drawing.Size(187, 17)
        Me.labS3.TabIndex = 20
        Me.labS3.Text = "Select Value field:"
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(9, 119)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(103, 16)
        Me.labS2.TabIndex = 18
        Me.labS2.Text = "Cell Size:"
        '
        'frmETG_ContoursToRaster
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_ContoursToRaster"
        Me.Text = "Convert Contours To Raster Settings"
        Me.MainWizard.ResumeLayout(False)
        Me.LayerPage.ResumeLayout(False)
        Me.LayerPage.PerformLayout()
        Me.CellSizePage.ResumeLayout(False)
        Me.CellSizePage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents LayerPage As ETwizard.WizardPage
    Friend WithEvents CellSizePage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents labS2 As System.Windows.Forms.Label
    Public WithEvents labS3 As System.Windows.Forms.Label
    Friend WithEvents FieldList As System.Windows.Forms.ComboBox
    Friend WithEvents UnitsLabel As System.Windows.Forms.Label
    Friend WithEvents CellSizeBox As System.Windows.Forms.TextBox
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents labS4 As System.Windows.Forms.Label
End Class
End Namespace
