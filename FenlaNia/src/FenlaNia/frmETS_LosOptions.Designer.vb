Namespace FenlaNia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_LosOptions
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
        Me.ObserverLabel = New System.Windows.Forms.Label
        Me.ObserverTextBox = New System.Windows.Forms.TextBox
        Me.TargetLabel = New System.Windows.Forms.Label
        Me.TargetTextBox = New System.Windows.Forms.TextBox
        Me.VisibleLabel = New System.Windows.Forms.Label
        Me.VisibleColorButton = New System.Windows.Forms.Button
        Me.InvisibleLabel = New System.Windows.Forms.Label
        Me.InvisibleColorButton = New System.Windows.Forms.Button
        Me.LineWidthLabel = New System.Windows.Forms.Label
        Me.LineWidthComboBox = New System.Windows.Forms.ComboBox
        Me.LineStyleLabel = New System.Windows.Forms.Label
        Me.LineStyleComboBox = New System.Windows.Forms.ComboBox
        Me.EarthCurvCheckBox = New System.Windows.Forms.CheckBox
        Me.RefractionCheckBox = New System.Windows.Forms.CheckBox
        Me.RefractionTextBox = New System.Windows.Forms.TextBox
        Me.RadioCheckBox = New System.Windows.Forms.CheckBox
        Me.RadioTextBox = New System.Windows.Forms.TextBox
        Me.BreaklinesCheckBox = New System.Windows.Forms.CheckBox
        Me.DeletePrevCheckBox = New System.Windows.Forms.CheckBox
        Me.RotationLabel = New System.Windows.Forms.Label
        Me.RotationTextBox = New System.Windows.Forms.TextBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.LosCancelButton = New System.Windows.Forms.Button
        Me.ColorDialog = New System.Windows.Forms.ColorDialog
        Me.SuspendLayout()
        '
        'ObserverLabel
        '
        Me.ObserverLabel.AutoSize = True
        Me.ObserverLabel.Location = New System.Drawing.Point(12, 15)
        Me.ObserverLabel.Name = "ObserverLabel"
        Me.ObserverLabel.Text = "Observer offset:"
        '
        'ObserverTextBox
        '
        Me.ObserverTextBox.Location = New System.Drawing.Point(150, 12)
        Me.ObserverTextBox.Name = "ObserverTextBox"
        Me.ObserverTextBox.Size = New System.Drawing.Size(70, 20)
        Me.ObserverTextBox.TabIndex = 0
        '
        'TargetLabel
        '
        Me.TargetLabel.AutoSize = True
        Me.TargetLabel.Location = New System.Drawing.Point(12, 42)
        Me.TargetLabel.Name = "TargetLabel"
        Me.TargetLabel.Text = "Target offset:"
        '
        'TargetTextBox
        '
        Me.TargetTextBox.Location = New System.Drawing.Point(150, 39)
        Me.TargetTextBox.Name = "TargetTextBox"
        Me.TargetTextBox.Size = New System.Drawing.Size(70, 20)
        Me.TargetTextBox.TabIndex = 1
        '
        'VisibleLabel
        '
        Me.VisibleLabel.AutoSize = True
        Me.VisibleLabel.Location = New System.Drawing.Point(12, 69)
        Me.VisibleLabel.Name = "VisibleLabel"
        Me.VisibleLabel.Text = "Visible colour:"
        '
        'VisibleColorButton
        '
        Me.VisibleColorButton.Location = New System.Drawing.Point(150, 66)
        Me.VisibleColorButton.Name = "VisibleColorButton"
        Me.VisibleColorButton.Size = New System.Drawing.Size(70, 21)
        Me.VisibleColorButton.TabIndex = 2
        '
        'InvisibleLabel
        '
        Me.InvisibleLabel.AutoSize = True
        Me.InvisibleLabel.Location = New System.Drawing.Point(12, 96)
        Me.InvisibleLabel.Name = "InvisibleLabel"
        Me.InvisibleLabel.Text = "Invisible colour:"
        '
        'InvisibleColorButton
        '
        Me.InvisibleColorButton.Location = New System.Drawing.Point(150, 93)
        Me.InvisibleColorButton.Name = "InvisibleColorButton"
        Me.InvisibleColorButton.Size = New System.Drawing.Size(70, 21)
        Me.InvisibleColorButton.TabIndex = 3
        '
        'LineWidthLabel
        '
        Me.LineWidthLabel.AutoSize = True
        Me.LineWidthLabel.Location = New System.Drawing.Point(12, 123)
        Me.LineWidthLabel.Name = "LineWidthLabel"
        Me.LineWidthLabel.Text = "Line width:"
        '
        'LineWidthComboBox
        '
        Me.LineWidthComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LineWidthComboBox.FormattingEnabled = True
        Me.LineWidthComboBox.Location = New System.Drawing.Point(150, 120)
        Me.LineWidthComboBox.Name = "LineWidthComboBox"
        Me.LineWidthComboBox.Size = New System.Drawing.Size(90, 21)
        Me.LineWidthComboBox.TabIndex = 4
        '
        'LineStyleLabel
        '
        Me.LineStyleLabel.AutoSize = True
        Me.LineStyleLabel.Location = New System.Drawing.Point(12, 150)
        Me.LineStyleLabel.Name = "LineStyleLabel"
        Me.LineStyleLabel.Text = "Line style:"
        '
        'LineStyleComboBox
        '
        Me.LineStyleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LineStyleComboBox.FormattingEnabled = True
        Me.LineStyleComboBox.Location = New System.Drawing.Point(150, 147)
        Me.LineStyleComboBox.Name = "LineStyleComboBox"
        Me.LineStyleComboBox.Size = New System.Drawing.Size(90, 21)
        Me.LineStyleComboBox.TabIndex = 5
        '
        'EarthCurvCheckBox
        '
        Me.EarthCurvCheckBox.AutoSize = True
        Me.EarthCurvCheckBox.Location = New System.Drawing.Point(15, 176)
        Me.EarthCurvCheckBox.Name = "EarthCurvCheckBox"
        Me.EarthCurvCheckBox.TabIndex = 6
        Me.EarthCurvCheckBox.Text = "Earth curvature"
        '
        'RefractionCheckBox
        '
        Me.RefractionCheckBox.AutoSize = True
        Me.RefractionCheckBox.Location = New System.Drawing.Point(15, 201)
        Me.RefractionCheckBox.Name = "RefractionCheckBox"
        Me.RefractionCheckBox.TabIndex = 7
        Me.RefractionCheckBox.Text = "Refraction coefficient"
        '
        'RefractionTextBox
        '
        Me.RefractionTextBox.Location = New System.Drawing.Point(170, 199)
        Me.RefractionTextBox.Name = "RefractionTextBox"
        Me.RefractionTextBox.Size = New System.Drawing.Size(70, 20)
        Me.RefractionTextBox.TabIndex = 8
        '
        'RadioCheckBox
        '
        Me.RadioCheckBox.AutoSize = True
        Me.RadioCheckBox.Location = New System.Drawing.Point(15, 226)
        Me.RadioCheckBox.Name = "RadioCheckBox"
        Me.RadioCheckBox.TabIndex = 9
        Me.RadioCheckBox.Text = "Radio K factor"
        '
        'RadioTextBox
        '
        Me.RadioTextBox.Location = New System.Drawing.Point(170, 224)
        Me.RadioTextBox.Name = "RadioTextBox"
        Me.RadioTextBox.Size = New System.Drawing.Size(70, 20)
        Me.RadioTextBox.TabIndex = 10
        '
        'BreaklinesCheckBox
        '
        Me.BreaklinesCheckBox.AutoSize = True
        Me.BreaklinesCheckBox.Location = New System.Drawing.Point(15, 251)
        Me.BreaklinesCheckBox.Name = "BreaklinesCheckBox"
        Me.BreaklinesCheckBox.TabIndex = 11
        Me.BreaklinesCheckBox.Text = "Draw breaklines"
        '
        'DeletePrevCheckBox
        '
        Me.DeletePrevCheckBox.AutoSize = True
        Me.DeletePrevCheckBox.Location = New System.Drawing.Point(15, 276)
        Me.DeletePrevCheckBox.Name = "DeletePrevCheckBox"
        Me.DeletePrevCheckBox.TabIndex = 12
        Me.DeletePrevCheckBox.Text = "Delete previous results on the map"
        '
        'RotationLabel
        '
        Me.RotationLabel.AutoSize = True
        Me.RotationLabel.Location = New System.Drawing.Point(12, 303)
        Me.RotationLabel.Name = "RotationLabel"
        Me.RotationLabel.Text = "Rotation angle (degrees):"
        '
        'RotationTextBox
        '
        Me.RotationTextBox.Location = New System.Drawing.Point(150, 300)
        Me.RotationTextBox.Name = "RotationTextBox"
        Me.RotationTextBox.Size = New System.Drawing.Size(70, 20)
        Me.RotationTextBox.TabIndex = 13
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(92, 336)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(72, 23)
        Me.OkButton.TabIndex = 14
        Me.OkButton.Text = "OK"
        '
        'LosCancelButton
        '
        Me.LosCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.LosCancelButton.Location = New System.Drawing.Point(170, 336)
        Me.LosCancelButton.Name = "LosCancelButton"
        Me.LosCancelButton.Size = New System.Drawing.Size(72, 23)
        Me.LosCancelButton.TabIndex = 15
        Me.LosCancelButton.Text = "Cancel"
        '
        'frmETS_LosOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.OkButton
        Me.CancelButton = Me.LosCancelButton
        Me.ClientSize = New System.Drawing.Size(254, 371)
        Me.Text = "Line of Sight Options"
        Me.Controls.Add(Me.LosCancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.RotationTextBox)
        Me.Controls.Add(Me.RotationLabel)
        Me.Controls.Add(Me.DeletePrevCheckBox)
        Me.Controls.Add(Me.BreaklinesCheckBox)
        Me.Controls.Add(Me.RadioTextBox)
        Me.Controls.Add(Me.RadioCheckBox)
        Me.Controls.Add(Me.RefractionTextBox)
        Me.Controls.Add(Me.RefractionCheckBox)
        Me.Controls.Add(Me.EarthCurvCheckBox)
        Me.Controls.Add(Me.LineStyleComboBox)
        Me.Controls.Add(Me.LineStyleLabel)
        Me.Controls.Add(Me.LineWidthComboBox)
        Me.Controls.Add(Me.LineWidthLabel)
        Me.Controls.Add(Me.InvisibleColorButton)
        Me.Controls.Add(Me.InvisibleLabel)
        Me.Controls.Add(Me.VisibleColorButton)
        Me.Controls.Add(Me.VisibleLabel)
        Me.Controls.Add(Me.TargetTextBox)
        Me.Controls.Add(Me.TargetLabel)
        Me.Controls.Add(Me.ObserverTextBox)
        Me.Controls.Add(Me.ObserverLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_LosOptions"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ObserverLabel As System.Windows.Forms.Label
    Friend WithEvents ObserverTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TargetLabel As System.Windows.Forms.Label
    Friend WithEvents TargetTextBox As System.Windows.Forms.TextBox
    Friend WithEvents VisibleLabel As System.Windows.Forms.Label
    Friend WithEvents VisibleColorButton As System.Windows.Forms.Button
    Friend WithEvents InvisibleLabel As System.Windows.Forms.Label
    Friend WithEvents InvisibleColorButton As System.Windows.Forms.Button
    Friend WithEvents LineWidthLabel As System.Windows.Forms.Label
    Friend WithEvents LineWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LineStyleLabel As System.Windows.Forms.Label
    Friend WithEvents LineStyleComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents EarthCurvCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RefractionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RefractionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RadioCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RadioTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BreaklinesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DeletePrevCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RotationLabel As System.Windows.Forms.Label
    Friend WithEvents RotationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents LosCancelButton As System.Windows.Forms.Button
    Friend WithEvents ColorDialog As System.Windows.Forms.ColorDialog
End Class

End Namespace
