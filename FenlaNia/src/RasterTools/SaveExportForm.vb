' A dialog whose save and mail buttons are wired in the constructor to handlers that both call
' ArcGisHelpers.ET_ReportLicense with True.
Namespace RasterTools
Friend Class SaveExportForm
    Inherits System.Windows.Forms.Form

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer

    Public Sub New()
        InitializeComponent()
        AddHandler Me.FormClosed, AddressOf SaveExportForm_FormClosed
        ' Attached with AddHandler rather than Handles, so each new instance wires its own pair.
        AddHandler SaveButton.Click, AddressOf SaveButton_Click
        AddHandler MailButton.Click, AddressOf MailButton_Click
    End Sub

    Private Sub SaveExportForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    End Sub

    ' Requesting a licence is a licence step: nothing is written or sent, the request is refused.
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ArcGisHelpers.ET_ReportLicense(True)
    End Sub

    ''' <summary>
    ''' Makes the same call as the save handler, so both buttons lead to one outcome.
    ''' </summary>
    Private Sub MailButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ArcGisHelpers.ET_ReportLicense(True)
    End Sub
End Class
End Namespace
