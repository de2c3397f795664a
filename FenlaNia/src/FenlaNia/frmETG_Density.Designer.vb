Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_Density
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_Density))
        Me.WizardControl = New ETwizard.Wizard()
        Me.FirstPage = New ETwizard.WizardPage()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.labS4 = New System.Windows.Forms.Label()
        Me.cmdResultShape = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.cmbLay = New System.Windows.Forms.ComboBox()
        Me.labS1 = New System.Windows.Forms.Label()
        Me.labS0 = New System.Windows.Forms.Label()
        Me.SecondPage = New ETwizard.WizardPage()
        Me.OutUnitCombo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.UnitsLabel2Field = New System.Windows.Forms.Label()
        Me.CutoffBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UnitsLabel = New System.Windows.Forms.Label()
        Me.CellSizeBox = New System.Windows.Forms.TextBox()
        Me.FieldsList = New System.Windows.Forms.ComboBox()
        Me.labS3 = New System.Windows.Forms.Label()
        Me.labS2 = New System.Windows.Forms.Label()
        Me.WizardControl.SuspendLayout()
        Me.FirstPage.SuspendLayout()
        Me.SecondPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardControl
        '
        Me.WizardControl.Controls.Add(Me.FirstPage)
        Me.WizardControl.Controls.Add(Me.SecondPage)
        Me.WizardControl.HelpTitle = "Point Density"
        Me.WizardControl.Location = New System.Drawing.Point(12, 12)
        Me.WizardControl.MaximumSize = New System.Drawing.Size(460, 290)
        Me.WizardControl.MinimumSize = New System.Drawing.Size(460, 290)
        Me.WizardControl.Name = "WizardControl"
        Me.WizardControl.Pages.Add(Me.FirstPage)
        Me.WizardControl.Pages.Add(Me.SecondPage)
        Me.WizardControl.Size = New System.Drawing.Size(460, 290)
        Me.WizardControl.StartItemIndex = 0
        Me.WizardControl.TabIndex = 0
        '
        'FirstPage
        '
        Me.FirstPage.BackEnabled = True
        Me.FirstPage.Controls.Add(Me.cmbFormat)
        Me.FirstPage.Controls.Add(Me.labS4)
        Me.FirstPage.Controls.Add(Me.cmdResultShape)
        Me.FirstPage.Controls.Add(Me.txtResult)
        Me.FirstPage.Controls.Add(Me.cmbLay)
        Me.FirstPage.Controls.Add(Me.labS1)
        Me.FirstPage.Controls.Add(Me.labS0)
        Me.FirstPage.FinishEnabled = False
        Me.FirstPage.HelpText = ""
        Me.FirstPage.Location = New System.Drawing.Point(0, 50)
        Me.FirstPage.Name = "FirstPage"
        Me.FirstPage.NextEnabled = False
        Me.FirstPage.Size = New System.Drawing.Size(285, 200)
        Me.FirstPage.TabIndex = 21
        Me.FirstPage.TabStop = False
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
        Me.labS4.Text = "Choose an output format:"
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
        Me.labS1.Text = "Select an output raster layer:"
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
        Me.labS0.Text = "Select an output layer:"
        '
        'SecondPage
        '
        Me.SecondPage.BackEnabled = True
        Me.SecondPage.Controls.Add(Me.OutUnitCombo)
        Me.SecondPage.Controls.Add(Me.Label1)
        Me.SecondPage.Controls.Add(Me.UnitsLabel2Field)
        Me.SecondPage.Controls.Add(Me.CutoffBox)
        Me.SecondPage.Controls.Add(Me.Label2)
        Me.SecondPage.Controls.Add(Me.UnitsLabel)
        Me.SecondPage.Controls.Add(Me.CellSizeBox)
        Me.SecondPage.Controls.Add(Me.FieldsList)
        Me.SecondPage.Controls.Add(Me.labS3)
        Me.SecondPage.Controls.Add(Me.labS2)
        Me.SecondPage.FinishEnabled = False
        Me.SecondPage.HelpText = ""
        Me.SecondPage.Location = New System.Drawing.Point(0, 50)
        Me.SecondPage.Name = "SecondPage"
        Me.SecondPage.NextEnabled = False
        Me.SecondPage.Size = New System.Drawing.Size(285, 200)
        Me.SecondPage.TabIndex = 22
        Me.SecondPage.TabStop = False
        '
        'OutUnitCombo
        '
        Me.OutUnitCombo.FormattingEnabled = True
        Me.OutUnitCombo.Location = New System.Drawing.Point(20, 149)
        Me.OutUnitCombo.Name = "OutUnitCombo"
        Me.OutUnitCombo.Size = New System.Drawing.Size(223, 21)
        Me.OutUnitCombo.TabIndex = 33
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(15, 128)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(124, 18)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "Output &Units:"
        '
        'UnitsLabel2Field
        '
        Me.UnitsLabel2Field.AutoSize = True
        Me.UnitsLabel2Field.Location = New System.Drawing.Point(217, 57)
        Me.UnitsLabel2Field.Name = "UnitsLabel2Field"
        Me.UnitsLabel2Field.Size = New System.Drawing.Size(33, 13)
        Me.UnitsLabel2Field.TabIndex = 31
        Me.UnitsLabel2Field.Text = "Units"
        '
        'CutoffBox
        '
        Me.CutoffBox.Location = New System.Drawing.Point(145, 54)
        Me.CutoffBox.Name = "CutoffBox"
        Me.CutoffBox.Size = New System.Drawing.Size(66, 20)
        Me.CutoffBox.TabIndex = 30
        Me.CutoffBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(15, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(124, 17)
        Me.Label2.TabIndex = 29
        Me.Label2.Text = "Cell Si&ze:"
        '
        'UnitsLabel
        '
        Me.UnitsLabel.AutoSize = True
        Me.UnitsLabel.Location = New System.Drawing.Point(217, 22)
        Me.UnitsLabel.Name = "UnitsLabel"
        Me.UnitsLabel.Size = New System.Drawing.Size(33, 13)
        Me.UnitsLabel.TabIndex = 28
        Me.UnitsLabel.Text = "Units"
        '
        'CellSizeBox
        '
        Me.CellSizeBox.Location = New System.Drawing.Point(145, 19)
        Me.CellSizeBox.Name = "CellSizeBox"
        Me.CellSizeBox.Size = New System.Drawing.Size(66, 20)
        Me.CellSizeBox.TabIndex = 26
        Me.CellSizeBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FieldsList
        '
        Me.FieldsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FieldsList.FormattingEnabled = True
        Me.FieldsList.Location = New System.Drawing.Point(145, 89)
        Me.FieldsList.Name = "FieldsList"
        Me.FieldsList.Size = New System.Drawing.Size(98, 21)
        Me.FieldsList.TabIndex = 27
        '
        'labS3
        '
        Me.labS3.BackColor = System.Drawing.SystemColors.Control
        Me.labS3.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS3.Location = New System.Drawing.Point(15, 92)
        Me.labS3.Name = "labS3"
        Me.labS3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS3.Size = New System.Drawing.Size(124, 18)
        Me.labS3.TabIndex = 20
        Me.labS3.Text = "Population Field:"
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(15, 22)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(103, 16)
        Me.labS2.TabIndex = 18
        Me.labS2.Text = "Maximum Radius:"
        '
        'frmETG_Density
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.WizardControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_Density"
        Me.Text = "Point Density"
        Me.WizardControl.ResumeLayout(False)
        Me.FirstPage.ResumeLayout(False)
        Me.FirstPage.PerformLayout()
        Me.SecondPage.ResumeLayout(False)
        Me.SecondPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl As ETwizard.Wizard
    Friend WithEvents FirstPage As ETwizard.WizardPage
    Friend WithEvents SecondPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmbLay As System.Windows.Forms.ComboBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents labS2 As System.Windows.Forms.Label
    Public WithEvents labS3 As System.Windows.Forms.Label
    Friend WithEvents FieldsList As System.Windows.Forms.ComboBox
    Friend WithEvents UnitsLabel As System.Windows.Forms.Label
    Friend WithEvents CellSizeBox As System.Windows.Forms.TextBox
    Public WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Public WithEvents labS4 As System.Windows.Forms.Label
    Friend WithEvents UnitsLabel2Field As System.Windows.Forms.Label
    Friend WithEvents CutoffBox As System.Windows.Forms.TextBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OutUnitCombo As System.Windows.Forms.ComboBox
    Public WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
