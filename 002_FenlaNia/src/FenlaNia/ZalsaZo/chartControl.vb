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
    ' sVisibility segments found by anz.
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
        For Each a As Axis In New Axis() {xAxis, yAxis}
            a.majorTick = New BaseLine : a.minorTick = New BaseLine : a.majorGrid = New BaseLine : a.minorGrid = New BaseLine
            a.axizFont = Font : a.tColor = Color.Black : a.majorTickLength = 5 : a.minorTickLength = 3
            a.minorScale = 5 : a.numLabels = 5
        Next
        m_pane.zScaleAuto = True
        Try
            configChart()
        Catch ex As Exception
        End Try
        m_pane.xMax = 1 : m_pane.yMax = 1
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
        Dim s = AppSettingsModule.Settings
        ChartTitle.Visible = s.TitleVisible : ChartTitle.titleText = s.TitleText : ChartTitle.titleFont = s.TitleFont
        ChartTitle.titleColor = s.TitleColor : ChartTitle.displayBack = s.TitleBackDisplay
        ChartTitle.Fill.pColor = s.TitleBackColor : ChartTitle.Border.color = s.TitleBackLineColor
        ChartTitle.Location = New Point(s.TitleLeft, s.TitleTop)
        SetFill(controlPane.Fill, s.ControlFillType, s.ControlFillColor, s.ControlFillColor2, s.ControlFillHatchStyle, s.ControlFillGradientStyle)
        SetFill(chartFill, s.ChartFillType, s.ChartFillColor, s.ChartFillColor2, s.ChartFillHatchStyle, s.ChartFillGradientStyle)
        chartLine = MakeLine(s.ChartLineColor, s.ChartLineWidth, True, s.ChartLineStyle)
        xAxis.axizFont = s.AxisXFont : xAxis.tColor = s.AxisXFontColor
        xAxis.majorTick = MakeLine(s.XmajorTickColor, s.XmajorTickWidth, s.XmajorTickVisible)
        xAxis.minorTick = MakeLine(s.XminorTickColor, s.XminorTickWidth, s.XminorTickVisible)
        xAxis.majorGrid = MakeLine(s.XmajorGridColor, s.XmajorGridWidth, s.XmajorGridVisible, s.XmajorGridStyle)
        xAxis.minorGrid = MakeLine(s.XminorGridColor, s.XminorGridWidth, s.XminorGridVisible, s.XminorGridStyle)
        xAxis.majorTickLength = s.XmajorTickLength : xAxis.minorTickLength = s.XminorTickLength
        yAxis.axizFont = s.AxisYFont : yAxis.tColor = s.AxisYFontColor
        yAxis.majorTick = MakeLine(s.YmajorTickColor, s.YmajorTickWidth, s.YmajorTickVisible)
        yAxis.minorTick = MakeLine(s.YminorTickColor, s.YminorTickWidth, s.YminorTickVisible)
        yAxis.majorGrid = MakeLine(s.YmajorGridColor, s.YmajorGridWidth, s.YmajorGridVisible, s.YmajorGridStyle)
        yAxis.minorGrid = MakeLine(s.YminorGridColor, s.YminorGridWidth, s.YminorGridVisible, s.YminorGridStyle)
        yAxis.majorTickLength = s.YmajorTickLength : yAxis.minorTickLength = s.YminorTickLength
        m_pane.zScaleAuto = s.ZScaleAuto : m_pane.userZScale = s.UserZScale : m_pane.chartBase = s.ChartBase
    End Sub

    Private Shared Function MakeLine(ByVal c As Color, ByVal width As Single, ByVal visible As Boolean, Optional ByVal style As String = Nothing) As BaseLine
        Dim l As New BaseLine(c, width, visible)
        If style IsNot Nothing Then l.style = StyleParser.getDashStyle(style)
        Return l
    End Function

    Private Shared Sub SetFill(ByVal f As Fill, ByVal type As String, ByVal c1 As Color, ByVal c2 As Color, ByVal hatch As String, ByVal gradient As String)
        f.pType = StyleParser.getFillStyle(type) : f.pColor = c1 : f.pColor2 = c2
        f.pHatch = StyleParser.getHatchStyle(hatch) : f.pGradientMode = StyleParser.getGradientStyle(gradient)
    End Sub

