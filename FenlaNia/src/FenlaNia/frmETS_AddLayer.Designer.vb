Namespace FenlaNia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_AddLayer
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
        Me.cmbLay = New System.Windows.Forms.ComboBox
        Me.SurfaceLabel = New System.Windows.Forms.Label
        Me.cmbSurface = New System.Windows.Forms.ComboBox
        Me.FieldLabel = New System.Windows.Forms.Label
        Me.NameFieldCombo = New System.Windows.Forms.ComboBox
        Me.ElevationLabel = New System.Windows.Forms.Label
        Me.ElevationFieldCombo = New System.Windows.Forms.ComboBox
        Me.BufferLabel = New System.Windows.Forms.Label
        Me.BufferTextBox = New System.Windows.Forms.TextBox
        Me.GraphTypeLabel = New System.Windows.Forms.Label
        Me.GraphTypeCombo = New System.Windows.Forms.ComboBox
        Me.StackedCheckBox = New System.Windows.Forms.CheckBox
        Me.AddButton = New System.Windows.Forms.Button
        Me.AddCancelButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LayerLabel
        '
        Me.LayerLabel.AutoSize = True
        Me.LayerLabel.Location = New System.Drawing.Point(12, 15)
        Me.LayerLabel.Name = "LayerLabel"
        Me.LayerLabel.Text = "Layer:"
        '
        'cmbLay
        '
        Me.cmbLay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLay.FormattingEnabled = True
        Me.cmbLay.Location = New System.Drawing.Point(130, 12)
        Me.cmbLay.Name = "cmbLay"
        Me.cmbLay.Size = New System.Drawing.Size(180, 21)
        Me.cmbLay.TabIndex = 0
        '
        'SurfaceLabel
        '
        Me.SurfaceLabel.AutoSize = True
        Me.SurfaceLabel.Location = New System.Drawing.Point(12, 42)
        Me.SurfaceLabel.Name = "SurfaceLabel"
        Me.SurfaceLabel.Text = "Surface:"
        '
        'cmbSurface
        '
        Me.cmbSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSurface.FormattingEnabled = True
        Me.cmbSurface.Location = New System.Drawing.Point(130, 39)
        Me.cmbSurface.Name = "cmbSurface"
        Me.cmbSurface.Size = New System.Drawing.Size(180, 21)
        Me.cmbSurface.TabIndex = 1
        '
        'FieldLabel
        '
        Me.FieldLabel.AutoSize = True
        Me.FieldLabel.Location = New System.Drawing.Point(12, 69)
        Me.FieldLabel.Name = "FieldLabel"
        Me.FieldLabel.Text = "Name field:"
        '
        'NameFieldCombo
        '
        Me.NameFieldCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NameFieldCombo.FormattingEnabled = True
        Me.NameFieldCombo.Location = New System.Drawing.Point(130, 66)
        Me.NameFieldCombo.Name = "gko"
        Me.NameFieldCombo.Size = New System.Drawing.Size(180, 21)
        Me.NameFieldCombo.TabIndex = 2
        '
        'ElevationLabel
        '
        Me.ElevationLabel.AutoSize = True
        Me.ElevationLabel.Location = New System.Drawing.Point(12, 96)
        Me.ElevationLabel.Name = "ElevationLabel"
        Me.ElevationLabel.Text = "Elevation field:"
        '
        'ElevationFieldCombo
        '
        Me.ElevationFieldCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ElevationFieldCombo.FormattingEnabled = True
        Me.ElevationFieldCombo.Location = New System.Drawing.Point(130, 93)
        Me.ElevationFieldCombo.Name = "gkc"
        Me.ElevationFieldCombo.Size = New System.Drawing.Size(180, 21)
        Me.ElevationFieldCombo.TabIndex = 3
        '
        'BufferLabel
        '
        Me.BufferLabel.AutoSize = True
        Me.BufferLabel.Location = New System.Drawing.Point(12, 123)
        Me.BufferLabel.Name = "BufferLabel"
        Me.BufferLabel.Text = "Buffer distance:"
        '
        'BufferTextBox
        '
        Me.BufferTextBox.Location = New System.Drawing.Point(130, 120)
        Me.BufferTextBox.Name = "gkr"
        Me.BufferTextBox.Size = New System.Drawing.Size(80, 20)
        Me.BufferTextBox.TabIndex = 4
        Me.BufferTextBox.Text = "0"
        '
        'GraphTypeLabel
        '
        Me.GraphTypeLabel.AutoSize = True
        Me.GraphTypeLabel.Location = New System.Drawing.Point(12, 150)
        Me.GraphTypeLabel.Name = "GraphTypeLabel"
        Me.GraphTypeLabel.Text = "Graph type:"
        '
        'GraphTypeCombo
        '
        Me.GraphTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GraphTypeCombo.FormattingEnabled = True
        Me.GraphTypeCombo.Items.AddRange(New Object() {"5", "3", "7"})
        Me.GraphTypeCombo.Location = New System.Drawing.Point(130, 147)
        Me.GraphTypeCombo.Name = "GraphTypeCombo"
        Me.GraphTypeCombo.Size = New System.Drawing.Size(80, 21)
        Me.GraphTypeCombo.TabIndex = 5
        '
        'StackedCheckBox
        '
        Me.StackedCheckBox.AutoSize = True
        Me.StackedCheckBox.Location = New System.Drawing.Point(130, 176)
        Me.StackedCheckBox.Name = "gkp"
        Me.StackedCheckBox.TabIndex = 6
        Me.StackedCheckBox.Text = "Stacked on the surface"
        '
        'AddButton
        '
        Me.AddButton.Location = New System.Drawing.Point(162, 208)
        Me.AddButton.Name = "AddButton"
        Me.AddButton.Size = New System.Drawing.Size(72, 23)
        Me.AddButton.TabIndex = 7
        Me.AddButton.Text = "Add"
        '
        'AddCancelButton
        '
        Me.AddCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AddCancelButton.Location = New System.Drawing.Point(238, 208)
        Me.AddCancelButton.Name = "AddCancelButton"
        Me.AddCancelButton.Size = New System.Drawing.Size(72, 23)
        Me.AddCancelButton.TabIndex = 8
        Me.AddCancelButton.Text = "Cancel"
        '
        'frmETS_AddLayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.AddButton
        Me.CancelButton = Me.AddCancelButton
        Me.ClientSize = New System.Drawing.Size(322, 243)
        Me.Text = "Add Layer Profile"
        Me.Controls.Add(Me.AddCancelButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.StackedCheckBox)
        Me.Controls.Add(Me.GraphTypeCombo)
        Me.Controls.Add(Me.GraphTypeLabel)
        Me.Controls.Add(Me.BufferTextBox)
        Me.Controls.Add(Me.BufferLabel)
        Me.Controls.Add(Me.ElevationFieldCombo)
        Me.Controls.Add(Me.ElevationLabel)
        Me.Controls.Add(Me.NameFieldCombo)
        Me.Controls.Add(Me.FieldLabel)
        Me.Controls.Add(Me.cmbSurface)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.Controls.Add(Me.cmbLay)
        Me.Controls.Add(Me.LayerLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_AddLayer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents cmbLay As System.Windows.Forms.ComboBox
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
    Friend WithEvents cmbSurface As System.Windows.Forms.ComboBox
    Friend WithEvents FieldLabel As System.Windows.Forms.Label
    Friend WithEvents NameFieldCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ElevationLabel As System.Windows.Forms.Label
    Friend WithEvents ElevationFieldCombo As System.Windows.Forms.ComboBox
    Friend WithEvents BufferLabel As System.Windows.Forms.Label
    Friend WithEvents BufferTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GraphTypeLabel As System.Windows.Forms.Label
    Friend WithEvents GraphTypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents StackedCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents AddCancelButton As System.Windows.Forms.Button
End Class

End Namespace
