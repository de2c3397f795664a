Namespace FenlaNia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_AddSurface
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
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents AddCancelButton As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AddButton = New System.Windows.Forms.Button
        Me.AddCancelButton = New System.Windows.Forms.Button
        Me.SurfaceComboBox = New System.Windows.Forms.ComboBox
        Me.SurfaceLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'AddButton
        '
        Me.AddButton.Enabled = False
        Me.AddButton.Location = New System.Drawing.Point(77, 53)
        Me.AddButton.Name = Global.RasterTools.EmbeddedResources.GetString(78398)
        Me.AddButton.Size = New System.Drawing.Size(67, 23)
        Me.AddButton.TabIndex = 2
        Me.AddButton.Text = Global.RasterTools.EmbeddedResources.GetString(78411)
        '
        'AddCancelButton
        '
        Me.AddCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AddCancelButton.Location = New System.Drawing.Point(150, 53)
        Me.AddCancelButton.Name = Global.RasterTools.EmbeddedResources.GetString(80450)
        Me.AddCancelButton.Size = New System.Drawing.Size(67, 23)
        Me.AddCancelButton.TabIndex = 3
        Me.AddCancelButton.Text = Global.RasterTools.EmbeddedResources.GetString(80469)
        '
        'SurfaceComboBox
        '
        Me.SurfaceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SurfaceComboBox.FormattingEnabled = True
        Me.SurfaceComboBox.Location = New System.Drawing.Point(96, 15)
        Me.SurfaceComboBox.Name = Global.RasterTools.EmbeddedResources.GetString(77695)
        Me.SurfaceComboBox.Size = New System.Drawing.Size(121, 21)
        Me.SurfaceComboBox.TabIndex = 8
        '
        'SurfaceLabel
        '
        Me.SurfaceLabel.AutoSize = True
        Me.SurfaceLabel.Location = New System.Drawing.Point(12, 18)
        Me.SurfaceLabel.Name = Global.RasterTools.EmbeddedResources.GetString(80482)
        Me.SurfaceLabel.Size = New System.Drawing.Size(78, 13)
        Me.SurfaceLabel.TabIndex = 9
        Me.SurfaceLabel.Text = Global.RasterTools.EmbeddedResources.GetString(80503)
        '
        'frmETS_AddSurface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.AddCancelButton
        Me.ClientSize = New System.Drawing.Size(227, 88)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.Controls.Add(Me.SurfaceComboBox)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.AddCancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = Global.RasterTools.EmbeddedResources.GetString(80534)
        Me.Text = Global.RasterTools.EmbeddedResources.GetString(80569)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SurfaceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
End Class

End Namespace
