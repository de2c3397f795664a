Namespace RasterTools
Friend Class ConnectionForm

    Public Declare Ansi Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Wiring follows InitializeComponent because the buttons exist only after it has run.
        AddHandler TestButton.Click, AddressOf TestButton_Click
        AddHandler ResetButton.Click, AddressOf ResetButton_Click
        AddHandler CancelButton.Click, AddressOf CancelButton_Click
        AddHandler OkButton.Click, AddressOf OkButton_Click
    End Sub

    ' A licence server is a licence step: no licence exists, so the connection is refused without
    ' contacting any server.
    Private Sub TestButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ResultLabel.Text = "Connection refused: no valid licence."
        ArcGisHelpers.ET_ReportLicense(True)
    End Sub

    Private Sub ResetButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ServerTextBox.Text = String.Empty
        TcpPortTextBox.Text = String.Empty
        ResultLabel.Text = String.Empty
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ' Nothing is stored: the connection is refused as in TestButton_Click.
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ArcGisHelpers.ET_ReportLicense(True)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
End Namespace
