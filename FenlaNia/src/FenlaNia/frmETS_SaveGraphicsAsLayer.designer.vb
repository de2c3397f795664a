Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_SaveGraphicsAsLayer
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

    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents OptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents OutputGroup As System.Windows.Forms.GroupBox
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Friend WithEvents ProfileCheck As System.Windows.Forms.CheckBox
    Friend WithEvents DataCheck As System.Windows.Forms.CheckBox
    Friend WithEvents VertCheck As System.Windows.Forms.CheckBox
    Friend WithEvents BaseCheck As System.Windows.Forms.CheckBox
    Public WithEvents labSurface As System.Windows.Forms.Label
    Friend WithEvents ProfileText As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETS_SaveGraphicsAsLayer))
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.OptionsGroup = New System.Windows.Forms.GroupBox()
        Me.DataCheck = New System.Windows.Forms.CheckBox()
        Me.VertCheck = New System.Windows.Forms.CheckBox()
        Me.BaseCheck = New System.Windows.Forms.CheckBox()
        Me.ProfileCheck = New System.Windows.Forms.CheckBox()
        Me.OutputGroup = New System.Windows.Forms.GroupBox()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.cmdResultShape = New System.Windows.Forms.Button()
        Me.labSurface = New System.Windows.Forms.Label()
        Me.ProfileText = New System.Windows.Forms.TextBox()
        Me.OptionsGroup.SuspendLayout()
        Me.OutputGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(114, 226)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(60, 23)
        Me.SaveButton.TabIndex = 2
        Me.SaveButton.Text = "Save"
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(180, 226)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(60, 23)
        Me.CancelBtn.TabIndex = 3
        Me.CancelBtn.Text = "&Cancel"
        '
        'OptionsGroup
        '
        Me.OptionsGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionsGroup.Controls.Add(Me.DataCheck)
        Me.OptionsGroup.Controls.Add(Me.VertCheck)
        Me.OptionsGroup.Controls.Add(Me.BaseCheck)
        Me.OptionsGroup.Controls.Add(Me.ProfileCheck)
        Me.OptionsGroup.Location = New System.Drawing.Point(15, 43)
        Me.OptionsGroup.Name = "OptionsGroup"
        Me.OptionsGroup.Size = New System.Drawing.Size(225, 121)
        Me.OptionsGroup.TabIndex = 14
        Me.OptionsGroup.TabStop = False
        Me.OptionsGroup.Text = "Create the following layers:"
        '
        'DataCheck
        '
        Me.DataCheck.AutoSize = True
        Me.DataCheck.Location = New System.Drawing.Point(20, 89)
        Me.DataCheck.Name = "DataCheck"
        Me.DataCheck.Size = New System.Drawing.Size(136, 17)
        Me.DataCheck.TabIndex = 3
        Me.DataCheck.Text = "Profile layer from Data"
        Me.DataCheck.UseVisualStyleBackColor = True
        '
        'VertCheck
        '
        Me.VertCheck.AutoSize = True
        Me.VertCheck.Location = New System.Drawing.Point(20, 66)
        Me.VertCheck.Name = "VertCheck"
        Me.VertCheck.Size = New System.Drawing.Size(119, 17)
        Me.VertCheck.TabIndex = 2
        Me.VertCheck.Text = "Data from Profile"
        Me.VertCheck.UseVisualStyleBackColor = True
        '
        'BaseCheck
        '
        Me.BaseCheck.AutoSize = True
        Me.BaseCheck.Location = New System.Drawing.Point(20, 43)
        Me.BaseCheck.Name = "BaseCheck"
        Me.BaseCheck.Size = New System.Drawing.Size(114, 17)
        Me.BaseCheck.TabIndex = 1
        Me.BaseCheck.Text = "Vertical Distances"
        Me.BaseCheck.UseVisualStyleBackColor = True
        '
        'ProfileCheck
        '
        Me.ProfileCheck.AutoSize = True
        Me.ProfileCheck.Location = New System.Drawing.Point(20, 20)
        Me.ProfileCheck.Name = "ProfileCheck"
        Me.ProfileCheck.Size = New System.Drawing.Size(78, 17)
        Me.ProfileCheck.TabIndex = 0
        Me.ProfileCheck.Text = "Base Layer"
        Me.ProfileCheck.UseVisualStyleBackColor = True
        '
        'OutputGroup
        '
        Me.OutputGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutputGroup.Controls.Add(Me.txtResult)
        Me.OutputGroup.Controls.Add(Me.cmdResultShape)
        Me.OutputGroup.Location = New System.Drawing.Point(15, 170)
        Me.OutputGroup.Name = "OutputGroup"
        Me.OutputGroup.Size = New System.Drawing.Size(225, 50)
        Me.OutputGroup.TabIndex = 15
        Me.OutputGroup.TabStop = False
        Me.OutputGroup.Text = "Save Graphics Layer to:"
        '
        'txtResult
        '
        Me.txtResult.AcceptsReturn = True
        Me.txtResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtResult.Enabled = False
        Me.txtResult.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(6, 19)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(182, 20)
        Me.txtResult.TabIndex = 21
        '
        'cmdResultShape
        '
        Me.cmdResultShape.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(194, 19)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 20
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = False
        '
        'labSurface
        '
        Me.labSurface.AutoSize = True
        Me.labSurface.BackColor = System.Drawing.SystemColors.Control
        Me.labSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.labSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labSurface.Location = New System.Drawing.Point(12, 18)
        Me.labSurface.Name = "labSurface"
        Me.labSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labSurface.Size = New System.Drawing.Size(77, 13)
        Me.labSurface.TabIndex = 16
        Me.labSurface.Text = "Select profile:"
        '
        'ProfileText
        '
        Me.ProfileText.Enabled = False
        Me.ProfileText.Location = New System.Drawing.Point(95, 15)
        Me.ProfileText.Name = "ProfileText"
        Me.ProfileText.Size = New System.Drawing.Size(145, 20)
        Me.ProfileText.TabIndex = 17
        '
        'frmETS_SaveGraphicsAsLayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(252, 256)
        Me.Controls.Add(Me.ProfileText)
        Me.Controls.Add(Me.labSurface)
        Me.Controls.Add(Me.OutputGroup)
        Me.Controls.Add(Me.OptionsGroup)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.CancelBtn)
        Me.MaximumSize = New System.Drawing.Size(260, 290)
        Me.MinimumSize = New System.Drawing.Size(260, 290)
        Me.Name = "frmETS_SaveGraphicsAsLayer"
        Me.Text = "Save Graphics As Layers"
        Me.OptionsGroup.ResumeLayout(False)
        Me.OptionsGroup.PerformLayout()
        Me.OutputGroup.ResumeLayout(False)
        Me.OutputGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
