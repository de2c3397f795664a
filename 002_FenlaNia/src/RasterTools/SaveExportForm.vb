Namespace RasterTools
Friend Class SaveExportForm
    Inherits System.Windows.Forms.Form

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Long) As Long

    ''' <summary>
    ''' Handlers are attached here, after InitializeComponent has created SaveButton and MailButton.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.FormClosed, AddressOf SaveExportForm_FormClosed
        AddHandler SaveButton.Click, AddressOf SaveButton_Click
        AddHandler MailButton.Click, AddressOf MailButton_Click
    End Sub
End Class
End Namespace
