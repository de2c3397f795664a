Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpenFileForm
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
    Public WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox
        Me.CommandButton = New System.Windows.Forms.Button
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog
        Me.OptionsGroupBox.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Image = Global.RasterTools.ImageResources.ETS_icon
        Me.LogoPictureBox.Location = New System.Drawing.Point(12, 12)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(48, 48)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LogoPictureBox.TabStop = False
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Location = New System.Drawing.Point(72, 12)
        Me.OptionsGroupBox.Name = "OptionsGroupBox"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(300, 80)
        Me.OptionsGroupBox.TabIndex = 0
        Me.OptionsGroupBox.Text = "Register"
        '
        'CommandButton
        '
        Me.CommandButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandButton.Location = New System.Drawing.Point(297, 102)
        Me.CommandButton.Name = "CommandButton"
        Me.CommandButton.Size = New System.Drawing.Size(75, 23)
        Me.CommandButton.TabIndex = 1
        Me.CommandButton.Text = "Close"
        '
        'OpenDialog
        '
        Me.OpenDialog.Filter = "Licence file (*.lic)|*.lic"
        '
        'OpenFileForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CommandButton
        Me.ClientSize = New System.Drawing.Size(384, 137)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Register"
        Me.Controls.Add(Me.LogoPictureBox)
        Me.Controls.Add(Me.OptionsGroupBox)
        Me.Controls.Add(Me.CommandButton)
        Me.Name = "OpenFileForm"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.OptionsGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
