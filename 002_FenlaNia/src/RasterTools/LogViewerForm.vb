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
	
End Class
End Namespace
