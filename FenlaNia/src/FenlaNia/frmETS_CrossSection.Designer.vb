Namespace FenlaNia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_CrossSection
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
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CrossCancelButton As System.Windows.Forms.Button
    Friend WithEvents CurrentLabel As System.Windows.Forms.Label
    Friend WithEvents LengthLabel As System.Windows.Forms.Label
    Friend WithEvents CrossLabel As System.Windows.Forms.Label
    Friend WithEvents StepLabel As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OKButton = New System.Windows.Forms.Button
        Me.CrossCancelButton = New System.Windows.Forms.Button
        Me.CurrentLabel = New System.Windows.Forms.Label
        Me.LengthLabel = New System.Windows.Forms.Label
        Me.CrossLabel = New System.Windows.Forms.Label
        Me.StepLabel = New System.Windows.Forms.Label
        Me.CrossTextBox = New System.Windows.Forms.TextBox
        Me.LengthTextBox = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(82, 107)
        Me.OKButton.Name = Global.RasterTools.EmbeddedResources.GetString(76971)
        Me.OKButton.Size = New System.Drawing.Size(67, 23)
        Me.OKButton.TabIndex = 2
        Me.OKButton.Text = Global.RasterTools.EmbeddedResources.GetString(76982)
        '
        'CrossCancelButton
        '
        Me.CrossCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CrossCancelButton.Location = New System.Drawing.Point(155, 107)
        Me.CrossCancelButton.Name = Global.RasterTools.EmbeddedResources.GetString(80450)
        Me.CrossCancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CrossCancelButton.TabIndex = 3
        Me.CrossCancelButton.Text = Global.RasterTools.EmbeddedResources.GetString(80469)
        '
        'CurrentLabel
        '
        Me.CurrentLabel.AutoSize = True
        Me.CurrentLabel.Location = New System.Drawing.Point(10, 15)
        Me.CurrentLabel.Name = Global.RasterTools.EmbeddedResources.GetString(80592)
        Me.CurrentLabel.Size = New System.Drawing.Size(103, 13)
        Me.CurrentLabel.TabIndex = 9
        Me.CurrentLabel.Text = Global.RasterTools.EmbeddedResources.GetString(80613)
        '
        'LengthLabel
        '
        Me.LengthLabel.AutoSize = True
        Me.LengthLabel.Location = New System.Drawing.Point(137, 15)
        Me.LengthLabel.Name = Global.RasterTools.EmbeddedResources.GetString(77039)
        Me.LengthLabel.Size = New System.Drawing.Size(13, 13)
        Me.LengthLabel.TabIndex = 10
        Me.LengthLabel.Text = Global.RasterTools.EmbeddedResources.GetString(7540)
        '
        'CrossLabel
        '
        Me.CrossLabel.AutoSize = True
        Me.CrossLabel.Location = New System.Drawing.Point(10, 44)
        Me.CrossLabel.Name = Global.RasterTools.EmbeddedResources.GetString(80656)
        Me.CrossLabel.Size = New System.Drawing.Size(107, 13)
        Me.CrossLabel.TabIndex = 11
        Me.CrossLabel.Text = Global.RasterTools.EmbeddedResources.GetString(80673)
        '
        'StepLabel
        '
        Me.StepLabel.AutoSize = True
        Me.StepLabel.Location = New System.Drawing.Point(10, 72)
        Me.StepLabel.Name = Global.RasterTools.EmbeddedResources.GetString(80716)
        Me.StepLabel.Size = New System.Drawing.Size(106, 13)
        Me.StepLabel.TabIndex = 12
        Me.StepLabel.Text = Global.RasterTools.EmbeddedResources.GetString(80731)
        '
        'CrossTextBox
        '
        Me.CrossTextBox.Location = New System.Drawing.Point(140, 41)
        Me.CrossTextBox.Name = Global.RasterTools.EmbeddedResources.GetString(80774)
        Me.CrossTextBox.Size = New System.Drawing.Size(82, 20)
        Me.CrossTextBox.TabIndex = 13
        '
        'LengthTextBox
        '
        Me.LengthTextBox.Location = New System.Drawing.Point(140, 69)
        Me.LengthTextBox.Name = Global.RasterTools.EmbeddedResources.GetString(80791)
        Me.LengthTextBox.Size = New System.Drawing.Size(82, 20)
        Me.LengthTextBox.TabIndex = 14
        '
        'frmETS_CrossSection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CrossCancelButton
        Me.ClientSize = New System.Drawing.Size(234, 141)
        Me.Controls.Add(Me.LengthTextBox)
        Me.Controls.Add(Me.CrossTextBox)
        Me.Controls.Add(Me.StepLabel)
        Me.Controls.Add(Me.CrossLabel)
        Me.Controls.Add(Me.LengthLabel)
        Me.Controls.Add(Me.CurrentLabel)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CrossCancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = Global.RasterTools.EmbeddedResources.GetString(80810)
        Me.Text = Global.RasterTools.EmbeddedResources.GetString(80849)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CrossTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LengthTextBox As System.Windows.Forms.TextBox
End Class

End Namespace
