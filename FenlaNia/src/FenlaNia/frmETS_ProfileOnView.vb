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

    Public Sub New(ByRef frmMain As frmETS_Profile)
        InitializeComponent()
        m_profileForm = frmMain
    End Sub

    ' The first surface is chosen, with a scale that makes its height range a fifth of the line length.
    Private Sub frmETS_ProfileOnView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If cmbSurface.Items.Count > 0 Then cmbSurface.SelectedIndex = 0
    End Sub

    Private Sub cmbSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSurface.SelectedIndexChanged
        Dim lstPts As List(Of ZalsaZo.profPoint) = ValidPoints()
        If lstPts.Count = 0 OrElse pPolyline Is Nothing Then Exit Sub
        Dim dRange As Double = HighestHeight(lstPts) - LowestHeight(lstPts)
        If dRange > 0 Then
            ScaleTextBox.Text = (pPolyline.Length / 5 / dRange).ToString("0.###")
        Else
            ScaleTextBox.Text = "1"
        End If
    End Sub

    Private Function ValidPoints() As List(Of ZalsaZo.profPoint)
        Dim pProfile As ZalsaZo.Profile = TryCast(m_profileForm.cControl.ColProfiles(cmbSurface.Text), ZalsaZo.Profile)
        If pProfile Is Nothing OrElse pProfile.pointList Is Nothing Then Return New List(Of ZalsaZo.profPoint)
        Dim lstValid As New List(Of ZalsaZo.profPoint)
        For Each obPt As ZalsaZo.profPoint In pProfile.pointList
            If obPt.Height <> NODATA Then lstValid.Add(obPt)
        Next
        Return ProfileGenerator.ETS_ProfPointsByStation(lstValid)
    End Function

    ' Lowest height of the points (at least one); a NaN height makes it NaN.
    Private Function LowestHeight(ByVal lstPts As List(Of ZalsaZo.profPoint)) As Single
        Dim sngMin As Single = lstPts(0).Height
        For Each obPt As ZalsaZo.profPoint In lstPts
            If obPt.Height < sngMin OrElse Single.IsNaN(obPt.Height) Then sngMin = obPt.Height
        Next
        Return sngMin
    End Function

    ' Highest height of the points (at least one); NaN heights are passed over unless all are NaN.
    Private Function HighestHeight(ByVal lstPts As List(Of ZalsaZo.profPoint)) As Single
        Dim sngMax As Single = lstPts(0).Height
        For Each obPt As ZalsaZo.profPoint In lstPts
            If obPt.Height > sngMax OrElse Single.IsNaN(sngMax) Then sngMax = obPt.Height
        Next
        Return sngMax
    End Function

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            Dim lstPts As List(Of ZalsaZo.profPoint) = ValidPoints()
            If lstPts.Count < 2 OrElse pPolyline Is Nothing OrElse Not IsNumeric(ScaleTextBox.Text) Then
                MsgBox("Please choose a surface profile and a numeric scale.")
                Exit Sub
            End If
            Dim dScale As Double = CDbl(ScaleTextBox.Text)
            Dim dMin As Double = LowestHeight(lstPts)
            Dim dNear As Double = pPolyline.Length / 1000
            Dim pResult As IPointCollection = New PolylineClass
            Dim pBefore As IPoint = New PointClass, pAfter As IPoint = New PointClass, pAt As IPoint = New PointClass
            For Each obPt As ZalsaZo.profPoint In lstPts
                pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, Math.Max(obPt.Station - dNear, 0), False, pBefore)
                pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, Math.Min(obPt.Station + dNear, pPolyline.Length), False, pAfter)
                pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, obPt.Station, False, pAt)
                Dim dDeltaX As Double = pAfter.X - pBefore.X, dDeltaY As Double = pAfter.Y - pBefore.Y
                Dim dLen As Double = Math.Sqrt(dDeltaX * dDeltaX + dDeltaY * dDeltaY)
                If dLen = 0 Then Continue For
                Dim dOff As Double = (obPt.Height - dMin) * dScale
                Dim pNew As IPoint = New PointClass
                pNew.PutCoords(pAt.X - dDeltaY / dLen * dOff, pAt.Y + dDeltaX / dLen * dOff)
                pResult.AddPoint(pNew)
            Next
            Dim pLine As IPolyline = CType(pResult, IPolyline)
            pLine.SpatialReference = pPolyline.SpatialReference
            Dim pSymb As ZalsaZo.profileSymbology = TryCast(m_profileForm.cControl.ColSymbology(cmbSurface.Text), ZalsaZo.profileSymbology)
            MapDrawingHelpers.ETS_DeleteGraphicElements(GRAPHIC_NAME, True, False)
            Dim iColor As Integer = 0
            If pSymb IsNot Nothing Then iColor = pSymb.line.color.ToArgb
            MapDrawingHelpers.ETS_DrawPolyline(pLine, True, GRAPHIC_NAME, iColor, 2, 0)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".OkButton_Click", False)
        End Try
    End Sub

End Class
End Namespace
