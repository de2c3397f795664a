Namespace RasterTools
Friend Class SelectionForm
	Inherits System.Windows.Forms.Form

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		InitializeComponent()
		' Handlers are attached only after InitializeComponent, which creates the buttons they
		' reference.
		AddHandler SelectButton.Click, AddressOf SelectButton_Click
		AddHandler CloseButton.Click, AddressOf CloseButton_Click
		AddHandler GroupElementsButton.Click, AddressOf GroupElementsButton_Click
		AddHandler DeleteButton.Click, AddressOf DeleteButton_Click
	End Sub
End Class
End Namespace
