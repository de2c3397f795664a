Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_InterPointOptions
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
        Me.LayerLabel = New System.Windows.Forms.Label
        Me.LayerNameTextBox = New System.Windows.Forms.TextBox
        Me.PointLabelsGroup = New System.Windows.Forms.GroupBox
        Me.PositionGroup = New System.Windows.Forms.GroupBox
        Me.Position9Radio = New System.Windows.Forms.RadioButton
        Me.Position8Radio = New System.Windows.Forms.RadioButton
        Me.Position7Radio = New System.Windows.Forms.RadioButton
        Me.Position6Radio = New System.Windows.Forms.RadioButton
        Me.Position5Radio = New System.Windows.Forms.RadioButton
        Me.Position4Radio = New System.Windows.Forms.RadioButton
        Me.Position3Radio = New System.Windows.Forms.RadioButton
        Me.Position2Radio = New System.Windows.Forms.RadioButton
        Me.Position1Radio = New System.Windows.Forms.RadioButton
        Me.LabelsCheckBox = New System.Windows.Forms.CheckBox
        Me.LabelLineButton = New System.Windows.Forms.Button
        Me.LabelLineLabel = New System.Windows.Forms.Label
        Me.LabelBackLabel = New System.Windows.Forms.Label
        Me.LabelBackButton = New System.Windows.Forms.Button
        Me.LabelBackCheckBox = New System.Windows.Forms.CheckBox
        Me.LabelFontButton = New System.Windows.Forms.Button
        Me.DataPointsGroup = New System.Windows.Forms.GroupBox
        Me.LayerOptionRadio = New System.Windows.Forms.RadioButton
        Me.UserOptionRadio = New System.Windows.Forms.RadioButton
        Me.PointTypeComboBox = New System.Windows.Forms.ComboBox
        Me.PointTypeLabel = New System.Windows.Forms.Label
        Me.PointLineLabel = New System.Windows.Forms.Label
        Me.PointFillLabel = New System.Windows.Forms.Label
        Me.PointLineButton = New System.Windows.Forms.Button
        Me.PointFillButton = New System.Windows.Forms.Button
        Me.PointSizeLabel = New System.Windows.Forms.Label
        Me.PointSizeComboBox = New System.Windows.Forms.ComboBox
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ColorDialog = New System.Windows.Forms.ColorDialog
        Me.FontDialog = New System.Windows.Forms.FontDialog
        Me.SurfaceLabel = New System.Windows.Forms.Label
        Me.SurfaceComboBox = New System.Windows.Forms.ComboBox
        Me.PointLabelsGroup.SuspendLayout()
        Me.PositionGroup.SuspendLayout()
        Me.DataPointsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'LayerLabel
        '
        Me.LayerLabel.AutoSize = True
        Me.LayerLabel.Location = New System.Drawing.Point(8, 15)
        Me.LayerLabel.Name = "labPointName"
        Me.LayerLabel.Size = New System.Drawing.Size(36, 13)
        Me.LayerLabel.TabIndex = 7
        Me.LayerLabel.Text = "Name"
        '
        'LayerNameTextBox
        '
        Me.LayerNameTextBox.Location = New System.Drawing.Point(61, 12)
        Me.LayerNameTextBox.Name = "txtPointName"
        Me.LayerNameTextBox.ReadOnly = True
        Me.LayerNameTextBox.Size = New System.Drawing.Size(202, 20)
        Me.LayerNameTextBox.TabIndex = 6
        Me.LayerNameTextBox.Text = "Cross/Long Profile - Post 1"
        '
        'PointLabelsGroup
        '
        Me.PointLabelsGroup.Controls.Add(Me.PositionGroup)
        Me.PointLabelsGroup.Controls.Add(Me.LabelsCheckBox)
        Me.PointLabelsGroup.Controls.Add(Me.LabelLineButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelLineLabel)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackLabel)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackCheckBox)
        Me.PointLabelsGroup.Controls.Add(Me.LabelFontButton)
        Me.PointLabelsGroup.Location = New System.Drawing.Point(7, 158)
        Me.PointLabelsGroup.Name = "grpPointLabels"
        Me.PointLabelsGroup.Size = New System.Drawing.Size(350, 122)
        Me.PointLabelsGroup.TabIndex = 1
        Me.PointLabelsGroup.TabStop = False
        Me.PointLabelsGroup.Text = "Labels"
        '
        'PositionGroup
        '
        Me.PositionGroup.Controls.Add(Me.Position9Radio)
        Me.PositionGroup.Controls.Add(Me.Position8Radio)
        Me.PositionGroup.Controls.Add(Me.Position7Radio)
        Me.PositionGroup.Controls.Add(Me.Position6Radio)
        Me.PositionGroup.Controls.Add(Me.Position5Radio)
        Me.PositionGroup.Controls.Add(Me.Position4Radio)
        Me.PositionGroup.Controls.Add(Me.Position3Radio)
        Me.PositionGroup.Controls.Add(Me.Position2Radio)
        Me.PositionGroup.Controls.Add(Me.Position1Radio)
        Me.PositionGroup.Location = New System.Drawing.Point(246, 14)
        Me.PositionGroup.Name = "grpPosition"
        Me.PositionGroup.Size = New System.Drawing.Size(99, 100)
        Me.PositionGroup.TabIndex = 31
        Me.PositionGroup.TabStop = False
        Me.PositionGroup.Text = "Position"
        '
        'Position9Radio
        '
        Me.Position9Radio.AutoSize = True
        Me.Position9Radio.Location = New System.Drawing.Point(74, 79)
        Me.Position9Radio.Name = "opt9"
        Me.Position9Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position9Radio.TabIndex = 38
        Me.Position9Radio.TabStop = True
        Me.Position9Radio.UseVisualStyleBackColor = True
        '
        'Position8Radio
        '
        Me.Position8Radio.AutoSize = True
        Me.Position8Radio.Location = New System.Drawing.Point(44, 79)
        Me.Position8Radio.Name = "opt8"
        Me.Position8Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position8Radio.TabIndex = 37
        Me.Position8Radio.TabStop = True
        Me.Position8Radio.UseVisualStyleBackColor = True
        '
        'Position7Radio
        '
        Me.Position7Radio.AutoSize = True
        Me.Position7Radio.Location = New System.Drawing.Point(14, 79)
        Me.Position7Radio.Name = "opt7"
        Me.Position7Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position7Radio.TabIndex = 36
        Me.Position7Radio.TabStop = True
        Me.Position7Radio.UseVisualStyleBackColor = True
        '
        'Position6Radio
        '
        Me.Position6Radio.AutoSize = True
        Me.Position6Radio.Location = New System.Drawing.Point(74, 49)
        Me.Position6Radio.Name = "opt6"
        Me.Position6Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position6Radio.TabIndex = 35
        Me.Position6Radio.TabStop = True
        Me.Position6Radio.UseVisualStyleBackColor = True
        '
        'Position5Radio
        '
        Me.Position5Radio.AutoSize = True
        Me.Position5Radio.Location = New System.Drawing.Point(44, 49)
        Me.Position5Radio.Name = "opt5"
        Me.Position5Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position5Radio.TabIndex = 34
        Me.Position5Radio.TabStop = True
        Me.Position5Radio.UseVisualStyleBackColor = True
        '
        'Position4Radio
        '
        Me.Position4Radio.AutoSize = True
        Me.Position4Radio.Location = New System.Drawing.Point(14, 49)
        Me.Position4Radio.Name = "opt4"
        Me.Position4Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position4Radio.TabIndex = 33
        Me.Position4Radio.TabStop = True
        Me.Position4Radio.UseVisualStyleBackColor = True
        '
        'Position3Radio
        '
        Me.Position3Radio.AutoSize = True
        Me.Position3Radio.Location = New System.Drawing.Point(74, 19)
        Me.Position3Radio.Name = "opt3"
        Me.Position3Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position3Radio.TabIndex = 32
        Me.Position3Radio.TabStop = True
        Me.Position3Radio.UseVisualStyleBackColor = True
        '
        'Position2Radio
        '
        Me.Position2Radio.AutoSize = True
        Me.Position2Radio.Location = New System.Drawing.Point(44, 19)
        Me.Position2Radio.Name = "opt2"
        Me.Position2Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position2Radio.TabIndex = 31
        Me.Position2Radio.TabStop = True
        Me.Position2Radio.UseVisualStyleBackColor = True
        '
        'Position1Radio
        '
        Me.Position1Radio.AutoSize = True
        Me.Position1Radio.Location = New System.Drawing.Point(14, 19)
        Me.Position1Radio.Name = "opt1"
        Me.Position1Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position1Radio.TabIndex = 30
        Me.Position1Radio.TabStop = True
        Me.Position1Radio.UseVisualStyleBackColor = True
        '
        'LabelsCheckBox
        '
        Me.LabelsCheckBox.AutoSize = True
        Me.LabelsCheckBox.Location = New System.Drawing.Point(9, 19)
        Me.LabelsCheckBox.Name = "chkLabels"
        Me.LabelsCheckBox.Size = New System.Drawing.Size(94, 17)
        Me.LabelsCheckBox.TabIndex = 22
        Me.LabelsCheckBox.Text = "Show Labels"
        Me.LabelsCheckBox.UseVisualStyleBackColor = True
        '
        'LabelLineButton
        '
        Me.LabelLineButton.Location = New System.Drawing.Point(189, 91)
        Me.LabelLineButton.Name = "btnLabelLine"
        Me.LabelLineButton.Size = New System.Drawing.Size(30, 23)
        Me.LabelLineButton.TabIndex = 20
        Me.LabelLineButton.UseVisualStyleBackColor = True
        '
        'LabelLineLabel
        '
        Me.LabelLineLabel.AutoSize = True
        Me.LabelLineLabel.Location = New System.Drawing.Point(126, 96)
        Me.LabelLineLabel.Name = "labLabelLine"
        Me.LabelLineLabel.Size = New System.Drawing.Size(57, 13)
        Me.LabelLineLabel.TabIndex = 19
        Me.LabelLineLabel.Text = "Border Line"
        '
        'LabelBackLabel
        '
        Me.LabelBackLabel.AutoSize = True
        Me.LabelBackLabel.Location = New System.Drawing.Point(6, 96)
        Me.LabelBackLabel.Name = "labLabelBack"
        Me.LabelBackLabel.Size = New System.Drawing.Size(62, 13)
        Me.LabelBackLabel.TabIndex = 18
        Me.LabelBackLabel.Text = "Background"
        '
        'LabelBackButton
        '
        Me.LabelBackButton.Location = New System.Drawing.Point(74, 91)
        Me.LabelBackButton.Name = "btnLabelBack"
        Me.LabelBackButton.Size = New System.Drawing.Size(30, 23)
        Me.LabelBackButton.TabIndex = 17
        Me.LabelBackButton.UseVisualStyleBackColor = True
        '
        'LabelBackCheckBox
        '
        Me.LabelBackCheckBox.AutoSize = True
        Me.LabelBackCheckBox.Location = New System.Drawing.Point(9, 68)
        Me.LabelBackCheckBox.Name = "chkLabelBack"
        Me.LabelBackCheckBox.Size = New System.Drawing.Size(141, 17)
        Me.LabelBackCheckBox.TabIndex = 16
        Me.LabelBackCheckBox.Text = "Background Visiblility"
        Me.LabelBackCheckBox.UseVisualStyleBackColor = True
        '
        'LabelFontButton
        '
        Me.LabelFontButton.Location = New System.Drawing.Point(129, 19)
        Me.LabelFontButton.Name = "btnLabelFont"
        Me.LabelFontButton.Size = New System.Drawing.Size(80, 40)
        Me.LabelFontButton.TabIndex = 11
        Me.LabelFontButton.Text = "Font"
        Me.LabelFontButton.UseVisualStyleBackColor = True
        '
        'DataPointsGroup
        '
        Me.DataPointsGroup.Controls.Add(Me.LayerOptionRadio)
        Me.DataPointsGroup.Controls.Add(Me.UserOptionRadio)
        Me.DataPointsGroup.Controls.Add(Me.PointTypeComboBox)
        Me.DataPointsGroup.Controls.Add(Me.PointTypeLabel)
        Me.DataPointsGroup.Controls.Add(Me.PointLineLabel)
        Me.DataPointsGroup.Controls.Add(Me.PointFillLabel)
        Me.DataPointsGroup.Controls.Add(Me.PointLineButton)
        Me.DataPointsGroup.Controls.Add(Me.PointFillButton)
        Me.DataPointsGroup.Controls.Add(Me.PointSizeLabel)
        Me.DataPointsGroup.Controls.Add(Me.PointSizeComboBox)
        Me.DataPointsGroup.Location = New System.Drawing.Point(7, 65)
        Me.DataPointsGroup.Name = "grpDataPoints"
        Me.DataPointsGroup.Size = New System.Drawing.Size(350, 87)
        Me.DataPointsGroup.TabIndex = 0
        Me.DataPointsGroup.TabStop = False
        Me.DataPointsGroup.Text = "Data Points"
        '
        'LayerOptionRadio
        '
        Me.LayerOptionRadio.AutoSize = True
        Me.LayerOptionRadio.Location = New System.Drawing.Point(74, 56)
        Me.LayerOptionRadio.Name = "optLayer"
        Me.LayerOptionRadio.Size = New System.Drawing.Size(73, 17)
        Me.LayerOptionRadio.TabIndex = 18
        Me.LayerOptionRadio.TabStop = True
        Me.LayerOptionRadio.Text = "Use Layer"
        Me.LayerOptionRadio.UseVisualStyleBackColor = True
        '
        'UserOptionRadio
        '
        Me.UserOptionRadio.AutoSize = True
        Me.UserOptionRadio.Location = New System.Drawing.Point(162, 56)
        Me.UserOptionRadio.Name = "optUser"
        Me.UserOptionRadio.Size = New System.Drawing.Size(85, 17)
        Me.UserOptionRadio.TabIndex = 17
        Me.UserOptionRadio.TabStop = True
        Me.UserOptionRadio.Text = "User Defined"
        Me.UserOptionRadio.UseVisualStyleBackColor = True
        '
        'PointTypeComboBox
        '
        Me.PointTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PointTypeComboBox.FormattingEnabled = True
        Me.PointTypeComboBox.Location = New System.Drawing.Point(45, 20)
        Me.PointTypeComboBox.Name = "cmbPointType"
        Me.PointTypeComboBox.Size = New System.Drawing.Size(102, 21)
        Me.PointTypeComboBox.TabIndex = 16
        '
        'PointTypeLabel
        '
        Me.PointTypeLabel.AutoSize = True
        Me.PointTypeLabel.Location = New System.Drawing.Point(5, 23)
        Me.PointTypeLabel.Name = "labPointType"
        Me.PointTypeLabel.Size = New System.Drawing.Size(34, 13)
        Me.PointTypeLabel.TabIndex = 15
        Me.PointTypeLabel.Text = "Style"
        '
        'PointLineLabel
        '
        Me.PointLineLabel.AutoSize = True
        Me.PointLineLabel.Location = New System.Drawing.Point(252, 23)
        Me.PointLineLabel.Name = "lblPointLine"
        Me.PointLineLabel.Size = New System.Drawing.Size(57, 13)
        Me.PointLineLabel.TabIndex = 14
        Me.PointLineLabel.Text = "Border Line"
        '
        'PointFillLabel
        '
        Me.PointFillLabel.AutoSize = True
        Me.PointFillLabel.Location = New System.Drawing.Point(5, 58)
        Me.PointFillLabel.Name = "lblPointFill"
        Me.PointFillLabel.Size = New System.Drawing.Size(49, 13)
        Me.PointFillLabel.TabIndex = 13
        Me.PointFillLabel.Text = "Fill Color"
        '
        'PointLineButton
        '
        Me.PointLineButton.Location = New System.Drawing.Point(312, 18)
        Me.PointLineButton.Name = "btnPointLine"
        Me.PointLineButton.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PointLineButton.Size = New System.Drawing.Size(30, 23)
        Me.PointLineButton.TabIndex = 12
        Me.PointLineButton.UseVisualStyleBackColor = True
        '
        'PointFillButton
        '
        Me.PointFillButton.Location = New System.Drawing.Point(282, 53)
        Me.PointFillButton.Name = "btnPointFill"
        Me.PointFillButton.Size = New System.Drawing.Size(30, 23)
        Me.PointFillButton.TabIndex = 11
        Me.PointFillButton.UseVisualStyleBackColor = True
        '
        'PointSizeLabel
        '
        Me.PointSizeLabel.AutoSize = True
        Me.PointSizeLabel.Location = New System.Drawing.Point(153, 23)
        Me.PointSizeLabel.Name = "lblPointSize"
        Me.PointSizeLabel.Size = New System.Drawing.Size(30, 13)
        Me.PointSizeLabel.TabIndex = 10
        Me.PointSizeLabel.Text = "Size"
        '
        'PointSizeComboBox
        '
        Me.PointSizeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PointSizeComboBox.FormattingEnabled = True
        Me.PointSizeComboBox.Location = New System.Drawing.Point(189, 20)
        Me.PointSizeComboBox.Name = "cmbPointSize"
        Me.PointSizeComboBox.Size = New System.Drawing.Size(48, 21)
        Me.PointSizeComboBox.TabIndex = 9
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(217, 286)
        Me.ApplyButton.Name = "btnApply"
        Me.ApplyButton.Size = New System.Drawing.Size(67, 23)
        Me.ApplyButton.TabIndex = 3
        Me.ApplyButton.Text = "Apply"
        '
        'CloseButton
        '
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(290, 286)
        Me.CloseButton.Name = "btnClose"
        Me.CloseButton.Size = New System.Drawing.Size(67, 23)
        Me.CloseButton.TabIndex = 4
        Me.CloseButton.Text = "Close"
        '
        'FontDialog
        '
        Me.FontDialog.ShowColor = True
        '
        'SurfaceLabel
        '
        Me.SurfaceLabel.AutoSize = True
        Me.SurfaceLabel.Location = New System.Drawing.Point(8, 40)
        Me.SurfaceLabel.Name = "labSurface"
        Me.SurfaceLabel.Size = New System.Drawing.Size(47, 13)
        Me.SurfaceLabel.TabIndex = 15
        Me.SurfaceLabel.Text = "Surface"
        '
        'SurfaceComboBox
        '
        Me.SurfaceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SurfaceComboBox.FormattingEnabled = True
        Me.SurfaceComboBox.Location = New System.Drawing.Point(61, 37)
        Me.SurfaceComboBox.Name = "cmbSurface"
        Me.SurfaceComboBox.Size = New System.Drawing.Size(202, 21)
        Me.SurfaceComboBox.TabIndex = 14
        '
        'frmETS_InterPointOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(363, 315)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.Controls.Add(Me.SurfaceComboBox)
        Me.Controls.Add(Me.LayerLabel)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.LayerNameTextBox)
        Me.Controls.Add(Me.PointLabelsGroup)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.DataPointsGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_InterPointOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Profile PointProperties"
        Me.PointLabelsGroup.ResumeLayout(False)
        Me.PointLabelsGroup.PerformLayout()
        Me.PositionGroup.ResumeLayout(False)
        Me.PositionGroup.PerformLayout()
        Me.DataPointsGroup.ResumeLayout(False)
        Me.DataPointsGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents DataPointsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PointLineLabel As System.Windows.Forms.Label
    Friend WithEvents PointFillLabel As System.Windows.Forms.Label
    Friend WithEvents PointLineButton As System.Windows.Forms.Button
    Friend WithEvents PointFillButton As System.Windows.Forms.Button
    Friend WithEvents PointSizeLabel As System.Windows.Forms.Label
    Friend WithEvents PointSizeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PointLabelsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFontButton As System.Windows.Forms.Button
    Friend WithEvents LabelBackLabel As System.Windows.Forms.Label
    Friend WithEvents LabelBackButton As System.Windows.Forms.Button
    Friend WithEvents LabelBackCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents LabelLineButton As System.Windows.Forms.Button
    Friend WithEvents LabelLineLabel As System.Windows.Forms.Label
    Friend WithEvents FontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents PointTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PointTypeLabel As System.Windows.Forms.Label
    Friend WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents LayerNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LayerOptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents UserOptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents LabelsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PositionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Position9Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position8Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position7Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position6Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position5Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position4Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position3Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position2Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position1Radio As System.Windows.Forms.RadioButton
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
    Friend WithEvents SurfaceComboBox As System.Windows.Forms.ComboBox
End Class
End Namespace
