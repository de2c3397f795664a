Namespace RasterTools
Friend Class ResultForm

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		InitializeComponent()
		' Wiring must follow InitializeComponent; before it these buttons are Nothing.
		AddHandler ResultShapeButton.Click, AddressOf ResultShapeButton_Click
		AddHandler CancelButton.Click, AddressOf CancelButton_Click
		AddHandler OkButton.Click, AddressOf OkButton_Click
	End Sub

End Class
End Namespace
