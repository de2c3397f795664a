Namespace RasterTools
Friend Class OpenFileForm

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer

    ''' <summary>
    ''' Handlers are attached after InitializeComponent, because OpenDialog exists only once it has
    ''' run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.FormClosed, AddressOf OpenFileForm_FormClosed
        AddHandler OpenDialog.FileOk, AddressOf OpenDialog_FileOk
    End Sub

    Private Sub OpenFileForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    End Sub

    ' Registering from a licence file is a licence step: the file is not read and the registration
    ' is refused.
    Private Sub OpenDialog_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ArcGisHelpers.ET_ReportLicense(True)
    End Sub

    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandButton.Click
        Try
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
