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

	' The check boxes are bound to the settings; OK keeps what they hold, Cancel undoes it.
	Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		AppSettingsModule.Settings.Save()
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
	End Sub

	Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		AppSettingsModule.Settings.Reload()
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub

	Private Sub ResultShapeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Using pFolderDialog As New FolderBrowserDialog
			pFolderDialog.SelectedPath = ResultTextBox.Text
			If pFolderDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then ResultTextBox.Text = pFolderDialog.SelectedPath
		End Using
	End Sub

End Class
End Namespace
