Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_CleanSpikes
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_CleanSpikes))
        Me.MainWizard = New ETwizard.Wizard()
        Me.DetailsPage = New ETwizard.WizardPage()
        Me.SlopeGroup = New System.Windows.Forms.GroupBox()
        Me.ToleranceText = New System.Windows.Forms.TextBox()
        Me.DegreesOption = New System.Windows.Forms.RadioButton()
        Me.PercentOption = New System.Windows.Forms.RadioButton()
        Me.NoDataText = New System.Windows.Forms.TextBox()
        Me.labS2 = New System.Windows.Forms.Label()
        Me.cmdResultShape = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.cmbLay = New System.Windows.Forms.ComboBox()
        Me.labS3 = New System.Windows.Forms.Label()
        Me.labS0 = New System.Windows.Forms.Label()
        Me.FirstColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SecondColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ThirdColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MainWizard.SuspendLayout()
        Me.DetailsPage.SuspendLayout()
        Me.SlopeGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.DetailsPage)
        Me.MainWizard.HelpTitle = "Delete spikes from surface"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "MainWizard"
        Me.MainWizard.Pages.Add(Me.DetailsPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'DetailsPage
        '
        Me.DetailsPage.BackEnabled = True
        Me.DetailsPage.Controls.Add(Me.SlopeGroup)
        Me.DetailsPage.Controls.Add(Me.NoDataText)
        Me.DetailsPage.Controls.Add(Me.labS2)
        Me.DetailsPage.Controls.Add(Me.cmdResultShape)
        Me.DetailsPage.Controls.Add(Me.txtResult)
        Me.DetailsPage.Controls.Add(Me.cmbLay)
        Me.DetailsPage.Controls.Add(Me.labS3)
        Me.DetailsPage.Controls.Add(Me.labS0)
        Me.DetailsPage.FinishEnabled = True
        Me.DetailsPage.HelpText = "Sets the conditions for eliminating spikes."
        Me.DetailsPage.Location = New System.Drawing.Point(0, 50)
        Me.DetailsPage.Name = "DetailsPage"
        Me.DetailsPage.NextEnabled = False
        Me.DetailsPage.Size = New System.Drawing.Size(285, 200)
        Me.DetailsPage.TabIndex = 21
        Me.DetailsPage.TabStop = False
        '
        'SlopeGroup
        '
        Me.SlopeGroup.Controls.Add(Me.ToleranceText)
        Me.SlopeGroup.Controls.Add(Me.DegreesOption)
        Me.SlopeGroup.Controls.Add(Me.PercentOption)
        Me.SlopeGroup.Location = New System.Drawing.Point(9, 138)
        Me.SlopeGroup.Name = "SlopeGroup"
        Me.SlopeGroup.Size = New System.Drawing.Size(269, 56)
        Me.SlopeGroup.TabIndex = 36
        Me.SlopeGroup.TabStop = False
        Me.SlopeGroup.Text = "Threshold for removing spikes"
        Me.SlopeGroup.Visible = False
        '
        'ToleranceText
        '
        Me.ToleranceText.BackColor = System.Drawing.SystemColors.Window
        Me.ToleranceText.Location = New System.Drawing.Point(200, 25)
        Me.ToleranceText.Name = "ToleranceText"
        Me.ToleranceText.Size = New System.Drawing.Size(51, 20)
        Me.ToleranceText.TabIndex = 36
        Me.ToleranceText.Text = "0.00"
        Me.ToleranceText.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'DegreesOption
        '
        Me.DegreesOption.AutoSize = True
        Me.DegreesOption.Location = New System.Drawing.Point(110, 26)
        Me.DegreesOption.Name = "DegreesOption"
        Me.DegreesOption.Size = New System.Drawing.Size(65, 17)
        Me.DegreesOption.TabIndex = 1
        Me.DegreesOption.Text = "Degrees"
        Me.DegreesOption.UseVisualStyleBackColor = True
        '
        'PercentOption
        '
        Me.PercentOption.AutoSize = True
        Me.PercentOption.Checked = True
        Me.PercentOption.Location = New System.Drawing.Point(13, 26)
        Me.PercentOption.Name = "PercentOption"
        Me.PercentOption.Size = New System.Drawing.Size(62, 17)
        Me.PercentOption.TabIndex = 0
        Me.PercentOption.TabStop = True
        Me.PercentOption.Text = "Percent"
        Me.PercentOption.UseVisualStyleBackColor = True
        '
        'NoDataText
        '
        Me.NoDataText.BackColor = System.Drawing.SystemColors.Window
        Me.NoDataText.Location = New System.Drawing.Point(174, 112)
        Me.NoDataText.Name = "NoDataText"
        Me.NoDataText.Size = New System.Drawing.Size(86, 20)
        Me.NoDataText.TabIndex = 35
        Me.NoDataText.Text = "-999999999"
        Me.NoDataText.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NoDataText.Visible = False
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(6, 115)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(149, 17)
        Me.labS2.TabIndex = 29
        Me.labS2.Text = "NoData Value of Input Raster:"
        Me.labS2.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(253, 75)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 27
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
        Me.txtResult.Location = New System.Drawing.Point(18, 76)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(229, 20)
        Me.txtResult.TabIndex = 26
        Me.txtResult.Visible = False
        '
        'cmbLay
        '
        Me.cmbLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(131, 19)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(144, 22)
        Me.cmbLay.TabIndex = 25
        '
        'labS3
        '
        Me.labS3.BackColor = System.Drawing.SystemColors.Control
        Me.labS3.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS3.Location = New System.Drawing.Point(6, 56)
        Me.labS3.Name = "labS3"
        Me.labS3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS3.Size = New System.Drawing.Size(254, 17)
        Me.labS3.TabIndex = 24
        Me.labS3.Text = "Output layer:"
        Me.labS3.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(6, 22)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(131, 19)
        Me.labS0.TabIndex = 23
        Me.labS0.Text = "Input surface layer:"
        '
        'FirstColumn
        '
        Me.FirstColumn.HeaderText = "Value"
        Me.FirstColumn.Name = "FirstColumn"
        Me.FirstColumn.ReadOnly = True
        Me.FirstColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.FirstColumn.Width = 80
        '
        'SecondColumn
        '
        Me.SecondColumn.HeaderText = "Percent coverage"
        Me.SecondColumn.Name = "SecondColumn"
        Me.SecondColumn.ReadOnly = True
        Me.SecondColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SecondColumn.Width = 150
        '
        'ThirdColumn
        '
        Me.ThirdColumn.HeaderText = "Altitude"
        Me.ThirdColumn.Name = "ThirdColumn"
        Me.ThirdColumn.ReadOnly = True
        Me.ThirdColumn.Visible = False
        Me.ThirdColumn.Width = 80
        '
        'frmETG_CleanSpikes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_CleanSpikes"
        Me.Text = "Remove spikes from surface"
        Me.MainWizard.ResumeLayout(False)
        Me.DetailsPage.ResumeLayout(False)
        Me.DetailsPage.PerformLayout()
        Me.SlopeGroup.ResumeLayout(False)
        Me.SlopeGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents DetailsPage As ETwizard.WizardPage
    Friend WithEvents FirstColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SecondColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ThirdColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents labS2 As System.Windows.Forms.Label
    Friend WithEvents NoDataText As System.Windows.Forms.TextBox
    Public WithEvents labS3 As System.Windows.Forms.Label
    Friend WithEvents SlopeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PercentOption As System.Windows.Forms.RadioButton
    Friend WithEvents DegreesOption As System.Windows.Forms.RadioButton
    Friend WithEvents ToleranceText As System.Windows.Forms.TextBox
End Class
End Namespace
