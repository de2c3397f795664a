' Dialog that takes a distance along a profile. Key presses in the value box are filtered by a
' helper. OK closes the form with DialogResult.OK only if the value does not exceed the length
' shown in LengthLabel. Escape closes it without that result.
Namespace FenlaNia
Public Class frmETS_AddLabel

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            If IsNumeric(ValueTextBox.Text) Then
                Dim dbDist As Double = CDbl(ValueTextBox.Text)
                ' The label text is converted to a number for this comparison, so a distance equal
                ' to the length passes: 100 against "100" is accepted, while 100.5 is rejected.
                If dbDist <= Me.LengthLabel.Text Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                Else
                    MsgBox("The distance is bigger than the profile length!", MsgBoxStyle.Critical)
                End If
            Else
                Dim iResult As MsgBoxResult = MsgBox("Please check the input value!", MsgBoxStyle.Critical)
                Return
            End If
            Return
        Catch ex As Exception

        End Try
    End Sub
    Private Sub KeyNumCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ValueTextBox.KeyPress
        Try
            ' When the helper returns True, Handled discards that keystroke.
            e.Handled = RasterTools.ArcGisHelpers.KeyNumCheck(CType(sender, System.Windows.Forms.TextBox), e.KeyChar, False)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmETS_AddLabel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ' Closing here leaves DialogResult without OK, so a caller using ShowDialog gets
                ' Cancel.
                Me.Close()
        End Select
    End Sub
End Class
End Namespace
