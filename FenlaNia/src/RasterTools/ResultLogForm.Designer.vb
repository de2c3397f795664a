Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResultLogForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Richiesto da Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public HelpToolTip As System.Windows.Forms.ToolTip
    Public WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents CommandButton As System.Windows.Forms.Button
    Public WithEvents ResultLabel As System.Windows.Forms.Label
    Friend WithEvents LogoPanel As System.Windows.Forms.Panel
    Friend WithEvents LogCheckBox As System.Windows.Forms.CheckBox

    'Richiesto da Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.LogoPanel = New System.Windows.Forms.Panel
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.LogCheckBox = New System.Windows.Forms.CheckBox
        Me.CommandButton = New System.Windows.Forms.Button
        Me.LogoPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'LogoPanel
        '
        Me.LogoPanel.Controls.Add(Me.LogoPictureBox)
        Me.LogoPanel.Location = New System.Drawing.Point(12, 12)
        Me.LogoPanel.Name = "LogoPanel"
        Me.LogoPanel.Size = New System.Drawing.Size(40, 40)
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LogoPictureBox.Image = System.Drawing.SystemIcons.Warning.ToBitmap()
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'ResultLabel
        '
        Me.ResultLabel.Location = New System.Drawing.Point(60, 12)
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.Size = New System.Drawing.Size(312, 60)
        '
        'LogCheckBox
        '
        Me.LogCheckBox.AutoSize = True
        Me.LogCheckBox.Location = New System.Drawing.Point(60, 80)
        Me.LogCheckBox.Name = "LogCheckBox"
        Me.LogCheckBox.Text = "Write to log"
        '
        'CommandButton
        '
        Me.CommandButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CommandButton.Location = New System.Drawing.Point(297, 105)
        Me.CommandButton.Name = "CommandButton"
        Me.CommandButton.Size = New System.Drawing.Size(75, 23)
        Me.CommandButton.TabIndex = 0
        Me.CommandButton.Text = "OK"
        '
        'ResultLogForm
        '
        Me.AcceptButton = Me.CommandButton
        Me.ClientSize = New System.Drawing.Size(384, 140)
        Me.Controls.Add(Me.LogoPanel)
        Me.Controls.Add(Me.ResultLabel)
        Me.Controls.Add(Me.LogCheckBox)
        Me.Controls.Add(Me.CommandButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ResultLogForm"
        Me.LogoPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
