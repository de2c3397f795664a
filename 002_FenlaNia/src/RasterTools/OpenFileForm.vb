Namespace RasterTools
Friend Class OpenFileForm

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Long) As Long

    ''' <summary>
    ''' Handlers are attached after InitializeComponent, because OpenDialog exists only once it has
    ''' run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.FormClosed, AddressOf OpenFileForm_FormClosed
        AddHandler OpenDialog.FileOk, AddressOf OpenDialog_FileOk
    End Sub

    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandButton.Click
        Try
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
