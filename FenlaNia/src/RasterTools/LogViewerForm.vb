Namespace RasterTools
Friend Class LogViewerForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Handlers are attached in code, after the controls exist.
	''' </summary>
	Public Sub New()
		InitializeComponent()
		AddHandler Load, AddressOf LogViewerForm_Load
		AddHandler ClearButton.Click, AddressOf ClearButton_Click
		AddHandler CloseButton.Click, AddressOf CloseButton_Click
	End Sub

	' Shows the log file (ETLog.txt).
	Private Sub LogViewerForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim sLog As String = String.Empty
		If LogFile.ET_ReadLog(sLog) Then LogTextBox.Text = sLog
	End Sub

	' Empties the log file and shows what is left of it.
	Private Sub ClearButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		If LogFile.ET_ClearLog() Then LogViewerForm_Load(sender, e)
	End Sub

	Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.Close()
	End Sub
	
End Class
End Namespace
