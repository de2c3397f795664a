Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_InterLineOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Me.LineGroup = New System.Windows.Forms.GroupBox()
        Me.LineColorFromLabel = New System.Windows.Forms.Label()
        Me.LayerOption = New System.Windows.Forms.RadioButton()
        Me.LineWidthLabel = New System.Windows.Forms.Label()
        Me.LineThicknessCombo = New System.Windows.Forms.ComboBox()
        Me.UserOption = New System.Windows.Forms.RadioButton()
        Me.LineStyleLabel = New System.Windows.Forms.Label()
        Me.LineTypeCombo = New System.Windows.Forms.ComboBox()
        Me.LineColorButton = New System.Windows.Forms.Button()
        Me.LayerLabel = New System.Windows.Forms.Label()
        Me.LayerNameTextBox = New System.Windows.Forms.TextBox()
        Me.PointLabelsGroup = New System.Windows.Forms.GroupBox()
        Me.LocationOnLineCombo = New System.Windows.Forms.ComboBox()
        Me.LocationLabel = New System.Windows.Forms.Label()
        Me.LabelsCheck = New System.Windows.Forms.CheckBox()
        Me.PositionGroup = New System.Windows.Forms.GroupBox()
        Me.Position9Option = New System.Windows.Forms.RadioButton()
        Me.Position8Option = New System.Windows.Forms.RadioButton()
        Me.Position7Option = New System.Windows.Forms.RadioButton()
        Me.Position6Option = New System.Windows.Forms.RadioButton()
        Me.Position5Option = New System.Windows.Forms.RadioButton()
        Me.Position4Option = New System.Windows.Forms.RadioButton()
        Me.Position3Option = New System.Windows.Forms.RadioButton()
        Me.Position2Option = New System.Windows.Forms.RadioButton()
        Me.Position1Option = New System.Windows.Forms.RadioButton()
        Me.LabelLineButton = New System.Windows.Forms.Button()
        Me.LabelLineLabel = New System.Windows.Forms.Label()
        Me.LabelBackLabel = New System.Windows.Forms.Label()
        Me.LabelBackButton = New System.Windows.Forms.Button()
        Me.LabelFontButton = New System.Windows.Forms.Button()
        Me.LabelBackCheck = New System.Windows.Forms.CheckBox()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.ColorDialog = New System.Windows.Forms.ColorDialog()
        Me.FontDialog = New System.Windows.Forms.FontDialog()
        Me.SurfaceLabel = New System.Windows.Forms.Label()
        Me.SurfaceCombo = New System.Windows.Forms.ComboBox()
        Me.LineGroup.SuspendLayout()
        Me.PointLabelsGroup.SuspendLayout()
        Me.PositionGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'LineGroup
        '
        Me.LineGroup.Controls.Add(Me.LineColorFromLabel)
        Me.LineGroup.Controls.Add(Me.LayerOption)
        Me.LineGroup.Controls.Add(Me.LineWidthLabel)
        Me.LineGroup.Controls.Add(Me.LineThicknessCombo)
        Me.LineGroup.Controls.Add(Me.UserOption)
        Me.LineGroup.Controls.Add(Me.LineStyleLabel)
        Me.LineGroup.Controls.Add(Me.LineTypeCombo)
        Me.LineGroup.Controls.Add(Me.LineColorButton)
        Me.LineGroup.Location = New System.Drawing.Point(11, 62)
        Me.LineGroup.Name = "grpLine"
        Me.LineGroup.Size = New System.Drawing.Size(349, 79)
        Me.LineGroup.TabIndex = 8
        Me.LineGroup.TabStop = False
        Me.LineGroup.Text = "Line"
        '
        'LineColorFromLabel
        '
        Me.LineColorFromLabel.AutoSize = True
        Me.LineColorFromLabel.Location = New System.Drawing.Point(6, 55)
        Me.LineColorFromLabel.Name = "labLineColorFrom"
        Me.LineColorFromLabel.Size = New System.Drawing.Size(83, 13)
        Me.LineColorFromLabel.TabIndex = 19
        Me.LineColorFromLabel.Text = "Surface Surface"
        '
        'LayerOption
        '
        Me.LayerOption.AutoSize = True
        Me.LayerOption.Location = New System.Drawing.Point(105, 53)
        Me.LayerOption.Name = "optLayer"
        Me.LayerOption.Size = New System.Drawing.Size(73, 17)
        Me.LayerOption.TabIndex = 18
        Me.LayerOption.TabStop = True
        Me.LayerOption.Text = "From &File"
        Me.LayerOption.UseVisualStyleBackColor = True
        '
        'LineWidthLabel
        '
        Me.LineWidthLabel.AutoSize = True
        Me.LineWidthLabel.Location = New System.Drawing.Point(196, 25)
        Me.LineWidthLabel.Name = "labLineWidth"
        Me.LineWidthLabel.Size = New System.Drawing.Size(61, 13)
        Me.LineWidthLabel.TabIndex = 9
        Me.LineWidthLabel.Text = "Line Width:"
        '
        'LineThicknessCombo
        '
        Me.LineThicknessCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LineThicknessCombo.FormattingEnabled = True
        Me.LineThicknessCombo.Location = New System.Drawing.Point(263, 21)
        Me.LineThicknessCombo.Name = "cmbLineThickness"
        Me.LineThicknessCombo.Size = New System.Drawing.Size(76, 21)
        Me.LineThicknessCombo.TabIndex = 8
        '
        'UserOption
        '
        Me.UserOption.AutoSize = True
        Me.UserOption.Location = New System.Drawing.Point(192, 53)
        Me.UserOption.Name = "optUser"
        Me.UserOption.Size = New System.Drawing.Size(85, 17)
        Me.UserOption.TabIndex = 17
        Me.UserOption.TabStop = True
        Me.UserOption.Text = "International"
        Me.UserOption.UseVisualStyleBackColor = True
        '
        'LineStyleLabel
        '
        Me.LineStyleLabel.AutoSize = True
        Me.LineStyleLabel.Location = New System.Drawing.Point(5, 25)
        Me.LineStyleLabel.Name = "labLineStyle"
        Me.LineStyleLabel.Size = New System.Drawing.Size(56, 13)
        Me.LineStyleLabel.TabIndex = 6
        Me.LineStyleLabel.Text = "Line Style"
        '
        'LineTypeCombo
        '
        Me.LineTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LineTypeCombo.FormattingEnabled = True
        Me.LineTypeCombo.Location = New System.Drawing.Point(67, 21)
        Me.LineTypeCombo.Name = "cmbLineType"
        Me.LineTypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.LineTypeCombo.TabIndex = 5
        '
        'LineColorButton
        '
        Me.LineColorButton.Location = New System.Drawing.Point(283, 50)
        Me.LineColorButton.Name = "btnLineColor"
        Me.LineColorButton.Size = New System.Drawing.Size(56, 22)
        Me.LineColorButton.TabIndex = 4
        Me.LineColorButton.UseVisualStyleBackColor = True
        Me.LineColorButton.Visible = False
        '
        'LayerLabel
        '
        Me.LayerLabel.AutoSize = True
        Me.LayerLabel.Location = New System.Drawing.Point(8, 15)
        Me.LayerLabel.Name = "labLayer"
        Me.LayerLabel.Size = New System.Drawing.Size(36, 13)
        Me.LayerLabel.TabIndex = 7
        Me.LayerLabel.Text = "Name"
        '
        'LayerNameTextBox
        '
        Me.LayerNameTextBox.Location = New System.Drawing.Point(66, 12)
        Me.LayerNameTextBox.Name = "txtLayerName"
        Me.LayerNameTextBox.ReadOnly = True
        Me.LayerNameTextBox.Size = New System.Drawing.Size(202, 20)
        Me.LayerNameTextBox.TabIndex = 6
        Me.LayerNameTextBox.Text = "1"
        '
        'PointLabelsGroup
        '
        Me.PointLabelsGroup.Controls.Add(Me.LocationOnLineCombo)
        Me.PointLabelsGroup.Controls.Add(Me.LocationLabel)
        Me.PointLabelsGroup.Controls.Add(Me.LabelsCheck)
        Me.PointLabelsGroup.Controls.Add(Me.PositionGroup)
        Me.PointLabelsGroup.Controls.Add(Me.LabelLineButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelLineLabel)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackLabel)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelFontButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackCheck)
        Me.PointLabelsGroup.Location = New System.Drawing.Point(11, 147)
        Me.PointLabelsGroup.Name = "grpPointLabels"
        Me.PointLabelsGroup.Size = New System.Drawing.Size(349, 152)
        Me.PointLabelsGroup.TabIndex = 1
        Me.PointLabelsGroup.TabStop = False
        Me.PointLabelsGroup.Text = "Labels"
        '
        'LocationOnLineCombo
        '
        Me.LocationOnLineCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LocationOnLineCombo.FormattingEnabled = True
        Me.LocationOnLineCombo.Location = New System.Drawing.Point(96, 72)
        Me.LocationOnLineCombo.Name = "cmbLocationOnLine"
        Me.LocationOnLineCombo.Size = New System.Drawing.Size(82, 21)
        Me.LocationOnLineCombo.TabIndex = 34
        '
        'LocationLabel
        '
        Me.LocationLabel.AutoSize = True
        Me.LocationLabel.Location = New System.Drawing.Point(5, 75)
        Me.LocationLabel.Name = "labLocation"
        Me.LocationLabel.Size = New System.Drawing.Size(85, 13)
        Me.LocationLabel.TabIndex = 33
        Me.LocationLabel.Text = "Location on Line"
        '
        'LabelsCheck
        '
        Me.LabelsCheck.AutoSize = True
        Me.LabelsCheck.Location = New System.Drawing.Point(8, 21)
        Me.LabelsCheck.Name = "chkLabels"
        Me.LabelsCheck.Size = New System.Drawing.Size(94, 17)
        Me.LabelsCheck.TabIndex = 32
        Me.LabelsCheck.Text = "Display  Labels"
        Me.LabelsCheck.UseVisualStyleBackColor = True
        '
        'PositionGroup
        '
        Me.PositionGroup.Controls.Add(Me.Position9Option)
        Me.PositionGroup.Controls.Add(Me.Position8Option)
        Me.PositionGroup.Controls.Add(Me.Position7Option)
        Me.PositionGroup.Controls.Add(Me.Position6Option)
        Me.PositionGroup.Controls.Add(Me.Position5Option)
        Me.PositionGroup.Controls.Add(Me.Position4Option)
        Me.PositionGroup.Controls.Add(Me.Position3Option)
        Me.PositionGroup.Controls.Add(Me.Position2Option)
        Me.PositionGroup.Controls.Add(Me.Position1Option)
        Me.PositionGroup.Location = New System.Drawing.Point(244, 16)
        Me.PositionGroup.Name = "grpPosition"
        Me.PositionGroup.Size = New System.Drawing.Size(99, 100)
        Me.PositionGroup.TabIndex = 31
        Me.PositionGroup.TabStop = False
        Me.PositionGroup.Text = "Position"
        '
        'Position9Option
        '
        Me.Position9Option.AutoSize = True
        Me.Position9Option.Location = New System.Drawing.Point(74, 79)
        Me.Position9Option.Name = "opt9"
        Me.Position9Option.Size = New System.Drawing.Size(14, 13)
        Me.Position9Option.TabIndex = 38
        Me.Position9Option.TabStop = True
        Me.Position9Option.UseVisualStyleBackColor = True
        '
        'Position8Option
        '
        Me.Position8Option.AutoSize = True
        Me.Position8Option.Location = New System.Drawing.Point(44, 79)
        Me.Position8Option.Name = "opt8"
        Me.Position8Option.Size = New System.Drawing.Size(14, 13)
        Me.Position8Option.TabIndex = 37
        Me.Position8Option.TabStop = True
        Me.Position8Option.UseVisualStyleBackColor = True
        '
        'Position7Option
        '
        Me.Position7Option.AutoSize = True
        Me.Position7Option.Location = New System.Drawing.Point(14, 79)
        Me.Position7Option.Name = "opt7"
        Me.Position7Option.Size = New System.Drawing.Size(14, 13)
        Me.Position7Option.TabIndex = 36
        Me.Position7Option.TabStop = True
        Me.Position7Option.UseVisualStyleBackColor = True
        '
        'Position6Option
        '
        Me.Position6Option.AutoSize = True
        Me.Position6Option.Location = New System.Drawing.Point(74, 49)
        Me.Position6Option.Name = "opt6"
        Me.Position6Option.Size = New System.Drawing.Size(14, 13)
        Me.Position6Option.TabIndex = 35
        Me.Position6Option.TabStop = True
        Me.Position6Option.UseVisualStyleBackColor = True
        '
        'Position5Option
        '
        Me.Position5Option.AutoSize = True
        Me.Position5Option.Location = New System.Drawing.Point(44, 49)
        Me.Position5Option.Name = "opt5"
        Me.Position5Option.Size = New System.Drawing.Size(14, 13)
        Me.Position5Option.TabIndex = 34
        Me.Position5Option.TabStop = True
        Me.Position5Option.UseVisualStyleBackColor = True
        '
        'Position4Option
        '
        Me.Position4Option.AutoSize = True
        Me.Position4Option.Location = New System.Drawing.Point(14, 49)
        Me.Position4Option.Name = "opt4"
        Me.Position4Option.Size = New System.Drawing.Size(14, 13)
        Me.Position4Option.TabIndex = 33
        Me.Position4Option.TabStop = True
        Me.Position4Option.UseVisualStyleBackColor = True
        '
        'Position3Option
        '
        Me.Position3Option.AutoSize = True
        Me.Position3Option.Location = New System.Drawing.Point(74, 19)
        Me.Position3Option.Name = "opt3"
        Me.Position3Option.Size = New System.Drawing.Size(14, 13)
        Me.Position3Option.TabIndex = 32
        Me.Position3Option.TabStop = True
        Me.Position3Option.UseVisualStyleBackColor = True
        '
        'Position2Option
        '
        Me.Position2Option.AutoSize = True
        Me.Position2Option.Location = New System.Drawing.Point(44, 19)
        Me.Position2Option.Name = "opt2"
        Me.Position2Option.Size = New System.Drawing.Size(14, 13)
        Me.Position2Option.TabIndex = 31
        Me.Position2Option.TabStop = True
        Me.Position2Option.UseVisualStyleBackColor = True
        '
        'Position1Option
        '
        Me.Position1Option.AutoSize = True
        Me.Position1Option.Location = New System.Drawing.Point(14, 19)
        Me.Position1Option.Name = "opt1"
        Me.Position1Option.Size = New System.Drawing.Size(14, 13)
        Me.Position1Option.TabIndex = 30
        Me.Position1Option.TabStop = True
        Me.Position1Option.UseVisualStyleBackColor = True
        '
        'LabelLineButton
        '
        Me.LabelLineButton.Location = New System.Drawing.Point(173, 122)
        Me.LabelLineButton.Name = "btnLabelLine"
        Me.LabelLineButton.Size = New System.Drawing.Size(30, 23)
        Me.LabelLineButton.TabIndex = 20
        Me.LabelLineButton.UseVisualStyleBackColor = True
        '
        'LabelLineLabel
        '
        Me.LabelLineLabel.AutoSize = True
        Me.LabelLineLabel.Location = New System.Drawing.Point(110, 127)
        Me.LabelLineLabel.Name = "labLabelLine"
        Me.LabelLineLabel.Size = New System.Drawing.Size(57, 13)
        Me.LabelLineLabel.TabIndex = 19
        Me.LabelLineLabel.Text = "Border Line"
        '
        'LabelBackLabel
        '
        Me.LabelBackLabel.AutoSize = True
        Me.LabelBackLabel.Location = New System.Drawing.Point(6, 127)
        Me.LabelBackLabel.Name = "labLabelBack"
        Me.LabelBackLabel.Size = New System.Drawing.Size(62, 13)
        Me.LabelBackLabel.TabIndex = 18
        Me.LabelBackLabel.Text = "Background"
        '
        'LabelBackButton
        '
        Me.LabelBackButton.Location = New System.Drawing.Point(74, 122)
        Me.LabelBackButton.Name = "btnLabelBack"
        Me.LabelBackButton.Size = New System.Drawing.Size(30, 23)
        Me.LabelBackButton.TabIndex = 17
        Me.LabelBackButton.UseVisualStyleBackColor = True
        '
        'LabelFontButton
        '
        Me.LabelFontButton.Location = New System.Drawing.Point(123, 21)
        Me.LabelFontButton.Name = "btnLabelFont"
        Me.LabelFontButton.Size = New System.Drawing.Size(80, 40)
        Me.LabelFontButton.TabIndex = 11
        Me.LabelFontButton.Text = "Box"
        Me.LabelFontButton.UseVisualStyleBackColor = True
        '
        'LabelBackCheck
        '
        Me.LabelBackCheck.AutoSize = True
        Me.LabelBackCheck.Location = New System.Drawing.Point(8, 99)
        Me.LabelBackCheck.Name = "chkLabelBack"
        Me.LabelBackCheck.Size = New System.Drawing.Size(141, 17)
        Me.LabelBackCheck.TabIndex = 16
        Me.LabelBackCheck.Text = "Use Background Style"
        Me.LabelBackCheck.UseVisualStyleBackColor = True
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(220, 305)
        Me.ApplyButton.Name = "btnApply"
        Me.ApplyButton.Size = New System.Drawing.Size(67, 23)
        Me.ApplyButton.TabIndex = 3
        Me.ApplyButton.Text = "Apply"
        '
        'CloseButton
        '
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(293, 305)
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
        Me.SurfaceLabel.TabIndex = 13
        Me.SurfaceLabel.Text = "Surface"
        '
        'SurfaceCombo
        '
        Me.SurfaceCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SurfaceCombo.FormattingEnabled = True
        Me.SurfaceCombo.Location = New System.Drawing.Point(66, 37)
        Me.SurfaceCombo.Name = "cmbSurface"
        Me.SurfaceCombo.Size = New System.Drawing.Size(202, 21)
        Me.SurfaceCombo.TabIndex = 12
        '
        'frmETS_InterLineOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(366, 335)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.Controls.Add(Me.SurfaceCombo)
        Me.Controls.Add(Me.LineGroup)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.LayerLabel)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.LayerNameTextBox)
        Me.Controls.Add(Me.PointLabelsGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_InterLineOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "International Line Options"
        Me.LineGroup.ResumeLayout(False)
        Me.LineGroup.PerformLayout()
        Me.PointLabelsGroup.ResumeLayout(False)
        Me.PointLabelsGroup.PerformLayout()
        Me.PositionGroup.ResumeLayout(False)
        Me.PositionGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents PointLabelsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFontButton As System.Windows.Forms.Button
    Friend WithEvents LabelBackLabel As System.Windows.Forms.Label
    Friend WithEvents LabelBackButton As System.Windows.Forms.Button
    Friend WithEvents LabelBackCheck As System.Windows.Forms.CheckBox
    Friend WithEvents LabelLineButton As System.Windows.Forms.Button
    Friend WithEvents LabelLineLabel As System.Windows.Forms.Label
    Friend WithEvents FontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents LayerNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LayerOption As System.Windows.Forms.RadioButton
    Friend WithEvents UserOption As System.Windows.Forms.RadioButton
    Friend WithEvents LineGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LineWidthLabel As System.Windows.Forms.Label
    Friend WithEvents LineThicknessCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LineStyleLabel As System.Windows.Forms.Label
    Friend WithEvents LineTypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LineColorButton As System.Windows.Forms.Button
    Friend WithEvents LineColorFromLabel As System.Windows.Forms.Label
    Friend WithEvents PositionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Position9Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position8Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position7Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position6Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position5Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position4Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position3Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position2Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position1Option As System.Windows.Forms.RadioButton
    Friend WithEvents LabelsCheck As System.Windows.Forms.CheckBox
    Friend WithEvents LocationOnLineCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LocationLabel As System.Windows.Forms.Label
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
    Friend WithEvents SurfaceCombo As System.Windows.Forms.ComboBox
End Class
End Namespace
