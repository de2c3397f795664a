Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_TIN2EdgesNodes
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_TIN2EdgesNodes))
        Me.Wizard = New ETwizard.Wizard
        Me.WizardPage = New ETwizard.WizardPage
        Me.TypeLabel = New System.Windows.Forms.Label
        Me.TypeComboBox = New System.Windows.Forms.ComboBox
        Me.ZValuesCheckBox = New System.Windows.Forms.CheckBox
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.LayerComboBox = New System.Windows.Forms.ComboBox
        Me.OutputLabel = New System.Windows.Forms.Label
        Me.LayerPromptLabel = New System.Windows.Forms.Label
        Me.Wizard.SuspendLayout()
        Me.WizardPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'Wizard
        '
        Me.Wizard.Controls.Add(Me.WizardPage)
        Me.Wizard.HelpTitle = "ET Surface Wizard"
        Me.Wizard.Location = New System.Drawing.Point(12, 12)
        Me.Wizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.Wizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.Wizard.Name = "Wizard1"
        Me.Wizard.Pages.Add(Me.WizardPage)
        Me.Wizard.Size = New System.Drawing.Size(460, 290)
        Me.Wizard.StartItemIndex = 0
        Me.Wizard.TabIndex = 0
        '
        'WizardPage
        '
        Me.WizardPage.BackEnabled = True
        Me.WizardPage.Controls.Add(Me.TypeLabel)
        Me.WizardPage.Controls.Add(Me.TypeComboBox)
        Me.WizardPage.Controls.Add(Me.ZValuesCheckBox)
        Me.WizardPage.Controls.Add(Me.cmdResultShape)
        Me.WizardPage.Controls.Add(Me.txtResult)
        Me.WizardPage.Controls.Add(Me.LayerComboBox)
        Me.WizardPage.Controls.Add(Me.OutputLabel)
        Me.WizardPage.Controls.Add(Me.LayerPromptLabel)
        Me.WizardPage.FinishEnabled = True
        Me.WizardPage.HelpText = "...."
        Me.WizardPage.Location = New System.Drawing.Point(0, 50)
        Me.WizardPage.Name = "WizardPage1"
        Me.WizardPage.NextEnabled = False
        Me.WizardPage.Size = New System.Drawing.Size(285, 200)
        Me.WizardPage.TabIndex = 21
        Me.WizardPage.TabStop = False
        '
        'TypeLabel
        '
        Me.TypeLabel.AutoSize = True
        Me.TypeLabel.Location = New System.Drawing.Point(16, 170)
        Me.TypeLabel.Name = "labType"
        Me.TypeLabel.Size = New System.Drawing.Size(92, 13)
        Me.TypeLabel.TabIndex = 22
        Me.TypeLabel.Text = "Grid [Surface] Type"
        Me.TypeLabel.Visible = False
        '
        'TypeComboBox
        '
        Me.TypeComboBox.FormattingEnabled = True
        Me.TypeComboBox.Location = New System.Drawing.Point(149, 167)
        Me.TypeComboBox.Name = "cmbType"
        Me.TypeComboBox.Size = New System.Drawing.Size(120, 21)
        Me.TypeComboBox.TabIndex = 21
        Me.TypeComboBox.Visible = False
        '
        'ZValuesCheckBox
        '
        Me.ZValuesCheckBox.AutoSize = True
        Me.ZValuesCheckBox.Location = New System.Drawing.Point(18, 139)
        Me.ZValuesCheckBox.Name = "chkZ"
        Me.ZValuesCheckBox.Size = New System.Drawing.Size(160, 17)
        Me.ZValuesCheckBox.TabIndex = 20
        Me.ZValuesCheckBox.Text = "3D Features [Add Z Values]"
        Me.ZValuesCheckBox.UseVisualStyleBackColor = True
        Me.ZValuesCheckBox.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 102)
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
        Me.txtResult.Location = New System.Drawing.Point(18, 102)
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
        Me.LayerComboBox.Location = New System.Drawing.Point(18, 45)
        Me.LayerComboBox.Name = "cmbLay"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(251, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'OutputLabel
        '
        Me.OutputLabel.BackColor = System.Drawing.SystemColors.Control
        Me.OutputLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.OutputLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OutputLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OutputLabel.Location = New System.Drawing.Point(15, 82)
        Me.OutputLabel.Name = "labS1"
        Me.OutputLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OutputLabel.Size = New System.Drawing.Size(254, 17)
        Me.OutputLabel.TabIndex = 16
        Me.OutputLabel.Text = "Output Feature Class :"
        Me.OutputLabel.Visible = False
        '
        'LayerPromptLabel
        '
        Me.LayerPromptLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerPromptLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerPromptLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerPromptLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerPromptLabel.Location = New System.Drawing.Point(15, 25)
        Me.LayerPromptLabel.Name = "labS0"
        Me.LayerPromptLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerPromptLabel.Size = New System.Drawing.Size(220, 17)
        Me.LayerPromptLabel.TabIndex = 15
        Me.LayerPromptLabel.Text = "Select Grid [Surface] Layer :"
        '
        'frmETG_TIN2EdgesNodes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.Wizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmETG_TIN2EdgesNodes"
        Me.Text = "FenlaNiaTools - TIN2 Edges / Nodes"
        Me.Wizard.ResumeLayout(False)
        Me.WizardPage.ResumeLayout(False)
        Me.WizardPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Wizard As ETwizard.Wizard
    Friend WithEvents WizardPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents OutputLabel As System.Windows.Forms.Label
    Public WithEvents LayerPromptLabel As System.Windows.Forms.Label
    Friend WithEvents ZValuesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents TypeComboBox As System.Windows.Forms.ComboBox

End Class
End Namespace
