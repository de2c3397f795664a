Namespace FenlaNia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_ProfileOnLayout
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
        Me.OriginXLabel = New System.Windows.Forms.Label
        Me.OriginXTextBox = New System.Windows.Forms.TextBox
        Me.OriginYLabel = New System.Windows.Forms.Label
        Me.OriginYTextBox = New System.Windows.Forms.TextBox
        Me.WidthLabel = New System.Windows.Forms.Label
        Me.WidthTextBox = New System.Windows.Forms.TextBox
        Me.HeightLabel = New System.Windows.Forms.Label
        Me.HeightTextBox = New System.Windows.Forms.TextBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.LayoutCancelButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'OriginXLabel
        '
        Me.OriginXLabel.AutoSize = True
        Me.OriginXLabel.Location = New System.Drawing.Point(12, 15)
        Me.OriginXLabel.Name = "OriginXLabel"
        Me.OriginXLabel.Text = "Left (page units):"
        '
        'OriginXTextBox
        '
        Me.OriginXTextBox.Location = New System.Drawing.Point(150, 12)
        Me.OriginXTextBox.Name = "OriginXTextBox"
        Me.OriginXTextBox.Size = New System.Drawing.Size(100, 20)
        Me.OriginXTextBox.TabIndex = 0
        '
        'OriginYLabel
        '
        Me.OriginYLabel.AutoSize = True
        Me.OriginYLabel.Location = New System.Drawing.Point(12, 42)
        Me.OriginYLabel.Name = "OriginYLabel"
        Me.OriginYLabel.Text = "Bottom (page units):"
        '
        'OriginYTextBox
        '
        Me.OriginYTextBox.Location = New System.Drawing.Point(150, 39)
        Me.OriginYTextBox.Name = "OriginYTextBox"
        Me.OriginYTextBox.Size = New System.Drawing.Size(100, 20)
        Me.OriginYTextBox.TabIndex = 1
        '
        'WidthLabel
        '
        Me.WidthLabel.AutoSize = True
        Me.WidthLabel.Location = New System.Drawing.Point(12, 69)
        Me.WidthLabel.Name = "WidthLabel"
        Me.WidthLabel.Text = "Width (page units):"
        '
        'WidthTextBox
        '
        Me.WidthTextBox.Location = New System.Drawing.Point(150, 66)
        Me.WidthTextBox.Name = "WidthTextBox"
        Me.WidthTextBox.Size = New System.Drawing.Size(100, 20)
        Me.WidthTextBox.TabIndex = 2
        '
        'HeightLabel
        '
        Me.HeightLabel.AutoSize = True
        Me.HeightLabel.Location = New System.Drawing.Point(12, 96)
        Me.HeightLabel.Name = "HeightLabel"
        Me.HeightLabel.Text = "Height (page units):"
        '
        'HeightTextBox
        '
        Me.HeightTextBox.Location = New System.Drawing.Point(150, 93)
        Me.HeightTextBox.Name = "HeightTextBox"
        Me.HeightTextBox.Size = New System.Drawing.Size(100, 20)
        Me.HeightTextBox.TabIndex = 3
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(100, 129)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(72, 23)
        Me.OkButton.TabIndex = 4
        Me.OkButton.Text = "Draw"
        '
        'LayoutCancelButton
        '
        Me.LayoutCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.LayoutCancelButton.Location = New System.Drawing.Point(178, 129)
        Me.LayoutCancelButton.Name = "LayoutCancelButton"
        Me.LayoutCancelButton.Size = New System.Drawing.Size(72, 23)
        Me.LayoutCancelButton.TabIndex = 5
        Me.LayoutCancelButton.Text = "Close"
        '
        'frmETS_ProfileOnLayout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.OkButton
        Me.CancelButton = Me.LayoutCancelButton
        Me.ClientSize = New System.Drawing.Size(262, 164)
        Me.Text = "Show Profile on Layout"
        Me.Controls.Add(Me.LayoutCancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.HeightTextBox)
        Me.Controls.Add(Me.HeightLabel)
        Me.Controls.Add(Me.WidthTextBox)
        Me.Controls.Add(Me.WidthLabel)
        Me.Controls.Add(Me.OriginYTextBox)
        Me.Controls.Add(Me.OriginYLabel)
        Me.Controls.Add(Me.OriginXTextBox)
        Me.Controls.Add(Me.OriginXLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_ProfileOnLayout"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OriginXLabel As System.Windows.Forms.Label
    Friend WithEvents OriginXTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OriginYLabel As System.Windows.Forms.Label
    Friend WithEvents OriginYTextBox As System.Windows.Forms.TextBox
    Friend WithEvents WidthLabel As System.Windows.Forms.Label
    Friend WithEvents WidthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HeightLabel As System.Windows.Forms.Label
    Friend WithEvents HeightTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents LayoutCancelButton As System.Windows.Forms.Button
End Class

End Namespace
