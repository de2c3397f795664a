' The profile chart: holds the profiles, their symbology and axes, and paints them with GDI+.
Imports System.Drawing.Drawing2D
Imports RasterTools

Namespace FenlaNia.ZalsaZo
Public Class chartControl
    Inherits System.Windows.Forms.UserControl

    Private Const NODATA As Single = -1000000000

    ' Profile, pInter and pPoint objects, and their profileSymbology, both keyed by profile name.
    Public Property ColProfiles As New Collection
    Public Property ColSymbology As New Collection
    ' Legend entries in drawing order (the first is drawn on top).
    Public Property colNames As New List(Of layerDef)
    ' Stations marked by addLabel.
    Public Property ColLabelPoints As New List(Of Double)
    ' sVisibility segments found by analyzeVisibility.
    Public Property visCollection As New Collection
    Public Property controlPane As New BasePane(String.Empty, RectangleF.Empty)
    Public Property xAxis As New AxisX
    Public Property yAxis As New AxisY
    Public Property chartLine As New BaseLine
    Public Property chartFill As New Fill(Color.White)
    Public Property ChartTitle As New Title
    Public Property Tool As String = String.Empty
    Public Property activeProfile As String = String.Empty
    Public Property zScale As Double = 1
    Public Property minHeight As Single
    Public Property maxHeight As Single
    Private m_pane As chartDetails
    Private ReadOnly m_visSymbology As New profileSymbology("visibility", New BaseLine, New Fill)
    Private m_drag As Point?

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
        ChartTitle.Fill = New Fill
        ChartTitle.Border = New BaseLine
        Controls.Add(ChartTitle)
        For Each pAxis As Axis In New Axis() {xAxis, yAxis}
            pAxis.majorTick = New BaseLine
            pAxis.minorTick = New BaseLine
            pAxis.majorGrid = New BaseLine
            pAxis.minorGrid = New BaseLine
            pAxis.axisFont = Font
            pAxis.tColor = Color.Black
            pAxis.majorTickLength = 5
            pAxis.minorTickLength = 3
            pAxis.minorScale = 5
            pAxis.numLabels = 5
        Next
        m_pane.zScaleAuto = True
        Try
            configChart()
        Catch ex As Exception
        End Try
        m_pane.xMax = 1
        m_pane.yMax = 1
        configExtent()
    End Sub

    Public Property chartPane As chartDetails
        Get
            Return m_pane
        End Get
        Set(ByVal value As chartDetails)
            m_pane = value
            UpdateMid()
        End Set
    End Property

    ''' <summary>
    ''' Takes title, panes, axes, Z scale and chart base from the settings.
    ''' </summary>
    Public Sub configChart()
        Dim pSettings As Global.My.MySettings = AppSettingsModule.Settings
        ChartTitle.Visible = pSettings.TitleVisible
        ChartTitle.titleText = pSettings.TitleText
        ChartTitle.titleFont = pSettings.TitleFont
        ChartTitle.titleColor = pSettings.TitleColor
        ChartTitle.displayBack = pSettings.TitleBackDisplay
        ChartTitle.Fill.pColor = pSettings.TitleBackColor
        ChartTitle.Border.color = pSettings.TitleBackLineColor
        ChartTitle.Location = New Point(pSettings.TitleLeft, pSettings.TitleTop)
        SetFill(controlPane.Fill, pSettings.ControlFillType, pSettings.ControlFillColor, pSettings.ControlFillColor2, pSettings.ControlFillHatchStyle, pSettings.ControlFillGradientStyle)
        SetFill(chartFill, pSettings.ChartFillType, pSettings.ChartFillColor, pSettings.ChartFillColor2, pSettings.ChartFillHatchStyle, pSettings.ChartFillGradientStyle)
        chartLine = MakeLine(pSettings.ChartLineColor, pSettings.ChartLineWidth, True, pSettings.ChartLineStyle)
        xAxis.axisFont = pSettings.AxisXFont
        xAxis.tColor = pSettings.AxisXFontColor
        xAxis.majorTick = MakeLine(pSettings.XmajorTickColor, pSettings.XmajorTickWidth, pSettings.XmajorTickVisible)
        xAxis.minorTick = MakeLine(pSettings.XminorTickColor, pSettings.XminorTickWidth, pSettings.XminorTickVisible)
        xAxis.majorGrid = MakeLine(pSettings.XmajorGridColor, pSettings.XmajorGridWidth, pSettings.XmajorGridVisible, pSettings.XmajorGridStyle)
        xAxis.minorGrid = MakeLine(pSettings.XminorGridColor, pSettings.XminorGridWidth, pSettings.XminorGridVisible, pSettings.XminorGridStyle)
        xAxis.majorTickLength = pSettings.XmajorTickLength
        xAxis.minorTickLength = pSettings.XminorTickLength
        yAxis.axisFont = pSettings.AxisYFont
        yAxis.tColor = pSettings.AxisYFontColor
        yAxis.majorTick = MakeLine(pSettings.YmajorTickColor, pSettings.YmajorTickWidth, pSettings.YmajorTickVisible)
        yAxis.minorTick = MakeLine(pSettings.YminorTickColor, pSettings.YminorTickWidth, pSettings.YminorTickVisible)
        yAxis.majorGrid = MakeLine(pSettings.YmajorGridColor, pSettings.YmajorGridWidth, pSettings.YmajorGridVisible, pSettings.YmajorGridStyle)
        yAxis.minorGrid = MakeLine(pSettings.YminorGridColor, pSettings.YminorGridWidth, pSettings.YminorGridVisible, pSettings.YminorGridStyle)
        yAxis.majorTickLength = pSettings.YmajorTickLength
        yAxis.minorTickLength = pSettings.YminorTickLength
        m_pane.zScaleAuto = pSettings.ZScaleAuto
        m_pane.userZScale = pSettings.UserZScale
        m_pane.chartBase = pSettings.ChartBase
    End Sub

    Private Shared Function MakeLine(ByVal pColor As Color, ByVal sngWidth As Single, ByVal bVisible As Boolean, Optional ByVal sStyle As String = Nothing) As BaseLine
        Dim pLine As New BaseLine(pColor, sngWidth, bVisible)
        If sStyle IsNot Nothing Then pLine.style = StyleParser.getDashStyle(sStyle)
        Return pLine
    End Function

    Private Shared Sub SetFill(ByVal pFill As Fill, ByVal sType As String, ByVal pColor1 As Color, ByVal pColor2 As Color, ByVal sHatch As String, ByVal sGradient As String)
        pFill.pType = StyleParser.getFillStyle(sType)
        pFill.pColor = pColor1
        pFill.pColor2 = pColor2
        pFill.pHatch = StyleParser.getHatchStyle(sHatch)
        pFill.pGradientMode = StyleParser.getGradientStyle(sGradient)
    End Sub

#Region "profiles"
    ' Legend type of a profile object.
    Private Shared Function kindOf(ByVal pObj As Object) As String
        If TypeOf pObj Is pInter Then Return "inter"
        If TypeOf pObj Is pPoint Then Return "poi"
        Return profileType.InterProfile
    End Function

    ' Gives a profile its symbology and legend entry once.
    Private Sub register(ByVal sName As String, ByVal sKind As String)
        If Not ColSymbology.Contains(sName) Then
            Dim pColor As Color = StyleParser.GetRandomColor()
            Dim pSymb As New profileSymbology(sName, New BaseLine(pColor, 2, True), New Fill(pColor)) With {.Type = sKind, .symbol = New Symbol(symbolType.Circle, pColor)}
            pSymb.fill.pTransparency = 60
            pSymb.symbol.visible = sKind <> profileType.InterProfile
            ColSymbology.Add(pSymb, sName)
        End If
        Dim pDef As layerDef = Nothing
        For Each pEntry As layerDef In colNames
            If pEntry.pName = sName Then
                pDef = pEntry
                Exit For
            End If
        Next
        If pDef Is Nothing Then
            pDef = New legendDef(sName, sKind, Nothing)
            colNames.Add(pDef)
        End If
        pDef.pImage = createProfileImage(sName)
    End Sub

    Public Sub addProfile(ByVal pNewProfile As Object)
        Dim sName As String = pNewProfile.Name
        If ColProfiles.Contains(sName) Then ColProfiles.Remove(sName)
        ColProfiles.Add(pNewProfile, sName)
        Dim pInt As pInter = TryCast(pNewProfile, pInter)
        If pInt IsNot Nothing AndAlso pInt.Surface IsNot Nothing AndAlso ColProfiles.Contains(pInt.Surface) Then
            ProfileGenerator.ETSetInterfaceHeights(pInt, TryCast(ColProfiles(pInt.Surface), Profile))
        End If
        register(sName, kindOf(pNewProfile))
        calculateExtent()
        configExtent()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Registers a surface profile already in ColProfiles, takes its extent and runs the
    ''' visibility analysis on it.
    ''' </summary>
    Public Sub analyzeProfile(ByVal pProf As Profile)
        register(pProf.Name, profileType.InterProfile)
        calculateExtent()
        analyzeVisibility(pProf)
    End Sub

    Public Sub removeProfile(ByVal sName As String)
        If ColProfiles.Contains(sName) Then ColProfiles.Remove(sName)
        If ColSymbology.Contains(sName) Then ColSymbology.Remove(sName)
        For i As Integer = colNames.Count - 1 To 0 Step -1
            If colNames(i).pName = sName Then colNames.RemoveAt(i)
        Next
        If activeProfile = sName Then activeProfile = String.Empty
        Invalidate()
    End Sub

    ''' <summary>
    ''' An 80 x 20 legend image from the profile's fill, line and (visible) symbol.
    ''' </summary>
    Public Function createProfileImage(ByVal sName As String) As Bitmap
        Dim pBitmap As New Bitmap(80, 20)
        If Not ColSymbology.Contains(sName) Then Return pBitmap
        Dim pSymb As profileSymbology = ColSymbology(sName)
        Using g As Graphics = Graphics.FromImage(pBitmap)
            If pSymb.Type = profileType.InterProfile Then pSymb.fill.Draw(g, New RectangleF(0, 8, 79, 11))
            pSymb.line.Draw(g, New PointF() {New PointF(0, 8), New PointF(79, 8)})
            If pSymb.symbol IsNot Nothing AndAlso pSymb.symbol.visible Then pSymb.symbol.Draw(g, New Point(40, 10))
        End Using
        Return pBitmap
    End Function

    ''' <summary>
    ''' Line of sight from the first valid point of the profile (raised by the observer offset) to
    ''' every later point (raised by the target offset). With earth curvature the heights drop by
    ''' d²/2R, R being enlarged by the refraction coefficient or the radio K factor. Consecutive
    ''' points of one state form a Visible, Invisible or NoData segment (valid neighbours share their
    ''' end point); its breakline runs from the observer to the segment's start.
    ''' </summary>
    Public Sub analyzeVisibility(ByVal pProf As Profile)
        visCollection.Clear()
        If pProf Is Nothing OrElse pProf.pointList Is Nothing Then Return
        Dim lstPts As List(Of profPoint) = ProfileGenerator.ETS_ProfPointsByStation(pProf.pointList)
        Dim iFirst As Integer = -1
        For i As Integer = 0 To lstPts.Count - 1
            If lstPts(i).Height <> NODATA Then
                iFirst = i
                Exit For
            End If
        Next
        If iFirst < 0 Then Return
        Dim pSettings As Global.My.MySettings = AppSettingsModule.Settings
        Dim dRadius As Double = 6371000
        If pSettings.VisRadio Then
            dRadius *= pSettings.VisRadioValue
        ElseIf pSettings.VisRefraction Then
            dRadius /= 1 - pSettings.VisRefractionValue
        End If
        Dim ptEye As New PointF(lstPts(iFirst).Station, CSng(lstPts(iFirst).Height + pSettings.VisObserverOffset))
        Dim dMaxSlope As Double = Double.NegativeInfinity
        Dim obSeg As sVisibility = Nothing
        Dim ptPrev As PointF? = Nothing
        For i As Integer = iFirst To lstPts.Count - 1
            Dim obPt As profPoint = lstPts(i)
            Dim sState As String
            Dim sngY As Single
            If obPt.Height = NODATA Then
                sngY = m_pane.chartBase
            Else
                sngY = obPt.Height
            End If
            Dim ptCur As New PointF(obPt.Station, sngY)
            Dim dDist As Double = obPt.Station - ptEye.X
            If obPt.Height = NODATA Then
                sState = "NoData"
            ElseIf dDist <= 0 Then
                sState = "Visible"
            Else
                Dim dDrop As Double = 0
                If pSettings.VisEarthCurv Then dDrop = dDist * dDist / (2 * dRadius)
                Dim dGround As Double = obPt.Height - dDrop
                If (dGround + pSettings.VisTargetOffset - ptEye.Y) / dDist >= dMaxSlope Then
                    sState = "Visible"
                Else
                    sState = "Invisible"
                End If
                dMaxSlope = Math.Max(dMaxSlope, (dGround - ptEye.Y) / dDist)
            End If
            If obSeg.Description <> sState Then
                If obSeg.pList IsNot Nothing Then visCollection.Add(obSeg)
                Dim bJoined As Boolean = ptPrev.HasValue AndAlso sState <> "NoData" AndAlso obSeg.Description <> "NoData"
                Dim ptStart As PointF
                If bJoined Then
                    ptStart = ptPrev.Value
                Else
                    ptStart = ptCur
                End If
                obSeg = New sVisibility With {.Description = sState, .pList = New List(Of PointF), .vList = New List(Of PointF) From {ptEye, ptStart}}
                If bJoined Then obSeg.pList.Add(ptPrev.Value)
            End If
            obSeg.pList.Add(ptCur)
            ptPrev = ptCur
        Next
        If obSeg.pList IsNot Nothing Then visCollection.Add(obSeg)
    End Sub
#End Region

#Region "extent and zoom"
    ''' <summary>
    ''' Full stationing and height range of all profiles; minHeight/maxHeight keep the heights,
    ''' the pane gets 5% room above and below.
    ''' </summary>
    Public Sub calculateExtent()
        Dim dX0 As Double = Double.MaxValue, dX1 As Double = Double.MinValue, dY0 As Double = Double.MaxValue, dY1 As Double = Double.MinValue
        For Each pObj As Object In ColProfiles
            Dim dLo, dHi, dS0, dS1 As Double
            If TypeOf pObj Is Profile Then
                Dim pProf As Profile = pObj
                dLo = pProf.MinHeight
                dHi = pProf.MaxHeight
                dS0 = pProf.MinStationing
                dS1 = pProf.MaxStationing
            ElseIf TypeOf pObj Is pPoint Then
                Dim pPnt As pPoint = pObj
                dLo = pPnt.MinHeight
                dHi = pPnt.MaxHeight
                dS0 = pPnt.MinStationing
                dS1 = pPnt.MaxStationing
            Else
                Continue For
            End If
            If dS1 > dS0 Then
                dX0 = Math.Min(dX0, dS0)
                dX1 = Math.Max(dX1, dS1)
            End If
            If dHi >= dLo AndAlso dLo <> NODATA Then
                dY0 = Math.Min(dY0, dLo)
                dY1 = Math.Max(dY1, dHi)
            End If
        Next
        If dX0 > dX1 Then
            dX0 = 0
            dX1 = 1
        End If
        If dY0 > dY1 Then
            dY0 = 0
            dY1 = 1
        End If
        m_pane.xMin = CSng(dX0)
        m_pane.xMax = CSng(dX1)
        SetHeights(CSng(dY0), CSng(dY1))
    End Sub

    Private Sub SetHeights(ByVal sngY0 As Single, ByVal sngY1 As Single)
        minHeight = sngY0
        maxHeight = sngY1
        Dim sngPad As Single = Math.Max((sngY1 - sngY0) * 0.05F, 0.5F)
        m_pane.yMin = sngY0 - sngPad
        m_pane.yMax = sngY1 + sngPad
    End Sub

    Public Sub configAnimationExtent(ByVal sngMinH As Single, ByVal sngMaxH As Single)
        SetHeights(sngMinH, sngMaxH)
        configExtent()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Fits the pane extent into the plot area. The vertical scale is the pane's own (auto Z) or
    ''' the horizontal scale times the user Z scale.
    ''' </summary>
    Public Sub configExtent()
        Dim pMargin As Margin = controlPane.Margin
        controlPane.Rect = New RectangleF(0, 0, Width, Height)
        With m_pane
            .pxLeft = CInt(pMargin.Left) + 60
            .pxRight = Width - CInt(pMargin.Right) - 10
            .pxTop = CInt(pMargin.Top) + 20
            .pxBottom = Height - CInt(pMargin.Bottom) - 25
            .paneWidth = Math.Max(.pxRight - .pxLeft, 1)
            .paneHeight = Math.Max(.pxBottom - .pxTop, 1)
            .scaleX = .paneWidth / Math.Max(.xMax - .xMin, 0.000001)
            If .zScaleAuto OrElse .userZScale <= 0 Then
                .scaleY = .paneHeight / Math.Max(.yMax - .yMin, 0.000001)
            Else
                .scaleY = .scaleX * .userZScale
            End If
            .offsetX = CSng(-.xMin * .scaleX)
            .offsetY = CSng(.yMin * .scaleY)
            If AppSettingsModule.Settings.ChartBaseAuto Then .chartBase = .yMin
        End With
        UpdateMid()
    End Sub

    Private Sub UpdateMid()
        With m_pane
            If .scaleX = 0 OrElse .scaleY = 0 Then Return
            .midX = (.paneWidth / 2 - .offsetX) / .scaleX
            .midY = (.offsetY + .paneHeight / 2) / .scaleY
            zScale = .scaleY / .scaleX
        End With
    End Sub

    Public Sub zoomAll()
        calculateExtent()
        configExtent()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Multiplies the scales by fx and fy and centres the chart point (x, y) in the pane.
    ''' </summary>
    Public Sub zoomAndCentre(ByVal dX As Double, ByVal dY As Double, ByVal dFactorX As Double, ByVal dFactorY As Double)
        With m_pane
            .scaleX *= dFactorX
            .scaleY *= dFactorY
            .offsetX = CSng(.paneWidth / 2 - dX * .scaleX)
            .offsetY = CSng(dY * .scaleY - .paneHeight / 2)
        End With
        UpdateMid()
        Invalidate()
    End Sub

    Public Sub zoomAtPoint(ByVal dX As Double, ByVal dY As Double, ByVal dFactorX As Double, ByVal dFactorY As Double)
        zoomAndCentre(dX, dY, dFactorX, dFactorY)
    End Sub

    Public Sub addLabel(ByVal dStation As Double)
        ColLabelPoints.Add(dStation)
        Invalidate()
    End Sub

    ' Removes the station labels from the axis.
    Public Sub cleanUpAxis()
        ColLabelPoints.Clear()
        Invalidate()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' The base constructor can resize before the fields exist.
        If controlPane IsNot Nothing Then configExtent()
    End Sub

    ' Zoom in/out tools zoom by 2 around the clicked point; the pan tool drags the chart.
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button <> MouseButtons.Left OrElse String.IsNullOrEmpty(Tool) OrElse m_pane.scaleX = 0 Then Return
        Dim dX As Double = (e.X - m_pane.pxLeft - m_pane.offsetX) / m_pane.scaleX
        Dim dY As Double = (m_pane.pxBottom + m_pane.offsetY - e.Y) / m_pane.scaleY
        If Tool = My.Resources.strZoomIn Then
            zoomAtPoint(dX, dY, 2, 2)
        ElseIf Tool = My.Resources.strZoomOut Then
            zoomAtPoint(dX, dY, 0.5, 0.5)
        ElseIf Tool = My.Resources.strPan Then
            m_drag = e.Location
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If Not m_drag.HasValue Then Return
        m_pane.offsetX += e.X - m_drag.Value.X
        m_pane.offsetY += e.Y - m_drag.Value.Y
        m_drag = e.Location
        UpdateMid()
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        m_drag = Nothing
    End Sub
