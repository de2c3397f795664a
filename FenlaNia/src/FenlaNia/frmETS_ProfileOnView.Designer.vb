Namespace FenlaNia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_ProfileOnView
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
        Me.SurfaceLabel = New System.Windows.Forms.Label
        Me.cmbSurface = New System.Windows.Forms.ComboBox
        Me.ScaleLabel = New System.Windows.Forms.Label
        Me.ScaleTextBox = New System.Windows.Forms.TextBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.ViewCancelButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'SurfaceLabel
        '
        Me.SurfaceLabel.AutoSize = True
        Me.SurfaceLabel.Location = New System.Drawing.Point(12, 15)
        Me.SurfaceLabel.Name = "SurfaceLabel"
        Me.SurfaceLabel.Text = "Surface profile:"
        '
        'cmbSurface
        '
        Me.cmbSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSurface.FormattingEnabled = True
        Me.cmbSurface.Location = New System.Drawing.Point(150, 12)
        Me.cmbSurface.Name = "cmbSurface"
        Me.cmbSurface.Size = New System.Drawing.Size(100, 21)
        Me.cmbSurface.TabIndex = 0
        '
        'ScaleLabel
        '
        Me.ScaleLabel.AutoSize = True
        Me.ScaleLabel.Location = New System.Drawing.Point(12, 42)
        Me.ScaleLabel.Name = "ScaleLabel"
        Me.ScaleLabel.Text = "Map units per height unit:"
        '
        'ScaleTextBox
        '
        Me.ScaleTextBox.Location = New System.Drawing.Point(150, 39)
        Me.ScaleTextBox.Name = "ScaleTextBox"
        Me.ScaleTextBox.Size = New System.Drawing.Size(100, 20)
        Me.ScaleTextBox.TabIndex = 1
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(100, 75)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(72, 23)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "Draw"
        '
        'ViewCancelButton
        '
        Me.ViewCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ViewCancelButton.Location = New System.Drawing.Point(178, 75)
        Me.ViewCancelButton.Name = "ViewCancelButton"
        Me.ViewCancelButton.Size = New System.Drawing.Size(72, 23)
        Me.ViewCancelButton.TabIndex = 3
        Me.ViewCancelButton.Text = "Close"
        '
        'frmETS_ProfileOnView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.OkButton
        Me.CancelButton = Me.ViewCancelButton
        Me.ClientSize = New System.Drawing.Size(262, 110)
        Me.Text = "Show Profile on Map"
        Me.Controls.Add(Me.ViewCancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ScaleTextBox)
        Me.Controls.Add(Me.ScaleLabel)
        Me.Controls.Add(Me.cmbSurface)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_ProfileOnView"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
    Friend WithEvents cmbSurface As System.Windows.Forms.ComboBox
    Friend WithEvents ScaleLabel As System.Windows.Forms.Label
    Friend WithEvents ScaleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ViewCancelButton As System.Windows.Forms.Button
End Class

End Namespace