#Region "profiles"
    ' Legend type of a profile object.
    Private Shared Function kindOf(ByVal o As Object) As String
        If TypeOf o Is pInter Then Return "inter"
        If TypeOf o Is pPoint Then Return "poi"
        Return profileType.InterProfile
    End Function

    ' Gives a profile its symbology and legend entry once.
    Private Sub register(ByVal name As String, ByVal kind As String)
        If Not ColSymbology.Contains(name) Then
            Dim c = StyleParser.GetRandomColor()
            Dim ps As New profileSymbology(name, New BaseLine(c, 2, True), New Fill(c)) With {.Type = kind, .symbol = New Symbol(symbolType.Circle, c)}
            ps.fill.pTransparency = 60
            ps.symbol.visible = kind <> profileType.InterProfile
            ColSymbology.Add(ps, name)
        End If
        Dim def = colNames.Find(Function(l) l.pName = name)
        If def Is Nothing Then
            def = New legendDef(name, kind, Nothing)
            colNames.Add(def)
        End If
        def.pImage = createProfileImage(name)
    End Sub

    Public Sub addProfile(ByVal newProfile As Object)
        Dim name As String = newProfile.Name
        If ColProfiles.Contains(name) Then ColProfiles.Remove(name)
        ColProfiles.Add(newProfile, name)
        Dim inter = TryCast(newProfile, pInter)
        If inter IsNot Nothing AndAlso inter.Surface IsNot Nothing AndAlso ColProfiles.Contains(inter.Surface) Then
            ProfileGenerator.ETSetInterfaceHeights(inter, TryCast(ColProfiles(inter.Surface), Profile))
        End If
        register(name, kindOf(newProfile))
        calculateExtent()
        configExtent()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Registers a surface profile already in ColProfiles, takes its extent and runs the
    ''' visibility analysis on it.
    ''' </summary>
    Public Sub analyzeProfile(ByVal prof As Profile)
        register(prof.Name, profileType.InterProfile)
        calculateExtent()
        anz(prof)
    End Sub

    Public Sub removeProfile(ByVal prName As String)
        If ColProfiles.Contains(prName) Then ColProfiles.Remove(prName)
        If ColSymbology.Contains(prName) Then ColSymbology.Remove(prName)
        colNames.RemoveAll(Function(l) l.pName = prName)
        If activeProfile = prName Then activeProfile = String.Empty
        Invalidate()
    End Sub

    ''' <summary>
    ''' An 80 x 20 legend image from the profile's fill, line and (visible) symbol.
    ''' </summary>
    Public Function createProfileImage(ByVal prName As String) As Bitmap
        Dim bmp As New Bitmap(80, 20)
        If Not ColSymbology.Contains(prName) Then Return bmp
        Dim ps As profileSymbology = ColSymbology(prName)
        Using g = Graphics.FromImage(bmp)
            If ps.Type = profileType.InterProfile Then ps.fill.Draw(g, New RectangleF(0, 8, 79, 11))
            ps.line.Draw(g, New PointF() {New PointF(0, 8), New PointF(79, 8)})
            If ps.symbol IsNot Nothing AndAlso ps.symbol.visible Then ps.symbol.Draw(g, New Point(40, 10))
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' Line of sight from the first valid point of the profile (raised by the observer offset) to
    ''' every later point (raised by the target offset). With earth curvature the heights drop by
    ''' d²/2R, R being enlarged by the refraction coefficient or the radio K factor. Consecutive
    ''' points of one state form a Visible, Invisible or NoData segment (valid neighbours share their
    ''' end point); its breakline runs from the observer to the segment's start.
    ''' </summary>
    Public Sub anz(ByVal prof As Profile)
        visCollection.Clear()
        If prof Is Nothing OrElse prof.pointList Is Nothing Then Return
        Dim pts = prof.pointList.OrderBy(Function(q) q.Station).ToList()
        Dim first = pts.FindIndex(Function(q) q.Height <> NODATA)
        If first < 0 Then Return
        Dim s = AppSettingsModule.Settings
        Dim radius As Double = 6371000
        If s.VisRadio Then
            radius *= s.VisRadioValue
        ElseIf s.VisRefraction Then
            radius /= 1 - s.VisRefractionValue
        End If
        Dim eye As New PointF(pts(first).Station, CSng(pts(first).Height + s.VisObserverOffset))
        Dim maxSlope As Double = Double.NegativeInfinity
        Dim seg As sVisibility = Nothing
        Dim prev As PointF? = Nothing
        For i = first To pts.Count - 1
            Dim q = pts(i)
            Dim state As String
            Dim pt As New PointF(q.Station, If(q.Height = NODATA, m_pane.chartBase, q.Height))
            Dim d As Double = q.Station - eye.X
            If q.Height = NODATA Then
                state = "NoData"
            ElseIf d <= 0 Then
                state = "Visible"
            Else
                Dim drop = If(s.VisEarthCurv, d * d / (2 * radius), 0)
                Dim ground = q.Height - drop
                state = If((ground + s.VisTargetOffset - eye.Y) / d >= maxSlope, "Visible", "Invisible")
                maxSlope = Math.Max(maxSlope, (ground - eye.Y) / d)
            End If
            If seg.Description <> state Then
                If seg.pList IsNot Nothing Then visCollection.Add(seg)
                Dim joined = prev.HasValue AndAlso state <> "NoData" AndAlso seg.Description <> "NoData"
                seg = New sVisibility With {.Description = state, .pList = New List(Of PointF), .vList = New List(Of PointF) From {eye, If(joined, prev.Value, pt)}}
                If joined Then seg.pList.Add(prev.Value)
            End If
            seg.pList.Add(pt)
            prev = pt
        Next
        If seg.pList IsNot Nothing Then visCollection.Add(seg)
    End Sub
#End Region

#Region "extent and zoom"
    ''' <summary>
    ''' Full stationing and height range of all profiles; minHeight/maxHeight keep the heights,
    ''' the pane gets 5% room above and below.
    ''' </summary>
    Public Sub calculateExtent()
        Dim x0 = Double.MaxValue, x1 = Double.MinValue, y0 = Double.MaxValue, y1 = Double.MinValue
        For Each o In ColProfiles
            Dim lo, hi, s0, s1 As Double
            If TypeOf o Is Profile Then
                Dim p As Profile = o
                lo = p.MinHeight : hi = p.MaxHeight : s0 = p.MinStationing : s1 = p.MaxStationing
            ElseIf TypeOf o Is pPoint Then
                Dim p As pPoint = o
                lo = p.MinHeight : hi = p.MaxHeight : s0 = p.MinStationing : s1 = p.MaxStationing
            Else
                Continue For
            End If
            If s1 > s0 Then x0 = Math.Min(x0, s0) : x1 = Math.Max(x1, s1)
            If hi >= lo AndAlso lo <> NODATA Then y0 = Math.Min(y0, lo) : y1 = Math.Max(y1, hi)
        Next
        If x0 > x1 Then x0 = 0 : x1 = 1
        If y0 > y1 Then y0 = 0 : y1 = 1
        m_pane.xMin = CSng(x0) : m_pane.xMax = CSng(x1)
        SetHeights(CSng(y0), CSng(y1))
    End Sub

    Private Sub SetHeights(ByVal y0 As Single, ByVal y1 As Single)
        minHeight = y0 : maxHeight = y1
        Dim pad = Math.Max((y1 - y0) * 0.05F, 0.5F)
        m_pane.yMin = y0 - pad : m_pane.yMax = y1 + pad
    End Sub

    Public Sub configAnimationExtent(ByVal minH As Single, ByVal maxH As Single)
        SetHeights(minH, maxH)
        configExtent()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Fits the pane extent into the plot area. The vertical scale is the pane's own (auto Z) or
    ''' the horizontal scale times the user Z scale.
    ''' </summary>
    Public Sub configExtent()
        Dim m = controlPane.Margin
        controlPane.Rect = New RectangleF(0, 0, Width, Height)
        With m_pane
            .pxLeft = CInt(m.Left) + 60 : .pxRight = Width - CInt(m.Right) - 10
            .pxTop = CInt(m.Top) + 20 : .pxBottom = Height - CInt(m.Bottom) - 25
            .paneWidth = Math.Max(.pxRight - .pxLeft, 1) : .paneHeight = Math.Max(.pxBottom - .pxTop, 1)
            .scaleX = .paneWidth / Math.Max(.xMax - .xMin, 0.000001)
            .scaleY = If(.zScaleAuto OrElse .userZScale <= 0, .paneHeight / Math.Max(.yMax - .yMin, 0.000001), .scaleX * .userZScale)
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
    Public Sub zeichneAchsen2(ByVal x As Double, ByVal y As Double, ByVal fx As Double, ByVal fy As Double)
        With m_pane
            .scaleX *= fx : .scaleY *= fy
            .offsetX = CSng(.paneWidth / 2 - x * .scaleX)
            .offsetY = CSng(y * .scaleY - .paneHeight / 2)
        End With
        UpdateMid()
        Invalidate()
    End Sub

    Public Sub zoomAtPoint(ByVal x As Double, ByVal y As Double, ByVal fx As Double, ByVal fy As Double)
        zeichneAchsen2(x, y, fx, fy)
    End Sub

    Public Sub addLabel(ByVal station As Double)
        ColLabelPoints.Add(station)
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
        Dim x = (e.X - m_pane.pxLeft - m_pane.offsetX) / m_pane.scaleX
        Dim y = (m_pane.pxBottom + m_pane.offsetY - e.Y) / m_pane.scaleY
        If Tool = My.Resources.strZoomIn Then
            zoomAtPoint(x, y, 2, 2)
        ElseIf Tool = My.Resources.strZoomOut Then
            zoomAtPoint(x, y, 0.5, 0.5)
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
        Dim g = e.Graphics
        controlPane.Draw(g)
        If m_pane.scaleX = 0 OrElse m_pane.scaleY = 0 Then Return
        Dim plot As New RectangleF(m_pane.pxLeft, m_pane.pxTop, m_pane.paneWidth, m_pane.paneHeight)
        chartFill.Draw(g, plot)
        xAxis.Draw(g, m_pane)
        yAxis.Draw(g, m_pane)
        Dim state = g.Save()
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.SetClip(plot)
        Using m = ChartMatrix()
            For i = colNames.Count - 1 To 0 Step -1
                DrawProfile(g, colNames(i).pName, m)
            Next
            For Each v As sVisibility In visCollection
                m_visSymbology.DrawVisibility(g, v, m)
            Next
        End Using
        Dim font = If(xAxis.axizFont, Me.Font)
        Using pen As New Pen(Color.DimGray) With {.DashStyle = DashStyle.Dash}
            For Each d In ColLabelPoints
                Dim x = CSng(m_pane.pxLeft + m_pane.offsetX + d * m_pane.scaleX)
                g.DrawLine(pen, x, m_pane.pxTop, x, m_pane.pxBottom)
                g.DrawString(d.ToString("N" & xAxis.decimals.ToString()), font, Brushes.Black, x + 2, m_pane.pxTop)
            Next
        End Using
        g.Restore(state)
        chartLine.Draw(g, plot)
    End Sub

    Private Sub DrawProfile(ByVal g As Graphics, ByVal name As String, ByVal m As Matrix)
        If Not ColProfiles.Contains(name) OrElse Not ColSymbology.Contains(name) Then Return
        Dim ps As profileSymbology = ColSymbology(name)
        If Not ps.visible Then Return
        Dim o = ColProfiles(name)
        Dim base = m_pane.chartBase
        If TypeOf o Is Profile Then
            DrawSurface(g, CType(o, Profile), ps, m)
        ElseIf TypeOf o Is pPoint Then
            Dim pp As pPoint = o
            If pp.pointList Is Nothing Then Return
            Dim pts = pp.pointList, defs = If(pp.definitionList, New List(Of graphDefinition))
            ' Graph types of the point options: 3 lines, 7 bars, otherwise (5) symbols.
            Select Case pp.Type
                Case "3" : ps.DrawLines(g, pts, defs, m, base)
                Case "7" : ps.DrawBars(g, pts, defs, m, base)
                Case Else : ps.DrawPoints(g, pts, defs, m, base)
            End Select
        ElseIf TypeOf o Is pInter Then
            Dim pi As pInter = o
            If pi.pointList Is Nothing Then Return
            For Each s In pi.pointList
                If s.grPath Is Nothing Then Continue For
                Using path = CType(s.grPath.Clone(), GraphicsPath)
                    path.Transform(m)
                    ps.DrawPathInter(g, path, m)
                End Using
                ps.DrawPointInter(g, s, m, base)
            Next
            Dim lst = pi.pointList.Where(Function(s) s.grPath IsNot Nothing).ToList()
            ps.DrawLabelInter(g, lst, m, base)
        End If
    End Sub

    ' Each run of valid heights is filled down to the chart base and drawn as a line.
    Private Sub DrawSurface(ByVal g As Graphics, ByVal p As Profile, ByVal ps As profileSymbology, ByVal m As Matrix)
        If p.pointList Is Nothing Then Return
        Dim base = m_pane.chartBase
        Dim runs As New List(Of List(Of PointF)) From {New List(Of PointF)}
        For Each q In p.pointList
            If q.Height = NODATA Then
                If runs.Last().Count > 0 Then runs.Add(New List(Of PointF))
            Else
                runs.Last().Add(New PointF(q.Station, q.Height))
            End If
        Next
        For Each r In runs.Where(Function(x) x.Count > 1)
            Using band As New GraphicsPath, line As New GraphicsPath
                band.AddLines(r.ToArray())
                band.AddLine(r.Last().X, base, r(0).X, base)
                band.CloseFigure()
                band.Transform(m)
                ps.fill.Draw(g, band)
                line.AddLines(r.ToArray())
                line.Transform(m)
                ps.line.Draw(g, line)
            End Using
        Next
        If ps.symbol IsNot Nothing AndAlso ps.symbol.visible Then
            Dim sp = p.pointList.Where(Function(q) q.Height <> NODATA).Select(Function(q) New sPoint With {.Station = q.Station, .pHeight = q.Height, .bHeight = q.Height, .pCategory = String.Empty}).ToList()
            ps.symbol.DrawPoints(g, sp, New List(Of graphDefinition), m, base)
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
