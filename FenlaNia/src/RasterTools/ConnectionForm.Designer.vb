Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents TestButton As System.Windows.Forms.Button
    Public WithEvents ConnectionGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents TcpPortTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ServerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ResultLabel As System.Windows.Forms.Label
    Public WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.ConnectionGroupBox = New System.Windows.Forms.GroupBox
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.ServerTextBox = New System.Windows.Forms.TextBox
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.TcpPortTextBox = New System.Windows.Forms.TextBox
        Me.ResetButton = New System.Windows.Forms.Button
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.TestButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.ContentPanel.SuspendLayout()
        Me.ConnectionGroupBox.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.LogoPictureBox)
        Me.ContentPanel.Controls.Add(Me.TitleLabel)
        Me.ContentPanel.Controls.Add(Me.DescriptionLabel)
        Me.ContentPanel.BackColor = System.Drawing.Color.White
        Me.ContentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContentPanel.Name = "ContentPanel"
        Me.ContentPanel.Size = New System.Drawing.Size(384, 64)
        Me.ContentPanel.TabIndex = 0
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Image = Global.RasterTools.ImageResources.ETS_icon
        Me.LogoPictureBox.Location = New System.Drawing.Point(12, 8)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(48, 48)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LogoPictureBox.TabStop = False
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.TitleLabel.Location = New System.Drawing.Point(70, 12)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Text = "Licence server"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(70, 36)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Text = "Server name and TCP port of the licence server."
        '
        'ConnectionGroupBox
        '
        Me.ConnectionGroupBox.Controls.Add(Me.FirstLabel)
        Me.ConnectionGroupBox.Controls.Add(Me.ServerTextBox)
        Me.ConnectionGroupBox.Controls.Add(Me.SecondLabel)
        Me.ConnectionGroupBox.Controls.Add(Me.TcpPortTextBox)
        Me.ConnectionGroupBox.Controls.Add(Me.ResetButton)
        Me.ConnectionGroupBox.Location = New System.Drawing.Point(12, 72)
        Me.ConnectionGroupBox.Name = "ConnectionGroupBox"
        Me.ConnectionGroupBox.Size = New System.Drawing.Size(360, 84)
        Me.ConnectionGroupBox.TabIndex = 1
        Me.ConnectionGroupBox.Text = "Connection"
        '
        'FirstLabel
        '
        Me.FirstLabel.AutoSize = True
        Me.FirstLabel.Location = New System.Drawing.Point(10, 24)
        Me.FirstLabel.Name = "FirstLabel"
        Me.FirstLabel.Text = "Server:"
        '
        'ServerTextBox
        '
        Me.ServerTextBox.Location = New System.Drawing.Point(90, 21)
        Me.ServerTextBox.Name = "ServerTextBox"
        Me.ServerTextBox.Size = New System.Drawing.Size(255, 20)
        Me.ServerTextBox.TabIndex = 0
        '
        'SecondLabel
        '
        Me.SecondLabel.AutoSize = True
        Me.SecondLabel.Location = New System.Drawing.Point(10, 53)
        Me.SecondLabel.Name = "SecondLabel"
        Me.SecondLabel.Text = "TCP port:"
        '
        'TcpPortTextBox
        '
        Me.TcpPortTextBox.Location = New System.Drawing.Point(90, 50)
        Me.TcpPortTextBox.Name = "TcpPortTextBox"
        Me.TcpPortTextBox.Size = New System.Drawing.Size(80, 20)
        Me.TcpPortTextBox.TabIndex = 1
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(270, 49)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.Size = New System.Drawing.Size(75, 23)
        Me.ResetButton.TabIndex = 2
        Me.ResetButton.Text = "Reset"
        '
        'ResultLabel
        '
        Me.ResultLabel.Location = New System.Drawing.Point(12, 166)
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.Size = New System.Drawing.Size(360, 30)
        Me.ResultLabel.Text = ""
        '
        'TestButton
        '
        Me.TestButton.Location = New System.Drawing.Point(12, 206)
        Me.TestButton.Name = "TestButton"
        Me.TestButton.Size = New System.Drawing.Size(110, 23)
        Me.TestButton.TabIndex = 2
        Me.TestButton.Text = "Test connection"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(216, 206)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(297, 206)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 4
        Me.CancelButton.Text = "Cancel"
        '
        'ConnectionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.OkButton
        Me.ClientSize = New System.Drawing.Size(384, 241)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Licence Server Connection"
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.ConnectionGroupBox)
        Me.Controls.Add(Me.ResultLabel)
        Me.Controls.Add(Me.TestButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Name = "ConnectionForm"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContentPanel.ResumeLayout(False)
        Me.ContentPanel.PerformLayout()
        Me.ConnectionGroupBox.ResumeLayout(False)
        Me.ConnectionGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