#End Region

#Region "painting"
    ' Chart units to pixels: x -> pxLeft + offsetX + x*scaleX, y -> pxBottom + offsetY - y*scaleY.
    Private Function ChartMatrix() As Matrix
        Return New Matrix(CSng(m_pane.scaleX), 0, 0, CSng(-m_pane.scaleY), m_pane.pxLeft + m_pane.offsetX, m_pane.pxBottom + m_pane.offsetY)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        controlPane.Draw(g)
        If m_pane.scaleX = 0 OrElse m_pane.scaleY = 0 Then Return
        Dim rectPlot As New RectangleF(m_pane.pxLeft, m_pane.pxTop, m_pane.paneWidth, m_pane.paneHeight)
        chartFill.Draw(g, rectPlot)
        xAxis.Draw(g, m_pane)
        yAxis.Draw(g, m_pane)
        Dim pState As GraphicsState = g.Save()
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.SetClip(rectPlot)
        Using pMatrix As Matrix = ChartMatrix()
            For i As Integer = colNames.Count - 1 To 0 Step -1
                DrawProfile(g, colNames(i).pName, pMatrix)
            Next
            For Each obVis As sVisibility In visCollection
                m_visSymbology.DrawVisibility(g, obVis, pMatrix)
            Next
        End Using
        Dim pFont As Font = xAxis.axisFont
        If pFont Is Nothing Then pFont = Me.Font
        Using pPen As New Pen(Color.DimGray) With {.DashStyle = DashStyle.Dash}
            For Each dStation As Double In ColLabelPoints
                Dim sngX As Single = CSng(m_pane.pxLeft + m_pane.offsetX + dStation * m_pane.scaleX)
                g.DrawLine(pPen, sngX, m_pane.pxTop, sngX, m_pane.pxBottom)
                g.DrawString(dStation.ToString("N" & xAxis.decimals.ToString()), pFont, Brushes.Black, sngX + 2, m_pane.pxTop)
            Next
        End Using
        g.Restore(pState)
        chartLine.Draw(g, rectPlot)
    End Sub

    Private Sub DrawProfile(ByVal g As Graphics, ByVal sName As String, ByVal pMatrix As Matrix)
        If Not ColProfiles.Contains(sName) OrElse Not ColSymbology.Contains(sName) Then Return
        Dim pSymb As profileSymbology = ColSymbology(sName)
        If Not pSymb.visible Then Return
        Dim pObj As Object = ColProfiles(sName)
        Dim sngBase As Single = m_pane.chartBase
        If TypeOf pObj Is Profile Then
            DrawSurface(g, CType(pObj, Profile), pSymb, pMatrix)
        ElseIf TypeOf pObj Is pPoint Then
            Dim pPnt As pPoint = pObj
            If pPnt.pointList Is Nothing Then Return
            Dim lstPts As List(Of sPoint) = pPnt.pointList
            Dim lstDefs As List(Of graphDefinition) = pPnt.definitionList
            If lstDefs Is Nothing Then lstDefs = New List(Of graphDefinition)
            ' Graph types of the point options: 3 lines, 7 bars, otherwise (5) symbols.
            Select Case pPnt.Type
                Case "3"
                    pSymb.DrawLines(g, lstPts, lstDefs, pMatrix, sngBase)
                Case "7"
                    pSymb.DrawBars(g, lstPts, lstDefs, pMatrix, sngBase)
                Case Else
                    pSymb.DrawPoints(g, lstPts, lstDefs, pMatrix, sngBase)
            End Select
        ElseIf TypeOf pObj Is pInter Then
            Dim pInt As pInter = pObj
            If pInt.pointList Is Nothing Then Return
            For Each obInter As sInter In pInt.pointList
                If obInter.grPath Is Nothing Then Continue For
                Using pPath As GraphicsPath = CType(obInter.grPath.Clone(), GraphicsPath)
                    pPath.Transform(pMatrix)
                    pSymb.DrawPathInter(g, pPath, pMatrix)
                End Using
                pSymb.DrawPointInter(g, obInter, pMatrix, sngBase)
            Next
            Dim lstDrawn As New List(Of sInter)
            For Each obInter As sInter In pInt.pointList
                If obInter.grPath IsNot Nothing Then lstDrawn.Add(obInter)
            Next
            pSymb.DrawLabelInter(g, lstDrawn, pMatrix, sngBase)
        End If
    End Sub

    ' Each run of valid heights is filled down to the chart base and drawn as a line.
    Private Sub DrawSurface(ByVal g As Graphics, ByVal pProf As Profile, ByVal pSymb As profileSymbology, ByVal pMatrix As Matrix)
        If pProf.pointList Is Nothing Then Return
        Dim sngBase As Single = m_pane.chartBase
        Dim lstRuns As New List(Of List(Of PointF))
        lstRuns.Add(New List(Of PointF))
        For Each obPt As profPoint In pProf.pointList
            If obPt.Height = NODATA Then
                If lstRuns(lstRuns.Count - 1).Count > 0 Then lstRuns.Add(New List(Of PointF))
            Else
                lstRuns(lstRuns.Count - 1).Add(New PointF(obPt.Station, obPt.Height))
            End If
        Next
        For Each lstRun As List(Of PointF) In lstRuns
            If lstRun.Count > 1 Then
                Using pBand As New GraphicsPath, pLinePath As New GraphicsPath
                    pBand.AddLines(lstRun.ToArray())
                    pBand.AddLine(lstRun(lstRun.Count - 1).X, sngBase, lstRun(0).X, sngBase)
                    pBand.CloseFigure()
                    pBand.Transform(pMatrix)
                    pSymb.fill.Draw(g, pBand)
                    pLinePath.AddLines(lstRun.ToArray())
                    pLinePath.Transform(pMatrix)
                    pSymb.line.Draw(g, pLinePath)
                End Using
            End If
        Next
        If pSymb.symbol IsNot Nothing AndAlso pSymb.symbol.visible Then
            Dim lstSym As New List(Of sPoint)
            For Each obPt As profPoint In pProf.pointList
                If obPt.Height <> NODATA Then lstSym.Add(New sPoint With {.Station = obPt.Station, .pHeight = obPt.Height, .bHeight = obPt.Height, .pCategory = String.Empty})
            Next
            pSymb.symbol.DrawPoints(g, lstSym, New List(Of graphDefinition), pMatrix, sngBase)
        End If
    End Sub
#End Region

End Class

''' <summary>
''' Legend types of the chart's entries (layerDef.pType). A surface profile, the profile that
''' point and inter layers lie on, is "surface", as the profile window's surface lists ask.
''' </summary>
Public NotInheritable Class profileType
    Public Const InterProfile As String = "surface"
End Class

''' <summary>
''' A legend entry of the chart, a row of the profile window's list, whose column shows
''' "obj.Text": obj is the entry and Text its name.
''' </summary>
Public Class legendDef
    Inherits layerDef

    Public Sub New(ByVal sName As String, ByVal sType As String, ByVal pLegend As Bitmap)
        MyBase.New(sName, sType, pLegend)
    End Sub

    Public ReadOnly Property obj() As legendDef
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return _name
        End Get
    End Property
End Class
End Namespace
