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

    Public Sub New(ByRef frmMain As frmETS_Profile)
        InitializeComponent()
        m_profileForm = frmMain
        OriginXTextBox.Text = "2"
        OriginYTextBox.Text = "2"
        WidthTextBox.Text = "15"
        HeightTextBox.Text = "5"
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            For Each txtValue As TextBox In New TextBox() {OriginXTextBox, OriginYTextBox, WidthTextBox, HeightTextBox}
                If Not IsNumeric(txtValue.Text) Then
                    MsgBox("Please enter a number.")
                    Exit Sub
                End If
            Next
            Dim dX0 As Double = CDbl(OriginXTextBox.Text), dY0 As Double = CDbl(OriginYTextBox.Text)
            Dim dWidth As Double = CDbl(WidthTextBox.Text), dHeight As Double = CDbl(HeightTextBox.Text)
            Dim lstProfiles As New List(Of ZalsaZo.Profile)
            For Each pObj As Object In m_profileForm.cControl.ColProfiles
                If TypeOf pObj Is ZalsaZo.Profile Then
                    Dim pProf As ZalsaZo.Profile = CType(pObj, ZalsaZo.Profile)
                    If pProf.pointList IsNot Nothing Then lstProfiles.Add(pProf)
                End If
            Next
            Dim lstHeights As New List(Of Double)
            For Each pProf As ZalsaZo.Profile In lstProfiles
                For Each obPt As ZalsaZo.profPoint In pProf.pointList
                    If obPt.Height <> NODATA Then lstHeights.Add(CDbl(obPt.Height))
                Next
            Next
            If pPolyline Is Nothing OrElse pPolyline.Length = 0 OrElse lstHeights.Count = 0 OrElse dWidth <= 0 OrElse dHeight <= 0 Then
                MsgBox("There is no surface profile to draw.")
                Exit Sub
            End If
            ' A NaN height makes the lowest NaN and is passed over for the highest.
            Dim dMin As Double = lstHeights(0), dMax As Double = lstHeights(0)
            For Each dValue As Double In lstHeights
                If dValue < dMin OrElse Double.IsNaN(dValue) Then dMin = dValue
                If dValue > dMax OrElse Double.IsNaN(dMax) Then dMax = dValue
            Next
            Dim dRange As Double = Math.Max(dMax - dMin, 0.000001)
            MapDrawingHelpers.ETS_DeleteGraphicElements(GRAPHIC_NAME, False, False)
            MapDrawingHelpers.ETS_DrawPolyline(PageLine({dX0, dX0 + dWidth}, {dY0, dY0}), False, GRAPHIC_NAME, 0, 1, 0)
            For Each pProf As ZalsaZo.Profile In lstProfiles
                Dim lstValid As New List(Of ZalsaZo.profPoint)
                For Each obPt As ZalsaZo.profPoint In pProf.pointList
                    If obPt.Height <> NODATA Then lstValid.Add(obPt)
                Next
                Dim lstPts As List(Of ZalsaZo.profPoint) = ProfileGenerator.ETS_ProfPointsByStation(lstValid)
                If lstPts.Count < 2 Then Continue For
                Dim arrX(lstPts.Count - 1) As Double
                Dim arrY(lstPts.Count - 1) As Double
                For i As Integer = 0 To lstPts.Count - 1
                    arrX(i) = dX0 + lstPts(i).Station / pPolyline.Length * dWidth
                    arrY(i) = dY0 + (lstPts(i).Height - dMin) / dRange * dHeight
                Next
                Dim pSymb As ZalsaZo.profileSymbology = TryCast(m_profileForm.cControl.ColSymbology(pProf.Name), ZalsaZo.profileSymbology)
                Dim iColor As Integer = 0
                If pSymb IsNot Nothing Then iColor = pSymb.line.color.ToArgb
                MapDrawingHelpers.ETS_DrawPolyline(PageLine(arrX, arrY), False, GRAPHIC_NAME, iColor, 1, 0)
            Next
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".OkButton_Click", False)
        End Try
    End Sub

    Private Function PageLine(ByVal arrX As Double(), ByVal arrY As Double()) As IPolyline
        Dim pCol As IPointCollection = New PolylineClass
        For i As Integer = 0 To arrX.Length - 1
            Dim pPt As IPoint = New PointClass
            pPt.PutCoords(arrX(i), arrY(i))
            pCol.AddPoint(pPt)
        Next
        Return CType(pCol, IPolyline)
    End Function

End Class
End Namespace
