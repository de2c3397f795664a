Namespace RasterTools
Friend Class ConnectionForm

    Public Declare Ansi Function SetForegroundWindow Lib "user32" (ByVal hwnd As Long) As Long

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Wiring follows InitializeComponent because the buttons exist only after it has run.
        AddHandler TestButton.Click, AddressOf TestButton_Click
        AddHandler ResetButton.Click, AddressOf ResetButton_Click
        AddHandler CancelButton.Click, AddressOf CancelButton_Click
        AddHandler OkButton.Click, AddressOf OkButton_Click
    End Sub

End Class
End Namespace
