Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMultipatchToFromPolygon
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMultipatchToFromPolygon))
        Me.MainWizard = New ETwizard.Wizard
        Me.DetailsPage = New ETwizard.WizardPage
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.LayerComboBox = New System.Windows.Forms.ComboBox
        Me.LayerHintLabel = New System.Windows.Forms.Label
        Me.LayerHeadingLabel = New System.Windows.Forms.Label
        Me.TinLayerComboBox = New System.Windows.Forms.ComboBox
        Me.TinLabel = New System.Windows.Forms.Label
        Me.MainWizard.SuspendLayout()
        Me.DetailsPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.DetailsPage)
        Me.MainWizard.HelpTitle = "File Compress Tool"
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
        Me.DetailsPage.Controls.Add(Me.TinLayerComboBox)
        Me.DetailsPage.Controls.Add(Me.TinLabel)
        Me.DetailsPage.Controls.Add(Me.cmdResultShape)
        Me.DetailsPage.Controls.Add(Me.txtResult)
        Me.DetailsPage.Controls.Add(Me.LayerComboBox)
        Me.DetailsPage.Controls.Add(Me.LayerHintLabel)
        Me.DetailsPage.Controls.Add(Me.LayerHeadingLabel)
        Me.DetailsPage.FinishEnabled = True
        Me.DetailsPage.HelpText = "Final Result"
        Me.DetailsPage.Location = New System.Drawing.Point(0, 50)
        Me.DetailsPage.Name = "DetailsPage"
        Me.DetailsPage.NextEnabled = False
        Me.DetailsPage.Size = New System.Drawing.Size(285, 200)
        Me.DetailsPage.TabIndex = 21
        Me.DetailsPage.TabStop = False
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
        Me.LayerComboBox.Name = "LayerComboBox"
        Me.LayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerComboBox.Size = New System.Drawing.Size(251, 22)
        Me.LayerComboBox.TabIndex = 17
        '
        'LayerHintLabel
        '
        Me.LayerHintLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerHintLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerHintLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerHintLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerHintLabel.Location = New System.Drawing.Point(15, 82)
        Me.LayerHintLabel.Name = "LayerHintLabel"
        Me.LayerHintLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerHintLabel.Size = New System.Drawing.Size(254, 17)
        Me.LayerHintLabel.TabIndex = 16
        Me.LayerHintLabel.Text = "Enter a Name For the Results :"
        Me.LayerHintLabel.Visible = False
        '
        'LayerHeadingLabel
        '
        Me.LayerHeadingLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerHeadingLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerHeadingLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerHeadingLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerHeadingLabel.Location = New System.Drawing.Point(15, 25)
        Me.LayerHeadingLabel.Name = "LayerHeadingLabel"
        Me.LayerHeadingLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerHeadingLabel.Size = New System.Drawing.Size(220, 17)
        Me.LayerHeadingLabel.TabIndex = 15
        Me.LayerHeadingLabel.Text = "Select Multipatch Layer:"
        '
        'TinLayerComboBox
        '
        Me.TinLayerComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.TinLayerComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.TinLayerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TinLayerComboBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TinLayerComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TinLayerComboBox.Location = New System.Drawing.Point(18, 161)
        Me.TinLayerComboBox.Name = "TinLayerComboBox"
        Me.TinLayerComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TinLayerComboBox.Size = New System.Drawing.Size(251, 22)
        Me.TinLayerComboBox.TabIndex = 21
        Me.TinLayerComboBox.Visible = False
        '
        'TinLabel
        '
        Me.TinLabel.BackColor = System.Drawing.SystemColors.Control
        Me.TinLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TinLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TinLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TinLabel.Location = New System.Drawing.Point(15, 141)
        Me.TinLabel.Name = "TinLabel"
        Me.TinLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TinLabel.Size = New System.Drawing.Size(220, 17)
        Me.TinLabel.TabIndex = 20
        Me.TinLabel.Text = "Select TIN Layer:"
        Me.TinLabel.Visible = False
        '
        'frmMultipatchToFromPolygon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "frmMultipatchToFromPolygon"
        Me.Text = "Multipatch To Polygon/Polygon To Multipatch"
        Me.MainWizard.ResumeLayout(False)
        Me.DetailsPage.ResumeLayout(False)
        Me.DetailsPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents DetailsPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents LayerHintLabel As System.Windows.Forms.Label
    Public WithEvents LayerHeadingLabel As System.Windows.Forms.Label
    Public WithEvents TinLayerComboBox As System.Windows.Forms.ComboBox
    Public WithEvents TinLabel As System.Windows.Forms.Label
End Class
End Namespace
