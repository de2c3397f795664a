Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_StreamRasterToFeatures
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_StreamRasterToFeatures))
        Me.MainWizard = New ETwizard.Wizard
        Me.MainPage = New ETwizard.WizardPage
        Me.cmdNode = New System.Windows.Forms.Button
        Me.txtNode = New System.Windows.Forms.TextBox
        Me.StepLabel3 = New System.Windows.Forms.Label
        Me.cmbRasterLay = New System.Windows.Forms.ComboBox
        Me.StepLabel2 = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.StepLabel1 = New System.Windows.Forms.Label
        Me.StepLabel0 = New System.Windows.Forms.Label
        Me.MainWizard.SuspendLayout()
        Me.MainPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.MainPage)
        Me.MainWizard.HelpTitle = "Raster Datasets to Features"
        Me.MainWizard.Location = New System.Drawing.Point(12, 6)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.MainPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'MainPage
        '
        Me.MainPage.BackEnabled = True
        Me.MainPage.Controls.Add(Me.cmdNode)
        Me.MainPage.Controls.Add(Me.txtNode)
        Me.MainPage.Controls.Add(Me.StepLabel3)
        Me.MainPage.Controls.Add(Me.cmbRasterLay)
        Me.MainPage.Controls.Add(Me.StepLabel2)
        Me.MainPage.Controls.Add(Me.cmdResultShape)
        Me.MainPage.Controls.Add(Me.txtResult)
        Me.MainPage.Controls.Add(Me.cmbLay)
        Me.MainPage.Controls.Add(Me.StepLabel1)
        Me.MainPage.Controls.Add(Me.StepLabel0)
        Me.MainPage.FinishEnabled = False
        Me.MainPage.HelpText = "Raster Datasets to Features will convert a stream grid with a flow direction grid " & _
            "to features."
        Me.MainPage.Location = New System.Drawing.Point(0, 50)
        Me.MainPage.Name = "WizardPage1"
        Me.MainPage.NextEnabled = False
        Me.MainPage.Size = New System.Drawing.Size(285, 200)
        Me.MainPage.TabIndex = 21
        Me.MainPage.TabStop = False
        '
        'cmdNode
        '
        Me.cmdNode.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNode.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNode.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNode.Image = CType(resources.GetObject("cmdNode.Image"), System.Drawing.Image)
        Me.cmdNode.Location = New System.Drawing.Point(254, 168)
        Me.cmdNode.Name = "cmdNode"
        Me.cmdNode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNode.Size = New System.Drawing.Size(25, 21)
        Me.cmdNode.TabIndex = 26
        Me.cmdNode.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdNode.UseVisualStyleBackColor = False
        Me.cmdNode.Visible = False
        '
        'txtNode
        '
        Me.txtNode.AcceptsReturn = True
        Me.txtNode.BackColor = System.Drawing.SystemColors.Window
        Me.txtNode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNode.Enabled = False
        Me.txtNode.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNode.Location = New System.Drawing.Point(9, 168)
        Me.txtNode.MaxLength = 0
        Me.txtNode.Name = "txtNode"
        Me.txtNode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNode.Size = New System.Drawing.Size(239, 20)
        Me.txtNode.TabIndex = 25
        Me.txtNode.Visible = False
        '
        'StepLabel3
        '
        Me.StepLabel3.BackColor = System.Drawing.SystemColors.Control
        Me.StepLabel3.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepLabel3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepLabel3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepLabel3.Location = New System.Drawing.Point(6, 150)
        Me.StepLabel3.Name = "labS3"
        Me.StepLabel3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepLabel3.Size = New System.Drawing.Size(273, 17)
        Me.StepLabel3.TabIndex = 24
        Me.StepLabel3.Text = "Choose the feature class that contains the NodeIDs to use"
        Me.StepLabel3.Visible = False
        '
        'cmbRasterLay
        '
        Me.cmbRasterLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbRasterLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbRasterLay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRasterLay.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbRasterLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbRasterLay.Location = New System.Drawing.Point(9, 78)
        Me.cmbRasterLay.Name = "cmbRasterLay"
        Me.cmbRasterLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbRasterLay.Size = New System.Drawing.Size(270, 22)
        Me.cmbRasterLay.TabIndex = 23
        Me.cmbRasterLay.Visible = False
        '
        'StepLabel2
        '
        Me.StepLabel2.BackColor = System.Drawing.SystemColors.Control
        Me.StepLabel2.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepLabel2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepLabel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepLabel2.Location = New System.Drawing.Point(6, 60)
        Me.StepLabel2.Name = "labS2"
        Me.StepLabel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepLabel2.Size = New System.Drawing.Size(242, 15)
        Me.StepLabel2.TabIndex = 22
        Me.StepLabel2.Text = "Choose the raster layer that contains the flow direction surface"
        Me.StepLabel2.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(254, 123)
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
        Me.txtResult.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(9, 123)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(239, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'cmbLay
        '
        Me.cmbLay.BackColor = System.Drawing.SystemColors.Window
        Me.cmbLay.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLay.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbLay.Location = New System.Drawing.Point(9, 33)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbLay.Size = New System.Drawing.Size(270, 22)
        Me.cmbLay.TabIndex = 17
        '
        'StepLabel1
        '
        Me.StepLabel1.BackColor = System.Drawing.SystemColors.Control
        Me.StepLabel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepLabel1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepLabel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepLabel1.Location = New System.Drawing.Point(6, 105)
        Me.StepLabel1.Name = "labS1"
        Me.StepLabel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepLabel1.Size = New System.Drawing.Size(254, 17)
        Me.StepLabel1.TabIndex = 16
        Me.StepLabel1.Text = "Type the name of the new sample feature class"
        Me.StepLabel1.Visible = False
        '
        'StepLabel0
        '
        Me.StepLabel0.BackColor = System.Drawing.SystemColors.Control
        Me.StepLabel0.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepLabel0.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepLabel0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepLabel0.Location = New System.Drawing.Point(6, 15)
        Me.StepLabel0.Name = "labS0"
        Me.StepLabel0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepLabel0.Size = New System.Drawing.Size(242, 13)
        Me.StepLabel0.TabIndex = 15
        Me.StepLabel0.Text = "Choose the stream raster dataset"
        '
        'frmETG_StreamRasterToFeatures
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_StreamRasterToFeatures"
        Me.Text = "Raster Datasets to Features"
        Me.MainWizard.ResumeLayout(False)
        Me.MainPage.ResumeLayout(False)
        Me.MainPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents MainPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents StepLabel1 As System.Windows.Forms.Label
    Public WithEvents StepLabel0 As System.Windows.Forms.Label
    Public WithEvents cmbRasterLay As System.Windows.Forms.ComboBox
    Public WithEvents StepLabel2 As System.Windows.Forms.Label
    Public WithEvents StepLabel3 As System.Windows.Forms.Label
    Public WithEvents cmdNode As System.Windows.Forms.Button
    Public WithEvents txtNode As System.Windows.Forms.TextBox
End Class
End Namespace
