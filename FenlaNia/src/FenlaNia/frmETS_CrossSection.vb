' Collects a cross-section value and a length from two text boxes in a modal dialog that returns
' OK or Cancel. Both boxes pass each keystroke through the same shared decimal-input helper.
Namespace FenlaNia

Public Class frmETS_CrossSection

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
                               Handles OKButton.Click

        Try
            ' The result is set before Close so that ShowDialog returns OK; closing a modal form
            ' without a result reports Cancel.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CrossCancelButton_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles CrossCancelButton.Click

        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CrossTextBox_KeyPress(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                      Handles CrossTextBox.KeyPress

        Try
            ' Handled takes the helper's return value, so a key is discarded whenever the helper
            ' returns True. If the helper throws, the key goes through unfiltered.
            e.Handled = Global.RasterTools.ArcGisHelpers.GetDecimal(CType(sender, TextBox), e.KeyChar, False)
        Catch ex As Exception
        End Try

    End Sub


    Private Sub LengthTextBox_KeyPress(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                       Handles LengthTextBox.KeyPress

        Try
            ' Uses the same filter and arguments as the cross-section box, so both fields accept
            ' identical input.
            e.Handled = Global.RasterTools.ArcGisHelpers.GetDecimal(CType(sender, TextBox), e.KeyChar, False)
        Catch ex As Exception
        End Try

    End Sub

End Class

End Namespace
