Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_PointStatistics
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_PointStatistics))
        Me.SurfaceWizard = New ETwizard.Wizard()
        Me.SelectionPage = New ETwizard.WizardPage()
        Me.OptionGroup = New System.Windows.Forms.GroupBox()
        Me.SizeLabel = New System.Windows.Forms.Label()
        Me.SizeTextBox = New System.Windows.Forms.TextBox()
        Me.CircleOption = New System.Windows.Forms.RadioButton()
        Me.SquareOption = New System.Windows.Forms.RadioButton()
        Me.PrefixTextBox = New System.Windows.Forms.TextBox()
        Me.PrefixLabel = New System.Windows.Forms.Label()
        Me.cmbRasterLay = New System.Windows.Forms.ComboBox()
        Me.TinLabel = New System.Windows.Forms.Label()
        Me.cmdResultShape = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.LayerComboBox = New System.Windows.Forms.ComboBox()
        Me.LayerCaptionLabel = New System.Windows.Forms.Label()
        Me.HeadingLabel = New System.Windows.Forms.Label()
        Me.SurfaceWizard.SuspendLayout()
        Me.SelectionPage.SuspendLayout()
        Me.OptionGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'SurfaceWizard
        '
        Me.SurfaceWizard.Controls.Add(Me.SelectionPage)
        Me.SurfaceWizard.HelpTitle = "Designer" & Global.Microsoft.VisualBasic.ChrW(169) & " Surface"
        Me.SurfaceWizard.Location = New System.Drawing.Point(12, 12)
        Me.SurfaceWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.Name = "SurfaceWizard"
        Me.SurfaceWizard.Pages.Add(Me.SelectionPage)
        Me.SurfaceWizard.Size = New System.Drawing.Size(460, 290)
        Me.SurfaceWizard.StartItemIndex = 0
        Me.SurfaceWizard.TabIndex = 0
        '
        'SelectionPage
        '
        Me.SelectionPage.BackEnabled = True
        Me.SelectionPage.Controls.Add(Me.PrefixTextBox)
        Me.SelectionPage.Controls.Add(Me.LayerComboBox)
        Me.SelectionPage.Controls.Add(Me.cmbRasterLay)
        Me.SelectionPage.Controls.Add(Me.OptionGroup)
        Me.SelectionPage.Controls.Add(Me.PrefixLabel)
        Me.SelectionPage.Controls.Add(Me.TinLabel)
        Me.SelectionPage.Controls.Add(Me.cmdResultShape)
        Me.SelectionPage.Controls.Add(Me.txtResult)
        Me.SelectionPage.Controls.Add(Me.LayerCaptionLabel)
        Me.SelectionPage.Controls.Add(Me.HeadingLabel)
        Me.SelectionPage.FinishEnabled = True
        Me.SelectionPage.HelpText = "Select contour lines" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "from which to create the indexed co" & _
            "ntour"
        Me.SelectionPage.Location = New System.Drawing.Point(0, 50)
        Me.SelectionPage.Name = "SelectionPage"
        Me.SelectionPage.NextEnabled = False
        Me.SelectionPage.Size = New System.Drawing.Size(285, 200)
        Me.SelectionPage.TabIndex = 21
        Me.SelectionPage.TabStop = False
        '
        'OptionGroup
        '
        Me.OptionGroup.Controls.Add(Me.SizeLabel)
        Me.OptionGroup.Controls.Add(Me.SizeTextBox)
        Me.OptionGroup.Controls.Add(Me.CircleOption)
        Me.OptionGroup.Controls.Add(Me.SquareOption)
        Me.OptionGroup.Location = New System.Drawing.Point(13, 121)
        Me.OptionGroup.Name = "OptionGroup"
        Me.OptionGroup.Size = New System.Drawing.Size(260, 49)
        Me.OptionGroup.TabIndex = 25
        Me.OptionGroup.TabStop = False
        Me.OptionGroup.Text = "Option"
        Me.OptionGroup.Visible = False
        '
        'SizeLabel
        '
        Me.SizeLabel.Location = New System.Drawing.Point(144, 16)
        Me.SizeLabel.Name = "SizeLabel"
        Me.SizeLabel.Size = New System.Drawing.Size(68, 30)
        Me.SizeLabel.TabIndex = 3
        Me.SizeLabel.Text = "Size of the search block:"
        '
        'SizeTextBox
        '
        Me.SizeTextBox.Location = New System.Drawing.Point(216, 19)
        Me.SizeTextBox.Name = "SizeTextBox"
        Me.SizeTextBox.Size = New System.Drawing.Size(38, 20)
        Me.SizeTextBox.TabIndex = 2
        Me.SizeTextBox.Text = "3"
        Me.SizeTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CircleOption
        '
        Me.CircleOption.AutoSize = True
        Me.CircleOption.Location = New System.Drawing.Point(72, 19)
        Me.CircleOption.Name = "CircleOption"
        Me.CircleOption.Size = New System.Drawing.Size(51, 17)
        Me.CircleOption.TabIndex = 1
        Me.CircleOption.Text = "Circle"
        Me.CircleOption.UseVisualStyleBackColor = True
        '
        'SquareOption
        '
        Me.SquareOption.AutoSize = True
        Me.SquareOption.Checked = True
        Me.SquareOption.Location = New System.Drawing.Point(6, 19)
        Me.SquareOption.Name = "SquareOption"
        Me.SquareOption.Size = New System.Drawing.Size(59, 17)
        Me.SquareOption.TabIndex = 0
        Me.SquareOption.TabStop = True
        Me.SquareOption.Text = "Square"
        Me.SquareOption.UseVisualStyleBackColor = True
        '
        'PrefixTextBox
        '
        Me.PrefixTextBox.Location = New System.Drawing.Point(254, 174)
        Me.PrefixTextBox.Name = "PrefixTextBox"
        Me.PrefixTextBox.Size = New System.Drawing.Size(25, 20)
        Me.PrefixTextBox.TabIndex = 24
        Me.PrefixTextBox.Visible = False
        '
        'PrefixLabel
        '
        Me.PrefixLabel.Location = New System.Drawing.Point(6, 177)
        Me.PrefixLabel.Name = "PrefixLabel"
        Me.PrefixLabel.Size = New System.Drawing.Size(247, 17)
        Me.PrefixLabel.TabIndex = 23
        Me.PrefixLabel.Text = "Maximum number of points in the search area:"
        Me.PrefixLabel.Visible = False
        '
        'cmbRasterLay
        '
        Me.cmbRasterLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbRasterLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbRasterLay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRasterLay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbRasterLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbRasterLay.Location = New System.Drawing.Point(136, 46)
        Me.cmbRasterLay.Name = "cmbRasterLay"
        Me.cmbRasterLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbRasterLay.Size = New System.Drawing.Size(143, 22)
        Me.cmbRasterLay.TabIndex = 21
        Me.cmbRasterLay.Visible = False
        '
        'TinLabel
        '
        Me.TinLabel.BackColor = System.Drawing.SystemColors.Control
        Me.TinLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TinLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TinLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TinLabel.Location = New System.Drawing.Point(10, 49)
        Me.TinLabel.Name = "TinLabel"
        Me.TinLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TinLabel.Size = New System.Drawing.Size(126, 19)
        Me.TinLabel.TabIndex = 20
        Me.TinLabel.Text = "Input raster:"
        Me.TinLabel.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(248, 94)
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
        Me.txtResult.Location = New System.Drawing.Point(13, 94)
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
        Me.LayerComboBox.Location = New System.Drawing.Point(136, 13)
        Me.LayerComboBox.Name = "LayerComboBox"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(143, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'LayerCaptionLabel
        '
        Me.LayerCaptionLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerCaptionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerCaptionLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerCaptionLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerCaptionLabel.Location = New System.Drawing.Point(10, 74)
        Me.LayerCaptionLabel.Name = "LayerCaptionLabel"
        Me.LayerCaptionLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerCaptionLabel.Size = New System.Drawing.Size(254, 17)
        Me.LayerCaptionLabel.TabIndex = 16
        Me.LayerCaptionLabel.Text = "Output file storage and name:"
        Me.LayerCaptionLabel.Visible = False
        '
        'HeadingLabel
        '
        Me.HeadingLabel.AutoSize = True
        Me.HeadingLabel.BackColor = System.Drawing.SystemColors.Control
        Me.HeadingLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.HeadingLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeadingLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HeadingLabel.Location = New System.Drawing.Point(10, 16)
        Me.HeadingLabel.Name = "HeadingLabel"
        Me.HeadingLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HeadingLabel.Size = New System.Drawing.Size(114, 14)
        Me.HeadingLabel.TabIndex = 15
        Me.HeadingLabel.Text = "Projected shape layer:"
        '
        'frmETG_PointStatistics
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.SurfaceWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_PointStatistics"
        Me.Text = "Point statistics"
        Me.SurfaceWizard.ResumeLayout(False)
        Me.SelectionPage.ResumeLayout(False)
        Me.SelectionPage.PerformLayout()
        Me.OptionGroup.ResumeLayout(False)
        Me.OptionGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SurfaceWizard As ETwizard.Wizard
    Friend WithEvents SelectionPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents LayerCaptionLabel As System.Windows.Forms.Label
    Public WithEvents HeadingLabel As System.Windows.Forms.Label
    Public WithEvents cmbRasterLay As System.Windows.Forms.ComboBox
    Public WithEvents TinLabel As System.Windows.Forms.Label
    Friend WithEvents PrefixTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PrefixLabel As System.Windows.Forms.Label
    Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SizeLabel As System.Windows.Forms.Label
    Friend WithEvents SizeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CircleOption As System.Windows.Forms.RadioButton
    Friend WithEvents SquareOption As System.Windows.Forms.RadioButton
End Class
End Namespace
