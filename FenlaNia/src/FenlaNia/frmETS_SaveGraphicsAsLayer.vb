' Collects an output shapefile path and lets the user close the dialog with OK or Cancel for the
' caller to read. Save is enabled only when a path is shown and at least one of the four
' checkboxes is ticked. That check runs only after the browse button is used.
Imports RasterTools

Namespace FenlaNia
Public Class frmETS_SaveGraphicsAsLayer
    ''' <summary>
    ''' Its fullName is copied into txtResult after GetShapeFileName returns True.
    ''' </summary>
    Private FCInfo As ElevationTools.FCdetails

#Region "CONSTRUCTOR"
    Public Sub New()
        Me.InitializeComponent()

        Try
            ' Save starts disabled, so the dialog cannot return OK before a path has been chosen.
            SaveButton.Enabled = False

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "CONTROL EVENTS"
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception

        End Try


    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        Try

            If ElevationTools.GetShapeFileName("SavedShapeFile.shp", FCInfo, Me) = True Then
                Me.txtResult.Text = FCInfo.fullName
            Else
                ' Clearing the box on a failed pick makes EnableSaveAs leave Save disabled.
                txtResult.Text = String.Empty
            End If
            Me.EnableSaveAs()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub EnableSaveAs()
        Try
            SaveButton.Enabled = False

            ''If the text box is not empty, enable the ok button
            If Not Me.txtResult.Text = String.Empty Then
                ' Any one checked box is enough. For example, if only DataCheck is ticked, Save is
                ' enabled.
                If Me.ProfileCheck.Checked = True Or Me.BaseCheck.Checked = True Or Me.VertCheck.Checked = True Or Me.DataCheck.Checked = True Then
                    SaveButton.Enabled = True
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region
  
End Class
End Namespace
