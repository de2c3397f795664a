' Shows summary statistics for one elevation profile and can export them as semicolon-separated
' text. The constructor keeps the calling profile form and styles the grid columns. Each change of
' the surface combo box text looks that profile up through the parent form, walks its points once
' and refills the grid. The export button writes the current grid rows to a chosen file through
' WriteProfileToCSV and then closes the form. Exceptions in every handler are logged rather than
' raised, so a failure leaves the form open in whatever state it reached.
Imports System.IO
Imports RasterTools

Namespace FenlaNia
Public Class frmETS_Stats

    ''' <summary>
    ''' Set by the constructor and read by SurfaceComboBox_TextChanged to reach
    ''' cControl.ColProfiles, so it must be assigned before the combo text changes.
    ''' </summary>
    Private fParentForm As frmETS_Profile
    Public pPolyline As ESRI.ArcGIS.Geometry.IPolyline

    ''' <summary>
    ''' Besides keeping the caller, this shades the header column with the system control colour and
    ''' right-aligns the value column. A failure here is only logged, and the form is still created.
    ''' </summary>
    Public Sub New(ByRef mainForm As frmETS_Profile)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            'Save current form that called
            fParentForm = mainForm

            Dim col As DataGridViewColumn
            col = Me.SurfaceGrid.Columns(HeaderColumn.Name)
            col.DefaultCellStyle.BackColor = SystemColors.Control

            col = Me.SurfaceGrid.Columns(ValueColumn.Name)
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        Catch ex As System.Exception
            LogFile.ET_WriteLogEntry(ETSCAPPSTRING + "" + ex.Message + "" + ArcGisHelpers.ET_GetVerString, Me.Name + "." + MODULENAME, 0)
        End Try

    End Sub

    Private Sub ExportButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        Try
            ' Nothing is written and the form stays open unless the user confirms a file name.
            If Me.FileSaveDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim bOK As Boolean
                ' The Using block closes the writer before the result message, so the file is
                ' complete on disk when the user is told it was exported.
                Using writer As New IO.StreamWriter(Me.FileSaveDialog.FileName)
                    bOK = WriteProfileToCSV(writer)
                End Using

                ' bOK is False only when WriteProfileToCSV caught an exception, and the file may
                ' then hold the rows written before it.
                If bOK Then
                    Dim dRes As MsgBoxResult = MsgBox(ETSCAPPSTRING + vbNewLine + "File successfully exported (" + Me.FileSaveDialog.FileName)
                Else
                    MsgBox(ETSCAPPSTRING + ": failed to write file")
                End If

                ' The form closes with OK after any confirmed export, whether or not the write
                ' succeeded.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As System.Exception
            Dim bLogged As Boolean = LogFile.ET_WriteLogEntry(ETSCAPPSTRING + "" + ex.Message + "" + ArcGisHelpers.ET_GetVerString, Me.Name + "." + MODULENAME + ".btnExport", 0)
        End Try
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes every statistic from scratch for the named profile, since all running totals
    ''' start at zero on each call.
    ''' </summary>
    Private Sub SurfaceComboBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SurfaceComboBox.TextChanged
        Try
            'Init members
            Dim sSurface As String = Me.SurfaceComboBox.Text
            Dim dMax As Double
            Dim dMin As Double
            Dim iCnt As Integer
            Dim pointLast As ZalsaZo.profPoint
            Dim pointCurr As ZalsaZo.profPoint
            Dim dLength As Double
            Dim dRise As Double
            Dim dStationTotal As Double
            Dim dDistTotal As Double
            Dim dDiff As Double
            Dim dRadians As Double
            Dim dAngle As Double
            Dim dRiseTotal As Double
            Dim dRunTotal As Double
            Dim dDropTotal As Double
            Dim dDropRunTotal As Double
            Dim dDropLengthTotal As Double
            Dim dDropHeightTotal As Double
            Dim dMaxSlope As Double
            Dim dMinSlope As Double
            Dim dFlatTotal As Double
            Dim dOverhangLength As Double
            Dim dMinAvgSlope As Double
            Dim dMaxAvgSlope As Double
            Dim pProfile As ZalsaZo.Profile
            Dim drow As DataGridViewRow
            Dim iNewRow As Integer

            'Empty old values in grid
            Me.SurfaceGrid.Rows.Clear()

            'Filter different rows in the overview
            iCnt = 0
            dMaxSlope = 0.0
            dMinSlope = 0.0
            dOverhangLength = 0.0

            pProfile = fParentForm.cControl.ColProfiles(sSurface)
            For Each pointCurr In pProfile.pointList
                If iCnt = 0 Then
                    'first point is initialized
                    pointLast = pointCurr
                    ' -1000000000.0 marks an undefined height throughout this method.
                    If pointLast.Height <> -1000000000.0 Then
                        dMax = pointLast.Height
                        dMin = pointLast.Height
                    Else
                        'First point has an undefined height
                        dMax = -999999.0
                        dMin = 999999.0
                    End If
                Else
                    ' The horizontal length is added to the profile length even when a height is
                    ' undefined.
                    dLength = pointCurr.Station - pointLast.Station
                    dStationTotal = dStationTotal + dLength

                    If (pointLast.Height <> -1000000000.0 And pointCurr.Height <> -1000000000.0) Then
                        dRise = pointCurr.Height - pointLast.Height
                        ' Worked example: stations 0 and 30 with heights 100 and 140 give dLength
                        ' 30, dRise 40, dDiff 50 and an angle of about 53.13 degrees.
                        dRadians = Math.Atan2(dRise, dLength)
                        dAngle = dRadians * (180 / Math.PI)
                        dDiff = Math.Sqrt(dLength * dLength + dRise * dRise)

                        dDistTotal = dDistTotal + dDiff

                        ' A rising section adds its sloped length (50 in the example) to
                        ' dRiseTotal, its run (30) to dRunTotal and its rise (40) to dDropTotal.
                        ' It also raises dMaxSlope if it is steeper.
                        If dAngle > 0 Then
                            dRiseTotal = dRiseTotal + dDiff
                            dRunTotal = dRunTotal + dLength
                            dDropTotal = dDropTotal + dRise
                            If dAngle > dMaxSlope Then dMaxSlope = dAngle
                        ElseIf dAngle < 0 Then
                            dDropRunTotal = dDropRunTotal + dDiff
                            dDropLengthTotal = dDropLengthTotal + dLength
                            dDropHeightTotal = dDropHeightTotal + dRise
                            ' dMinSlope keeps the magnitude of the steepest descent, so it is
                            ' reported as a positive number.
                            If Math.Abs(dAngle) > dMinSlope Then dMinSlope = Math.Abs(dAngle)
                        Else
                            'Sections equal to 0.0 degrees are considered flat
                            dFlatTotal = dFlatTotal + dLength
                        End If
                        If pointCurr.Height > dMax Then dMax = pointCurr.Height
                        If pointCurr.Height < dMin Then dMin = pointCurr.Height
                        ' Both endpoints are checked because the first point's height is never
                        ' compared when it was undefined.
                        If pointLast.Height > dMax Then dMax = pointLast.Height
                        If pointLast.Height < dMin Then dMin = pointLast.Height
                    Else
                        'One point is undefined, the length of these sections is summed separately
                        dOverhangLength = dOverhangLength + dLength
                    End If
                    ' pointLast advances on every section, including undefined ones, so each
                    ' section is measured between neighbouring points.
                    pointLast = pointCurr
                End If
                iCnt = iCnt + 1
            Next pointCurr

            'Add values in the grid
            If dRiseTotal > 0 Then
                dRadians = Math.Atan2(dDropTotal, dRunTotal)
                dMaxAvgSlope = Math.Abs(dRadians * (180 / Math.PI))
            Else
                dMaxAvgSlope = 0
            End If
            ' The descending average is computed the same way, and Abs turns its negative angle
            ' into a positive figure.
            If dDropRunTotal > 0 Then
                dRadians = Math.Atan2(dDropHeightTotal, dDropLengthTotal)
                dMinAvgSlope = Math.Abs(dRadians * (180 / Math.PI))
            Else
                dMinAvgSlope = 0
            End If

            ' Rows are added in a fixed order, and the export writes them in that same order.
            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Profile"
            drow.Cells(ValueColumn.Name).Value = sSurface

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Profile Length [m]"
            ' Profile length is the sum of horizontal station steps. The next row sums sloped
            ' lengths over fully defined sections only.
            drow.Cells(ValueColumn.Name).Value = dStationTotal.ToString("f2")

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Perpendicular Distance [m]"
            drow.Cells(ValueColumn.Name).Value = dDistTotal.ToString("f2")

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Maximum Elevation [m]"
            drow.Cells(ValueColumn.Name).Value = dMax.ToString("f2")

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Minimum Elevation [m]"
            drow.Cells(ValueColumn.Name).Value = dMin.ToString("f2")

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Length Positive Slope [m]"
            drow.Cells(ValueColumn.Name).Value = dRiseTotal.ToString("f2")

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Length Negative Slope [m]"
            drow.Cells(ValueColumn.Name).Value = dDropRunTotal.ToString("f2")

            ' This row appears only when some section was flat, so the number of grid rows and
            ' exported lines varies.
            If dFlatTotal > 0 Then
                iNewRow = Me.SurfaceGrid.Rows.Add
                drow = Me.SurfaceGrid.Rows(iNewRow)
                drow.Cells(HeaderColumn.Name).Value = "Length Flat Area [m]"
                drow.Cells(ValueColumn.Name).Value = dFlatTotal.ToString("f2")
            End If

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Average Positive Slope [degrees]"
            drow.Cells(ValueColumn.Name).Value = dMaxAvgSlope.ToString("f2")

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Average Negative Slope [degrees]"
            drow.Cells(ValueColumn.Name).Value = dMinAvgSlope.ToString("f2")

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Maximum Positive Slope [degrees]"
            drow.Cells(ValueColumn.Name).Value = dMaxSlope.ToString("f2")

            iNewRow = Me.SurfaceGrid.Rows.Add
            drow = Me.SurfaceGrid.Rows(iNewRow)
            drow.Cells(HeaderColumn.Name).Value = "Maximum Negative Slope [degrees]"
            drow.Cells(ValueColumn.Name).Value = dMinSlope.ToString("f2")

            ' The overhang row likewise appears only when at least one section had an undefined
            ' height.
            If dOverhangLength > 0.0 Then
                iNewRow = Me.SurfaceGrid.Rows.Add
                drow = Me.SurfaceGrid.Rows(iNewRow)
                drow.Cells(HeaderColumn.Name).Value = "Overhang Length [m]"
                drow.Cells(ValueColumn.Name).Value = dOverhangLength.ToString("f2")
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ETSCAPPSTRING + "" + ex.Message + "" + ArcGisHelpers.ET_GetVerString, Me.Name + "." + MODULENAME + ".cmbInput_TextChanged", 0)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each grid row as one line with its cells joined by semicolons, without quoting. It
    ''' returns True on success, and False after logging any exception. The caller owns and closes
    ''' the writer.
    ''' </summary>
    Private Function WriteProfileToCSV(ByVal writer As StreamWriter) As Boolean
        Dim csvDELIMITER As String = ";"

        Try
            Dim pRow As DataGridViewRow
            For row As Integer = 0 To Me.SurfaceGrid.Rows.Count - 1
                pRow = Me.SurfaceGrid.Rows(row)
                For col As Integer = 0 To pRow.Cells.Count - 1
                    ' A cell with no value raises here, which ends the write and makes the
                    ' function return False.
                    writer.Write(pRow.Cells(col).Value.ToString)
                    ' The separator is skipped after the last cell, so the first row is written as
                    ' "Profile;" followed by the surface name.
                    If col >= pRow.Cells.Count - 1 Then Continue For
                    'write separator
                    writer.Write(csvDELIMITER)
                Next col
                writer.WriteLine()

            Next row

            WriteProfileToCSV = True

        Catch ex As System.Exception
            Dim bLogged As Boolean = LogFile.ET_WriteLogEntry(ETSCAPPSTRING + "" + ex.Message + "" + ArcGisHelpers.ET_GetVerString, Me.Name + "." + MODULENAME + ".WriteProfileToCSV", 0)
            WriteProfileToCSV = False
        End Try

    End Function

End Class
End Namespace
