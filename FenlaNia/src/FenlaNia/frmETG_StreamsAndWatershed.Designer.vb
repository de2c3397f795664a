Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_StreamsAndWatershed
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_StreamsAndWatershed))
        Me.MainWizard = New ETwizard.Wizard
        Me.FirstPage = New ETwizard.WizardPage
        Me.ThresholdBox = New System.Windows.Forms.TextBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.OptionGroup = New System.Windows.Forms.GroupBox
        Me.D8Option = New System.Windows.Forms.RadioButton
        Me.DinfOption = New System.Windows.Forms.RadioButton
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.labS0 = New System.Windows.Forms.Label
        Me.SecondPage = New ETwizard.WizardPage
        Me.cmdNode = New System.Windows.Forms.Button
        Me.txtNode = New System.Windows.Forms.TextBox
        Me.labS4 = New System.Windows.Forms.Label
        Me.labS3 = New System.Windows.Forms.Label
        Me.cmdStream = New System.Windows.Forms.Button
        Me.txtStream = New System.Windows.Forms.TextBox
        Me.labS2 = New System.Windows.Forms.Label
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.labS5 = New System.Windows.Forms.Label
        Me.cmdRaster = New System.Windows.Forms.Button
        Me.txtWatershed = New System.Windows.Forms.TextBox
        Me.MainWizard.SuspendLayout()
        Me.FirstPage.SuspendLayout()
        Me.OptionGroup.SuspendLayout()
        Me.SecondPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.FirstPage)
        Me.MainWizard.Controls.Add(Me.SecondPage)
        Me.MainWizard.HelpTitle = "Create Streams and watershed"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.FirstPage)
        Me.MainWizard.Pages.Add(Me.SecondPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'FirstPage
        '
        Me.FirstPage.BackEnabled = False
        Me.FirstPage.Controls.Add(Me.ThresholdBox)
        Me.FirstPage.Controls.Add(Me.labS1)
        Me.FirstPage.Controls.Add(Me.OptionGroup)
        Me.FirstPage.Controls.Add(Me.cmbLay)
        Me.FirstPage.Controls.Add(Me.labS0)
        Me.FirstPage.FinishEnabled = False
        Me.FirstPage.HelpText = "The tool creates a watershed feature class by drainage areas for each node and se" & _
            "lected streams."
        Me.FirstPage.Location = New System.Drawing.Point(0, 50)
        Me.FirstPage.Name = "WizardPage1"
        Me.FirstPage.NextEnabled = False
        Me.FirstPage.Size = New System.Drawing.Size(285, 200)
        Me.FirstPage.TabIndex = 21
        Me.FirstPage.TabStop = False
        '
        'ThresholdBox
        '
        Me.ThresholdBox.Location = New System.Drawing.Point(175, 157)
        Me.ThresholdBox.Name = "txtThreshhold"
        Me.ThresholdBox.Size = New System.Drawing.Size(104, 20)
        Me.ThresholdBox.TabIndex = 29
        Me.ThresholdBox.Text = "1,000,000"
        Me.ThresholdBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ThresholdBox.Visible = False
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(6, 160)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(177, 17)
        Me.labS1.TabIndex = 28
        Me.labS1.Text = "Snap stream and node features (m)"
        Me.labS1.Visible = False
        '
        'OptionGroup
        '
        Me.OptionGroup.Controls.Add(Me.D8Option)
        Me.OptionGroup.Controls.Add(Me.DinfOption)
        Me.OptionGroup.Location = New System.Drawing.Point(9, 77)
        Me.OptionGroup.Name = "fraOption"
        Me.OptionGroup.Size = New System.Drawing.Size(270, 68)
        Me.OptionGroup.TabIndex = 27
        Me.OptionGroup.TabStop = False
        Me.OptionGroup.Text = "Flow direction"
        Me.OptionGroup.Visible = False
        '
        'D8Option
        '
        Me.D8Option.AutoSize = True
        Me.D8Option.Location = New System.Drawing.Point(6, 42)
        Me.D8Option.Name = "opD8"
        Me.D8Option.Size = New System.Drawing.Size(132, 17)
        Me.D8Option.TabIndex = 1
        Me.D8Option.Text = "Eight direction (D-8)"
        Me.D8Option.UseVisualStyleBackColor = True
        '
        'DinfOption
        '
        Me.DinfOption.AutoSize = True
        Me.DinfOption.Checked = True
        Me.DinfOption.Location = New System.Drawing.Point(6, 19)
        Me.DinfOption.Name = "opDinf"
        Me.DinfOption.Size = New System.Drawing.Size(99, 17)
        Me.DinfOption.TabIndex = 0
        Me.DinfOption.TabStop = True
        Me.DinfOption.Text = "Infinity (D-infi)"
        Me.DinfOption.UseVisualStyleBackColor = True
        '
        'cmbLay
        '
        Me.cmbLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLay.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(9, 49)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(270, 22)
        Me.cmbLay.TabIndex = 17
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(6, 29)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(177, 17)
        Me.labS0.TabIndex = 15
        Me.labS0.Text = "Analyze layer"
        '
        'SecondPage
        '
        Me.SecondPage.BackEnabled = True
        Me.SecondPage.Controls.Add(Me.cmdNode)
        Me.SecondPage.Controls.Add(Me.txtNode)
        Me.SecondPage.Controls.Add(Me.labS4)
        Me.SecondPage.Controls.Add(Me.labS3)
        Me.SecondPage.Controls.Add(Me.cmdStream)
        Me.SecondPage.Controls.Add(Me.txtStream)
        Me.SecondPage.Controls.Add(Me.labS2)
        Me.SecondPage.Controls.Add(Me.cmbFormat)
        Me.SecondPage.Controls.Add(Me.labS5)
        Me.SecondPage.Controls.Add(Me.cmdRaster)
        Me.SecondPage.Controls.Add(Me.txtWatershed)
        Me.SecondPage.FinishEnabled = False
        Me.SecondPage.HelpText = "Specify all the options and then click Finish to run."
        Me.SecondPage.Location = New System.Drawing.Point(0, 50)
        Me.SecondPage.Name = "WizardPage2"
        Me.SecondPage.NextEnabled = False
        Me.SecondPage.Size = New System.Drawing.Size(285, 200)
        Me.SecondPage.TabIndex = 22
        Me.SecondPage.TabStop = False
        '
        'cmdNode
        '
        Me.cmdNode.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNode.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNode.Image = CType(resources.GetObject("cmdNode.Image"), System.Drawing.Image)
        Me.cmdNode.Location = New System.Drawing.Point(254, 90)
        Me.cmdNode.Name = "cmdNode"
        Me.cmdNode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNode.Size = New System.Drawing.Size(25, 21)
        Me.cmdNode.TabIndex = 33
        Me.cmdNode.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdNode.UseVisualStyleBackColor = False
        '
        'txtNode
        '
        Me.txtNode.AcceptsReturn = True
        Me.txtNode.BackColor = System.Drawing.SystemColors.Window
        Me.txtNode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNode.Enabled = False
        Me.txtNode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNode.Location = New System.Drawing.Point(10, 91)
        Me.txtNode.MaxLength = 0
        Me.txtNode.Name = "txtNode"
        Me.txtNode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNode.Size = New System.Drawing.Size(220, 20)
        Me.txtNode.TabIndex = 32
        '
        'labS4
        '
        Me.labS4.BackColor = System.Drawing.SystemColors.Control
        Me.labS4.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS4.Location = New System.Drawing.Point(7, 119)
        Me.labS4.Name = "labS4"
        Me.labS4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS4.Size = New System.Drawing.Size(254, 17)
        Me.labS4.TabIndex = 31
        Me.labS4.Text = "Select node feature class (optional) :"
        '
        'labS3
        '
        Me.labS3.BackColor = System.Drawing.SystemColors.Control
        Me.labS3.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS3.Location = New System.Drawing.Point(7, 71)
        Me.labS3.Name = "labS3"
        Me.labS3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS3.Size = New System.Drawing.Size(254, 17)
        Me.labS3.TabIndex = 30
        Me.labS3.Text = "Stream raster theme name  :"
        '
        'cmdStream
        '
        Me.cmdStream.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStream.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdStream.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStream.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdStream.Image = CType(resources.GetObject("cmdStream.Image"), System.Drawing.Image)
        Me.cmdStream.Location = New System.Drawing.Point(254, 36)
        Me.cmdStream.Name = "cmdStream"
        Me.cmdStream.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdStream.Size = New System.Drawing.Size(25, 21)
        Me.cmdStream.TabIndex = 29
        Me.cmdStream.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdStream.UseVisualStyleBackColor = False
        '
        'txtStream
        '
        Me.txtStream.AcceptsReturn = True
        Me.txtStream.BackColor = System.Drawing.SystemColors.Window
        Me.txtStream.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtStream.Enabled = False
        Me.txtStream.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStream.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtStream.Location = New System.Drawing.Point(10, 37)
        Me.txtStream.MaxLength = 0
        Me.txtStream.Name = "txtStream"
        Me.txtStream.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtStream.Size = New System.Drawing.Size(220, 20)
        Me.txtStream.TabIndex = 28
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(7, 16)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(254, 17)
        Me.labS2.TabIndex = 27
        Me.labS2.Text = "Stream feature class name (optional) :"
        '
        'cmbFormat
        '
        Me.cmbFormat.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbFormat.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormat.Location = New System.Drawing.Point(175, 166)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbFormat.Size = New System.Drawing.Size(104, 22)
        Me.cmbFormat.TabIndex = 26
        '
        'labS5
        '
        Me.labS5.BackColor = System.Drawing.SystemColors.Control
        Me.labS5.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS5.Location = New System.Drawing.Point(7, 169)
        Me.labS5.Name = "labS5"
        Me.labS5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS5.Size = New System.Drawing.Size(162, 19)
        Me.labS5.TabIndex = 25
        Me.labS5.Text = "Watersheg Output Raster format"
        '
        'cmdRaster
        '
        Me.cmdRaster.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRaster.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRaster.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRaster.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRaster.Image = CType(resources.GetObject("cmdRaster.Image"), System.Drawing.Image)
        Me.cmdRaster.Location = New System.Drawing.Point(254, 139)
        Me.cmdRaster.Name = "cmdRaster"
        Me.cmdRaster.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRaster.Size = New System.Drawing.Size(25, 21)
        Me.cmdRaster.TabIndex = 24
        Me.cmdRaster.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdRaster.UseVisualStyleBackColor = False
        '
        'txtWatershed
        '
        Me.txtWatershed.AcceptsReturn = True
        Me.txtWatershed.BackColor = System.Drawing.SystemColors.Window
        Me.txtWatershed.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtWatershed.Enabled = False
        Me.txtWatershed.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWatershed.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWatershed.Location = New System.Drawing.Point(10, 140)
        Me.txtWatershed.MaxLength = 0
        Me.txtWatershed.Name = "txtWatershed"
        Me.txtWatershed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtWatershed.Size = New System.Drawing.Size(239, 20)
        Me.txtWatershed.TabIndex = 23
        '
        'frmETG_StreamsAndWatershed
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_StreamsAndWatershed"
        Me.Text = "Create Streams and watershed"
        Me.MainWizard.ResumeLayout(False)
        Me.FirstPage.ResumeLayout(False)
        Me.FirstPage.PerformLayout()
        Me.OptionGroup.ResumeLayout(False)
        Me.OptionGroup.PerformLayout()
        Me.SecondPage.ResumeLayout(False)
        Me.SecondPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
	Friend WithEvents MainWizard As ETwizard.Wizard
	Friend WithEvents FirstPage As ETwizard.WizardPage
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS0 As System.Windows.Forms.Label
	Friend WithEvents SecondPage As ETwizard.WizardPage
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents labS5 As System.Windows.Forms.Label
    Public WithEvents cmdRaster As System.Windows.Forms.Button
    Public WithEvents txtWatershed As System.Windows.Forms.TextBox
	Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
	Friend WithEvents D8Option As System.Windows.Forms.RadioButton
	Friend WithEvents DinfOption As System.Windows.Forms.RadioButton
    Public WithEvents labS1 As System.Windows.Forms.Label
	Friend WithEvents ThresholdBox As System.Windows.Forms.TextBox
    Public WithEvents cmdStream As System.Windows.Forms.Button
    Public WithEvents txtStream As System.Windows.Forms.TextBox
    Public WithEvents labS2 As System.Windows.Forms.Label
    Public WithEvents cmdNode As System.Windows.Forms.Button
    Public WithEvents txtNode As System.Windows.Forms.TextBox
    Public WithEvents labS4 As System.Windows.Forms.Label
    Public WithEvents labS3 As System.Windows.Forms.Label
#End Region 
End Class
End Namespace
