' Collects a sample distance from the user and accepts it only when the text is numeric and, if
' the profile length shown in LengthLabel is positive, no greater than that length. The caller
' reads DialogResult to tell acceptance (OK) from cancellation, and the typed value stays in
' ValueTextBox.
Imports RasterTools

Namespace FenlaNia
Public Class frmETS_SampleDistance
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        Try

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try

            If IsNumeric(ValueTextBox.Text) Then
                Dim dDist As Double = ValueTextBox.Text
                ' A length of zero or less disables the bound, so any numeric value is accepted.
                ' With a length of 120, entering 80 closes the dialog with OK, while 150 shows the
                ' error and keeps the dialog open.
                If CDbl(LengthLabel.Text) > 0 Then

                    If dDist <= CDbl(LengthLabel.Text) Then


                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()

                    Else
                        MsgBox("Distance is greater than profile length", MsgBoxStyle.Critical)
                    End If
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            Else
                ' Non-numeric text only shows a message, so the dialog stays open for another try.
                Dim result As MsgBoxResult = MsgBox("Enter a valid numeric value.", MsgBoxStyle.Critical)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ValueTextBox.KeyPress
        Try
            ' Handled is set to the helper's result, so a character the helper rejects never
            ' reaches the text box.
            e.Handled = ET_KeyPress_ValueOnly(DirectCast(sender, TextBox), e.KeyChar, False)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub frmETS_SampleDistance_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub
End Class
End Namespace
