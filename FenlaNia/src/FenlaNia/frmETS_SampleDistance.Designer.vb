Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_SampleDistance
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
        Me.OkButton = New System.Windows.Forms.Button
        Me.ProfileLabel = New System.Windows.Forms.Label
        Me.LengthLabel = New System.Windows.Forms.Label
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.ValueTextBox = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(13, 96)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(153, 23)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "&OK"
        '
        'ProfileLabel
        '
        Me.ProfileLabel.AutoSize = True
        Me.ProfileLabel.Location = New System.Drawing.Point(10, 15)
        Me.ProfileLabel.Name = "labProfile"
        Me.ProfileLabel.Size = New System.Drawing.Size(71, 13)
        Me.ProfileLabel.TabIndex = 9
        Me.ProfileLabel.Text = "Profile Name"
        '
        'LengthLabel
        '
        Me.LengthLabel.AutoSize = True
        Me.LengthLabel.Location = New System.Drawing.Point(87, 15)
        Me.LengthLabel.Name = "labLength"
        Me.LengthLabel.Size = New System.Drawing.Size(13, 13)
        Me.LengthLabel.TabIndex = 10
        Me.LengthLabel.Text = "0"
        '
        'MessageLabel
        '
        Me.MessageLabel.AutoSize = True
        Me.MessageLabel.Location = New System.Drawing.Point(10, 40)
        Me.MessageLabel.Name = "labMessage"
        Me.MessageLabel.Size = New System.Drawing.Size(115, 13)
        Me.MessageLabel.TabIndex = 11
        Me.MessageLabel.Text = "Distance Sampling (ft):"
        '
        'ValueTextBox
        '
        Me.ValueTextBox.Location = New System.Drawing.Point(13, 65)
        Me.ValueTextBox.Name = "txtValue"
        Me.ValueTextBox.Size = New System.Drawing.Size(153, 20)
        Me.ValueTextBox.TabIndex = 14
        '
        'frmETS_SampleDistance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(178, 131)
        Me.Controls.Add(Me.ValueTextBox)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.LengthLabel)
        Me.Controls.Add(Me.ProfileLabel)
        Me.Controls.Add(Me.OkButton)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_SampleDistance"
        Me.Text = "Sample Distance"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ProfileLabel As System.Windows.Forms.Label
    Friend WithEvents LengthLabel As System.Windows.Forms.Label
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents ValueTextBox As System.Windows.Forms.TextBox
End Class
End Namespace
