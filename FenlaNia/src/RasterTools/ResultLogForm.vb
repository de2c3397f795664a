' A dialog whose only behaviour is closing itself from its command button; the load and closed
' handlers do nothing.
Namespace RasterTools
Friend Class ResultLogForm

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer

    Private Sub ResultLogForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub ResultLogForm_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.FormClosed

    End Sub

    ''' <summary>
    ''' Any exception from Close is caught and dropped, so the button never surfaces an error.
    ''' </summary>
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandButton.Click
        Try
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
