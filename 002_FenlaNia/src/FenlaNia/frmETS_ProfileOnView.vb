Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Draws a surface profile of the profile window on the map, over its line: each station is moved
''' to the left of the line by its height above the lowest one, times the scale.
''' </summary>
Public Class frmETS_ProfileOnView

    Private Const NODATA As Single = -1000000000
    Private Const GRAPHIC_NAME As String = "ProfileOnView"
    Private m_profileForm As frmETS_Profile
    Public pPolyline As IPolyline

    Public Sub New(ByRef mainForm As frmETS_Profile)
        InitializeComponent()
        m_profileForm = mainForm
    End Sub

    ' The first surface is chosen, with a scale that makes its height range a fifth of the line length.
    Private Sub frmETS_ProfileOnView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If cmbSurface.Items.Count > 0 Then cmbSurface.SelectedIndex = 0
    End Sub

    Private Sub cmbSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSurface.SelectedIndexChanged
        Dim pts = ValidPoints()
        If pts.Count = 0 OrElse pPolyline Is Nothing Then Exit Sub
        Dim dRange As Double = pts.Max(Function(p) p.Height) - pts.Min(Function(p) p.Height)
        ScaleTextBox.Text = If(dRange > 0, (pPolyline.Length / 5 / dRange).ToString("0.###"), "1")
    End Sub

    Private Function ValidPoints() As List(Of ZalsaZo.profPoint)
        Dim pProfile = TryCast(m_profileForm.cControl.ColProfiles(cmbSurface.Text), ZalsaZo.Profile)
        If pProfile Is Nothing OrElse pProfile.pointList Is Nothing Then Return New List(Of ZalsaZo.profPoint)
        Return pProfile.pointList.Where(Function(p) p.Height <> NODATA).OrderBy(Function(p) p.Station).ToList()
    End Function

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            Dim pts = ValidPoints()
            If pts.Count < 2 OrElse pPolyline Is Nothing OrElse Not IsNumeric(ScaleTextBox.Text) Then
                MsgBox("Please choose a surface profile and a numeric scale.")
                Exit Sub
            End If
            Dim dScale As Double = CDbl(ScaleTextBox.Text)
            Dim dMin As Double = pts.Min(Function(p) p.Height)
            Dim dNear As Double = pPolyline.Length / 1000
            Dim pResult As IPointCollection = New PolylineClass
            Dim pBefore As IPoint = New PointClass, pAfter As IPoint = New PointClass, pAt As IPoint = New PointClass
            For Each p In pts
                pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, Math.Max(p.Station - dNear, 0), False, pBefore)
                pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, Math.Min(p.Station + dNear, pPolyline.Length), False, pAfter)
                pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, p.Station, False, pAt)
                Dim dx As Double = pAfter.X - pBefore.X, dy As Double = pAfter.Y - pBefore.Y
                Dim dLen As Double = Math.Sqrt(dx * dx + dy * dy)
                If dLen = 0 Then Continue For
                Dim dOff As Double = (p.Height - dMin) * dScale
                Dim pNew As IPoint = New PointClass
                pNew.PutCoords(pAt.X - dy / dLen * dOff, pAt.Y + dx / dLen * dOff)
                pResult.AddPoint(pNew)
            Next
            Dim pLine As IPolyline = CType(pResult, IPolyline)
            pLine.SpatialReference = pPolyline.SpatialReference
            Dim ps = TryCast(m_profileForm.cControl.ColSymbology(cmbSurface.Text), ZalsaZo.profileSymbology)
            MapDrawingHelpers.ETS_DeleteGraphicElements(GRAPHIC_NAME, True, False)
            MapDrawingHelpers.ETS_DrawPolyline(pLine, True, GRAPHIC_NAME, If(ps Is Nothing, 0, ps.line.color.ToArgb), 2, 0)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".OkButton_Click", False)
        End Try
    End Sub

End Class
End Namespace
