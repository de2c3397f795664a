Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Draws the surface profiles of the profile window on the page layout, as a graph in the given
''' page rectangle: stations along the line across its width, heights over the range of all of them
''' up its height, with a base line.
''' </summary>
Public Class frmETS_ProfileOnLayout

    Private Const NODATA As Single = -1000000000
    Private Const GRAPHIC_NAME As String = "ProfileOnLayout"
    Private m_profileForm As frmETS_Profile
    Public pPolyline As IPolyline

    Public Sub New(ByRef mainForm As frmETS_Profile)
        InitializeComponent()
        m_profileForm = mainForm
        OriginXTextBox.Text = "2" : OriginYTextBox.Text = "2" : WidthTextBox.Text = "15" : HeightTextBox.Text = "5"
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            For Each t As TextBox In New TextBox() {OriginXTextBox, OriginYTextBox, WidthTextBox, HeightTextBox}
                If Not IsNumeric(t.Text) Then
                    MsgBox("Please enter a number.")
                    Exit Sub
                End If
            Next
            Dim x0 As Double = CDbl(OriginXTextBox.Text), y0 As Double = CDbl(OriginYTextBox.Text)
            Dim w As Double = CDbl(WidthTextBox.Text), h As Double = CDbl(HeightTextBox.Text)
            Dim profiles = m_profileForm.cControl.ColProfiles.OfType(Of ZalsaZo.Profile)().Where(Function(p) p.pointList IsNot Nothing).ToList()
            Dim heights = profiles.SelectMany(Function(p) p.pointList).Where(Function(q) q.Height <> NODATA).Select(Function(q) CDbl(q.Height)).ToList()
            If pPolyline Is Nothing OrElse pPolyline.Length = 0 OrElse heights.Count = 0 OrElse w <= 0 OrElse h <= 0 Then
                MsgBox("There is no surface profile to draw.")
                Exit Sub
            End If
            Dim dMin As Double = heights.Min(), dRange As Double = Math.Max(heights.Max() - dMin, 0.000001)
            MapDrawingHelpers.ETS_DeleteGraphicElements(GRAPHIC_NAME, False, False)
            MapDrawingHelpers.ETS_DrawPolyline(PageLine({x0, x0 + w}, {y0, y0}), False, GRAPHIC_NAME, 0, 1, 0)
            For Each p In profiles
                Dim pts = p.pointList.Where(Function(q) q.Height <> NODATA).OrderBy(Function(q) q.Station).ToList()
                If pts.Count < 2 Then Continue For
                Dim xs = pts.Select(Function(q) x0 + q.Station / pPolyline.Length * w).ToArray()
                Dim ys = pts.Select(Function(q) y0 + (q.Height - dMin) / dRange * h).ToArray()
                Dim ps = TryCast(m_profileForm.cControl.ColSymbology(p.Name), ZalsaZo.profileSymbology)
                MapDrawingHelpers.ETS_DrawPolyline(PageLine(xs, ys), False, GRAPHIC_NAME, If(ps Is Nothing, 0, ps.line.color.ToArgb), 1, 0)
            Next
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".OkButton_Click", False)
        End Try
    End Sub

    Private Function PageLine(ByVal xs As Double(), ByVal ys As Double()) As IPolyline
        Dim pCol As IPointCollection = New PolylineClass
        For i As Integer = 0 To xs.Length - 1
            Dim pPt As IPoint = New PointClass
            pPt.PutCoords(xs(i), ys(i))
            pCol.AddPoint(pPt)
        Next
        Return CType(pCol, IPolyline)
    End Function

End Class
End Namespace
