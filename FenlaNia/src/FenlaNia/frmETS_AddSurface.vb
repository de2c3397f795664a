' Lets the user pick one profile name from a list the caller supplies, then confirm or cancel that
' choice as the dialog result. The caller fills profNames before the form loads. The Add button
' stays disabled until the combo box shows a selection. Either button sets a result only while the
' owning profile form still exists.
Namespace FenlaNia

Public Class frmETS_AddSurface

    Private mainForm As frmETS_Profile

    ''' <summary>
    ''' Must be assigned before the form is shown, because Load reads it; if it is Nothing, the
    ''' exception is swallowed and the combo box keeps its designer items.
    ''' </summary>
    Public profNames As List(Of String)

    Public Sub New(ByRef mainForm As frmETS_Profile)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.mainForm = mainForm

    End Sub

    Private Sub frmETS_AddSurface_Load(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) _
                                       Handles MyBase.Load

        Try

            ' Add the profiles to the combo box
            Dim profNumber As Integer = profNames.Count

            ' An empty list skips the clear, so any existing combo box items stay in place.
            If profNumber > 0 Then
                SurfaceComboBox.Items.Clear()

                For Each s As String In profNames
                    SurfaceComboBox.Items.Add(s)
                Next
            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub AddButton_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles AddButton.Click


        Try
            If mainForm.IsDisposed = False Then
                ' Main form is valid
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If

            ' Close runs even when the owner is disposed, and in that case the dialog result stays
            ' unset.
            Me.Close()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub SurfaceComboBox_SelectedIndexChanged(ByVal sender As System.Object, _
                                                     ByVal e As System.EventArgs) _
                                                     Handles SurfaceComboBox.SelectedIndexChanged

        Try

            ' Keeps Add unavailable until some entry is shown, so OK is never returned with a
            ' blank selection.
            If SurfaceComboBox.Text <> String.Empty Then
                AddButton.Enabled = True
            Else
                AddButton.Enabled = False
            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub AddCancelButton_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) _
                                      Handles AddCancelButton.Click

        Try
            ' Unlike Add, this does not call Close. Under ShowDialog, assigning DialogResult is
            ' what ends the dialog, so a disposed owner leaves the dialog open.
            If mainForm.IsDisposed = False Then
                ' Main form is valid
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class

End Namespace
