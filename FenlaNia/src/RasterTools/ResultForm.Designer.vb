Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResultForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ResultToolTip As System.Windows.Forms.ToolTip
    Public WithEvents ResultShapeButton As System.Windows.Forms.Button
    Public WithEvents ResultTextBox As System.Windows.Forms.TextBox
    Public WithEvents CurrentLabel As System.Windows.Forms.Label
    Public WithEvents SecondLabel As System.Windows.Forms.Label
    Public WithEvents FirstLabel As System.Windows.Forms.Label
    Public WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CloseMainCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AddHalfCellCheckBox As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ResultToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.ResultTextBox = New System.Windows.Forms.TextBox
        Me.ResultShapeButton = New System.Windows.Forms.Button
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.CurrentLabel = New System.Windows.Forms.Label
        Me.CloseMainCheckBox = New System.Windows.Forms.CheckBox
        Me.AddHalfCellCheckBox = New System.Windows.Forms.CheckBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.OptionsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Controls.Add(Me.FirstLabel)
        Me.OptionsGroupBox.Controls.Add(Me.ResultTextBox)
        Me.OptionsGroupBox.Controls.Add(Me.ResultShapeButton)
        Me.OptionsGroupBox.Controls.Add(Me.SecondLabel)
        Me.OptionsGroupBox.Controls.Add(Me.CurrentLabel)
        Me.OptionsGroupBox.Controls.Add(Me.CloseMainCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.AddHalfCellCheckBox)
        Me.OptionsGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.OptionsGroupBox.Name = "OptionsGroupBox"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(360, 150)
        Me.OptionsGroupBox.TabIndex = 0
        Me.OptionsGroupBox.Text = "Settings"
        '
        'FirstLabel
        '
        Me.FirstLabel.AutoSize = True
        Me.FirstLabel.Location = New System.Drawing.Point(10, 22)
        Me.FirstLabel.Name = "FirstLabel"
        Me.FirstLabel.Text = "Output folder:"
        '
        'ResultTextBox
        '
        Me.ResultTextBox.Location = New System.Drawing.Point(10, 40)
        Me.ResultTextBox.Name = "ResultTextBox"
        Me.ResultTextBox.Size = New System.Drawing.Size(305, 20)
        Me.ResultTextBox.TabIndex = 1
        '
        'ResultShapeButton
        '
        Me.ResultShapeButton.Location = New System.Drawing.Point(321, 38)
        Me.ResultShapeButton.Name = "ResultShapeButton"
        Me.ResultShapeButton.Size = New System.Drawing.Size(28, 23)
        Me.ResultShapeButton.TabIndex = 2
        Me.ResultShapeButton.Text = "..."
        '
        'SecondLabel
        '
        Me.SecondLabel.AutoSize = True
        Me.SecondLabel.Location = New System.Drawing.Point(10, 68)
        Me.SecondLabel.Name = "SecondLabel"
        Me.SecondLabel.Text = "Options:"
        '
        'CurrentLabel
        '
        Me.CurrentLabel.AutoSize = True
        Me.CurrentLabel.Location = New System.Drawing.Point(110, 68)
        Me.CurrentLabel.Name = "CurrentLabel"
        Me.CurrentLabel.Text = ""
        '
        'CloseMainCheckBox
        '
        Me.CloseMainCheckBox.AutoSize = True
        Me.CloseMainCheckBox.Checked = Global.My.MySettings.Default.closeMainDialog
        Me.CloseMainCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Global.My.MySettings.Default, "closeMainDialog", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CloseMainCheckBox.Location = New System.Drawing.Point(10, 94)
        Me.CloseMainCheckBox.Name = "CloseMainCheckBox"
        Me.CloseMainCheckBox.TabIndex = 94
        Me.CloseMainCheckBox.Text = "Close the main dialog when a tool has run"
        '
        'AddHalfCellCheckBox
        '
        Me.AddHalfCellCheckBox.AutoSize = True
        Me.AddHalfCellCheckBox.Checked = Global.My.MySettings.Default.addHalfCell
        Me.AddHalfCellCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Global.My.MySettings.Default, "addHalfCell", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.AddHalfCellCheckBox.Location = New System.Drawing.Point(10, 118)
        Me.AddHalfCellCheckBox.Name = "AddHalfCellCheckBox"
        Me.AddHalfCellCheckBox.TabIndex = 118
        Me.AddHalfCellCheckBox.Text = "Add half a cell to raster extents"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(216, 172)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(297, 172)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "Cancel"
        '
        'ResultForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.OkButton
        Me.ClientSize = New System.Drawing.Size(384, 207)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Settings"
        Me.Controls.Add(Me.OptionsGroupBox)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Name = "ResultForm"
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.OptionsGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
