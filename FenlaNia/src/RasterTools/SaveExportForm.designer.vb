Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveExportForm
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

    Public WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents SaveButton As System.Windows.Forms.Button
    Public WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents MailButton As System.Windows.Forms.Button
    Friend WithEvents ParameterLabel3 As System.Windows.Forms.Label
    Friend WithEvents ParameterLabel2 As System.Windows.Forms.Label
    Friend WithEvents ParameterLabel1 As System.Windows.Forms.Label
    Friend WithEvents Parameter1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Parameter2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Parameter0TextBox As System.Windows.Forms.TextBox
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox
        Me.ParameterLabel1 = New System.Windows.Forms.Label
        Me.Parameter0TextBox = New System.Windows.Forms.TextBox
        Me.ParameterLabel2 = New System.Windows.Forms.Label
        Me.Parameter1TextBox = New System.Windows.Forms.TextBox
        Me.ParameterLabel3 = New System.Windows.Forms.Label
        Me.Parameter2TextBox = New System.Windows.Forms.TextBox
        Me.SaveButton = New System.Windows.Forms.Button
        Me.MailButton = New System.Windows.Forms.Button
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog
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
        Me.OptionsGroupBox.Controls.Add(Me.ParameterLabel1)
        Me.OptionsGroupBox.Controls.Add(Me.Parameter0TextBox)
        Me.OptionsGroupBox.Controls.Add(Me.ParameterLabel2)
        Me.OptionsGroupBox.Controls.Add(Me.Parameter1TextBox)
        Me.OptionsGroupBox.Controls.Add(Me.ParameterLabel3)
        Me.OptionsGroupBox.Controls.Add(Me.Parameter2TextBox)
        Me.OptionsGroupBox.Location = New System.Drawing.Point(72, 12)
        Me.OptionsGroupBox.Name = "OptionsGroupBox"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(300, 110)
        Me.OptionsGroupBox.TabIndex = 0
        Me.OptionsGroupBox.Text = "Request"
        '
        'ParameterLabel1
        '
        Me.ParameterLabel1.AutoSize = True
        Me.ParameterLabel1.Location = New System.Drawing.Point(10, 24)
        Me.ParameterLabel1.Name = "ParameterLabel1"
        Me.ParameterLabel1.Text = "Name:"
        '
        'Parameter0TextBox
        '
        Me.Parameter0TextBox.Location = New System.Drawing.Point(90, 21)
        Me.Parameter0TextBox.Name = "Parameter0TextBox"
        Me.Parameter0TextBox.Size = New System.Drawing.Size(195, 20)
        Me.Parameter0TextBox.TabIndex = 0
        '
        'ParameterLabel2
        '
        Me.ParameterLabel2.AutoSize = True
        Me.ParameterLabel2.Location = New System.Drawing.Point(10, 52)
        Me.ParameterLabel2.Name = "ParameterLabel2"
        Me.ParameterLabel2.Text = "Company:"
        '
        'Parameter1TextBox
        '
        Me.Parameter1TextBox.Location = New System.Drawing.Point(90, 49)
        Me.Parameter1TextBox.Name = "Parameter1TextBox"
        Me.Parameter1TextBox.Size = New System.Drawing.Size(195, 20)
        Me.Parameter1TextBox.TabIndex = 1
        '
        'ParameterLabel3
        '
        Me.ParameterLabel3.AutoSize = True
        Me.ParameterLabel3.Location = New System.Drawing.Point(10, 80)
        Me.ParameterLabel3.Name = "ParameterLabel3"
        Me.ParameterLabel3.Text = "E-mail:"
        '
        'Parameter2TextBox
        '
        Me.Parameter2TextBox.Location = New System.Drawing.Point(90, 77)
        Me.Parameter2TextBox.Name = "Parameter2TextBox"
        Me.Parameter2TextBox.Size = New System.Drawing.Size(195, 20)
        Me.Parameter2TextBox.TabIndex = 2
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(186, 132)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(90, 23)
        Me.SaveButton.TabIndex = 1
        Me.SaveButton.Text = "Save..."
        '
        'MailButton
        '
        Me.MailButton.Location = New System.Drawing.Point(282, 132)
        Me.MailButton.Name = "MailButton"
        Me.MailButton.Size = New System.Drawing.Size(90, 23)
        Me.MailButton.TabIndex = 2
        Me.MailButton.Text = "Send by e-mail"
        '
        'SaveDialog
        '
        Me.SaveDialog.Filter = "Text file (*.txt)|*.txt"
        '
        'SaveExportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 167)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Request"
        Me.Controls.Add(Me.LogoPictureBox)
        Me.Controls.Add(Me.OptionsGroupBox)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.MailButton)
        Me.Name = "SaveExportForm"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.OptionsGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
