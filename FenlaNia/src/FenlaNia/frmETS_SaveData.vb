' Shows profile data along a polyline in a grid and writes that grid to a space-separated text
' file. Changing the surface selection rebuilds the grid. A single named profile lists its own
' stored heights, while the none entry merges the stations of every listed profile and queries
' each surface at those positions. Profiles come from the parent form's ColProfiles collection,
' and the public pPolyline must be set before the selection changes, since every row's X and Y
' come from it. Export writes out whatever the grid currently holds.
Imports System.IO
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
Public Class frmETS_SaveData
    Private m_parent As frmETS_Profile
    Public pPolyline As IPolyline
    ''' <summary>
    ''' Only cstNone is added here. Any other entry in the list must match a key of the parent's
    ''' ColProfiles, since both branches of cmbSurface_TextChanged look profiles up by that text.
    ''' </summary>
    Public Sub New(ByRef mainForm As frmETS_Profile)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Try
            m_parent = mainForm
            SurfaceComboBox.Items.Add(cstNone)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        Try
            If SaveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim sw As New StreamWriter(SaveDialog.FileName)
                Dim bStatus As Boolean = False
                ' Using disposes the writer, so the file is flushed and closed before the result
                ' message appears.
                Using sw
                    bStatus = SaveData(sw)
                End Using
                If bStatus Then
                    Dim result As MsgBoxResult = MsgBox("Surface Exported to ascii : " & SaveDialog.FileName)
                Else
                    Dim result As MsgBoxResult = MsgBox("Error occured during file saving")
                End If
                ' The dialog closes with OK in both outcomes, so the message box alone reports a
                ' failed save.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                Exit Sub
            End If

        Catch ex As Exception
            Dim sError As String = cstError & ex.Message & ET_GetVerString()
            Dim sSource As String = Me.Name & cstExportClickSource
            Dim bRes As Boolean = ET_WriteLogEntry(sError, sSource, False)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmbSurface_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SurfaceComboBox.TextChanged
        Try
            Dim sName As String = SurfaceComboBox.Text 'Profile Name
            Dim pPoint As IPoint = New PointClass
            Dim lDistance As New List(Of Double)

            ' Clean datagridview
            DataGrid.Rows.Clear()

            If SurfaceComboBox.Text = cstNone Then
                ' Columns beyond the first three (X, Y, station) belong to profiles from an
                ' earlier selection, so they are dropped before new ones are added.
                While DataGrid.ColumnCount > 3
                    DataGrid.Columns.RemoveAt(3)
                End While

                'get all stations in a distinct collection
                For Each itm As Object In SurfaceComboBox.Items
                    Dim val As String = itm.ToString
                    If val <> cstNone Then
                        ' add column to datagrid for the selected profile
                        Dim cID As Integer = DataGrid.Columns.Add(val, val)
                        ' populate a temp distinct station collection
                        Dim pProfile As ZalsaZo.Profile = m_parent.cControl.ColProfiles.Item(val)
                        For Each prof As ZalsaZo.profPoint In pProfile.pointList
                            ' Stations are merged by exact value. Profile A at 0, 10 and 20 plus
                            ' profile B at 0 and 15 give 0, 10, 15, 20 after sorting, which makes
                            ' four rows.
                            If Not lDistance.Contains(prof.Station) Then
                                lDistance.Add(prof.Station)
                            End If
                        Next
                    End If
                Next

                'sort the list
                lDistance.Sort()

                'now start adding the rows in datagridview and adding the values for the x and y
                For Each dist As Double In lDistance
                    ' With asRatio False the station is a distance along pPolyline, and
                    ' esriNoExtension keeps the point on the line. The same pPoint object is
                    ' refilled by each call, and its X and Y are copied into the cells as numbers
                    ' before the next query.
                    pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, dist, False, pPoint)
                    Dim rIdx As Integer = DataGrid.Rows.Add()
                    Dim row As DataGridViewRow = DataGrid.Rows.Item(rIdx)

                    row.Cells("colX").Value = pPoint.X
                    row.Cells("colY").Value = pPoint.Y
                    row.Cells("colStation").Value = dist

                    For Each itm As Object In SurfaceComboBox.Items
                        Dim val As String = itm.ToString
                        If val <> cstNone Then
                            ' In this view each profile's column is filled by querying its surface
                            ' at the point rather than from stored heights, so a profile with no
                            ' sample at this station still gets a value.
                            row.Cells(val).Value = getAttribValue(val, pPoint)
                        End If
                    Next
                Next
            Else
                While DataGrid.ColumnCount > 3
                    DataGrid.Columns.RemoveAt(3)
                End While

                Dim cID As Integer = DataGrid.Columns.Add(SurfaceComboBox.Text, SurfaceComboBox.Text)
                Dim pProfile As ZalsaZo.Profile = m_parent.cControl.ColProfiles.Item(sName)


                ' Here the rows follow the profile's own point order, and the heights come
                ' straight from its stored points.
                For Each prof As ZalsaZo.profPoint In pProfile.pointList
                    pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, prof.Station, False, pPoint)
                    Dim rIdx As Integer = DataGrid.Rows.Add()
                    Dim row As DataGridViewRow = DataGrid.Rows.Item(rIdx)

                    row.Cells("colX").Value = pPoint.X
                    row.Cells("colY").Value = pPoint.Y
                    row.Cells("colStation").Value = prof.Station
                    row.Cells(SurfaceComboBox.Text).Value = prof.Height
                Next
            End If

        Catch ex As Exception
            Dim sError As String = cstError & ex.Message & ET_GetVerString()
            Dim sSource As String = Me.Name & cstSurfaceChangedSource
            Dim bRes As Boolean = ET_WriteLogEntry(sError, sSource, False)
        End Try
    End Sub

    Private Function SaveData(ByVal wr As StreamWriter) As Boolean
        Dim separator As String = cstSpace
        Try
            ' The header line uses the column header texts, which for profile columns are the
            ' profile names.
            For hdr As Integer = 0 To DataGrid.Columns.Count - 1
                wr.Write(DataGrid.Columns(hdr).HeaderText)
                If hdr < DataGrid.Columns.Count - 1 Then
                    wr.Write(separator)
                End If
            Next
            wr.WriteLine()

            ' Cells are written in column order with the same separator, so each line lines up
            ' with the header.
            For r As Integer = 0 To DataGrid.Rows.Count - 1
                Dim row As DataGridViewRow = DataGrid.Rows(r)

                For c As Integer = 0 To row.Cells.Count - 1
                    wr.Write(row.Cells(c).Value.ToString)
                    If c < row.Cells.Count - 1 Then
                        wr.Write(separator)
                    End If
                Next
                wr.WriteLine()
            Next
            Return True
        Catch ex As Exception
            ' A failure part-way through is logged and returns False, and the lines already
            ' written stay in the file.
            Dim sError As String = cstError & ex.Message & ET_GetVerString()
            Dim sSource As String = Me.Name & cstSaveDataSource
            Dim bRes As Boolean = ET_WriteLogEntry(sError, sSource, False)
            Return False
        End Try
    End Function

    ' Height of the named profile's surface at the point; -1000000000 off the surface.
    Private Function getAttribValue(ByVal sProfileName As String, ByVal pPoint As IPoint) As Double
        Return ProfileGenerator.PRIVALIN_Query_Point_Z(sProfileName, pPoint)
    End Function
End Class
End Namespace
