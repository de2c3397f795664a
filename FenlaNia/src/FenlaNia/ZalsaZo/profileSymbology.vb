' Holds the line, fill and point symbol used to draw one profile layer, and draws that layer's
' points, bars, lines, intersection records and visibility segments onto a Graphics surface
' through a transformation matrix. The visible flag gates every draw method, and each method
' catches all exceptions, so a failure ends that call with nothing further drawn. DrawBars and
' DrawLines overwrite the shared line and fill with per-category colours and sizes for each point
' and then put the saved values back. DrawVisibility sets the line from application settings and
' leaves those values in place. Points, labels and intersection markers are handed to the Symbol
' instance.
Imports FenlaNia.ZalsaZo
Imports RasterTools
Namespace FenlaNia.ZalsaZo
Public Class profileSymbology
#Region "Class Members"
    Protected _name As String
    Protected _type As String
    Protected _line As BaseLine
    Protected _fill As Fill
    Protected _symbol As Symbol
    ''' <summary>
    ''' Both constructors set this to True, and every Draw method returns at once when it is False.
    ''' </summary>
    Protected _visible As Boolean
    Protected _labelPoints As Boolean
    ''' <summary>
    ''' Passed unchanged as the last argument to Symbol.DrawInterPoint by DrawPointInter; no other
    ''' shown method reads it.
    ''' </summary>
    Protected _layerSymbol As Boolean
#End Region
#Region "Class Constructor"
    ''' <summary>
    ''' Leaves line, fill and symbol as Nothing, so they must be assigned through the properties
    ''' first; until then the null reference is caught and the draw call draws nothing.
    ''' </summary>
    Public Sub New(ByVal name As String)
        _name = name
        _visible = True
    End Sub
    ''' <summary>
    ''' Symbol is still Nothing here, so in DrawBars and DrawLines the label step fails after the
    ''' bars or lines are drawn, and that failure is caught.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal line As BaseLine, ByVal fill As Fill)
        _name = name
        _line = line
        _fill = fill
        _visible = True
    End Sub
#End Region
#Region "Class Properties"
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property
    Public Property line() As BaseLine
        Get
            Return _line
        End Get
        Set(ByVal value As BaseLine)
            _line = value
        End Set
    End Property
    Public Property fill() As Fill
        Get
            Return _fill
        End Get
        Set(ByVal value As Fill)
            _fill = value
        End Set
    End Property
    Public Property symbol() As Symbol
        Get
            Return _symbol
        End Get
        Set(ByVal value As Symbol)
            _symbol = value
        End Set
    End Property
    Public Property visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            _visible = value
        End Set
    End Property
    Public Property labelPoints() As Boolean
        Get
            Return _labelPoints
        End Get
        Set(ByVal value As Boolean)
            _labelPoints = value
        End Set
    End Property
    Public Property layerSymbol() As Boolean
        Get
            Return _layerSymbol
        End Get
        Set(ByVal value As Boolean)
            _layerSymbol = value
        End Set
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Hands the whole job to the symbol, passing symCategories and chartBase on for it to
    ''' interpret.
    ''' </summary>
    Public Sub DrawPoints(ByVal g As System.Drawing.Graphics, ByRef pointList As List(Of sPoint), ByRef symCategories As List(Of graphDefinition), ByRef trMatrix As System.Drawing.Drawing2D.Matrix, ByRef chartBase As Single)
        Try
            If Not visible Then Exit Sub
            'draw the points using corresponding symbol
            _symbol.DrawPoints(g, pointList, symCategories, trMatrix, chartBase)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Draws one vertical bar per point, from its base height to its top height in chart units,
    ''' transformed to device space and barWidth device units wide, then draws the labels. Points go
    ''' from last to first, so earlier points in the list are painted over later ones.
    ''' </summary>
    Public Sub DrawBars(ByVal g As System.Drawing.Graphics, ByRef pointList As List(Of sPoint), ByRef symCategories As List(Of graphDefinition), ByRef trMatrix As System.Drawing.Drawing2D.Matrix, ByRef chartBase As Single)
        Try
            If Not visible Then Exit Sub
            Dim barHeight As Single
            ' Width in device units, used unless a matching category sets it for a point; it is
            ' put back after each point.
            Dim barWidth As Single = 10
            'draw the points using the corresponding symbol
            For p As Integer = pointList.Count - 1 To 0 Step -1
                'is there a local symbol for this point?
                Dim pPoint As sPoint = pointList.Item(p)
                ' The shared fill, line and bar width are changed per point below, so their values
                ' are saved here to be put back after each point.
                Dim pColor As System.Drawing.Color = _fill.pColor
                Dim pStyle As fillType = _fill.pType
                Dim pLineColor As System.Drawing.Color = _line.color
                Dim pLineWidth As Single = _line.width
                Dim pBarWidth As Single = barWidth
                If pPoint.pCategory <> String.Empty Then
                    'get the corresponding symbol
                    Dim pCategory As String = pPoint.pCategory
                    ' Every matching entry is applied with no early exit, so when several entries
                    ' share a field name the last one in symCategories wins.
                    For Each symCat As graphDefinition In symCategories
                        If symCat.pField = pCategory Then
                            ' Example: pSize 4 gives barWidth 8. A pSize of 0 or less makes
                            ' barWidth 0 or less, which skips the bar for that point but still
                            ' restores the saved values.
                            barWidth = symCat.pSize * 2
                            _fill.pColor = symCat.pColor
                            _fill.pType = fillType.Solid
                            _line.color = symCat.pColor2
                            _line.width = 1
                        End If
                    Next
                End If
                'create bar
                If barWidth > 0 Then
                    Dim thisBar As New System.Drawing.Drawing2D.GraphicsPath
                    Dim baseHeight As Single
                    ' A height equal to -1000000000 is replaced by chartBase, so that end of the
                    ' bar sits on the chart base.
                    If pPoint.pHeight = -1000000000 Then
                        baseHeight = chartBase
                    Else
                        baseHeight = pPoint.pHeight
                    End If
                    Dim barTop As Single
                    If pPoint.bHeight = -1000000000 Then
                        barTop = chartBase
                    Else
                        barTop = pPoint.bHeight
                    End If
                    thisBar.AddLine(pPoint.Station, baseHeight, pPoint.Station, barTop)
                    thisBar.Transform(trMatrix)
                    ' Measured in device units from the transformed base point to the transformed
                    ' top, so its sign follows how trMatrix maps the y axis, and the rectangle
                    ' starts at the base point's Y.
                    barHeight = thisBar.PathPoints(1).Y - thisBar.PathPoints(0).Y
                    Dim DrawBar As Boolean = True
                    Dim thisRec As System.Drawing.RectangleF
                    If barHeight <> 0 Then
                        ' Centred on the transformed X: an X of 100 with barWidth 10 spans 95 to
                        ' 105.
                        thisRec = New System.Drawing.RectangleF(thisBar.PathPoints(0).X - (barWidth / 2), thisBar.PathPoints(0).Y, barWidth, barHeight)
                    Else
                        ' A zero-height bar is drawn only when both heights were missing, as a
                        ' barWidth square centred on the base point. A zero height between two
                        ' given heights, or between one given height and chartBase, is skipped.
                        If pPoint.pHeight = -1000000000 And pPoint.bHeight = -1000000000 Then
                            thisRec = New System.Drawing.RectangleF(thisBar.PathPoints(0).X - (barWidth / 2), thisBar.PathPoints(0).Y - (barWidth / 2), barWidth, barWidth)
                        Else
                            DrawBar = False
                        End If
                    End If
                    If DrawBar Then
                        ' The fill is drawn before the outline, so the border is painted on top of
                        ' it.
                        _fill.Draw(g, thisRec)
                        _line.Draw(g, thisRec)
                    End If
                    thisBar.Dispose()
                End If
                ' Put the saved values back so one point's category colours and width do not
                ' reach the next point.
                _fill.pColor = pColor
                _fill.pType = pStyle
                _line.color = pLineColor
                _line.width = pLineWidth
                barWidth = pBarWidth
            Next
            'draw the labels using the corresponding symbols
            _symbol.DrawLabels(g, pointList, symCategories, trMatrix, chartBase)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Draws each point as a vertical stroke from base height to top with the shared line, styled
    ''' per category, then draws the labels.
    ''' </summary>
    Public Sub DrawLines(ByVal g As System.Drawing.Graphics, ByRef pointList As List(Of sPoint), ByRef symCategories As List(Of graphDefinition), ByRef trMatrix As System.Drawing.Drawing2D.Matrix, ByRef chartBase As Single)
        Try
            If Not visible Then Exit Sub
            ' Saved before the loop, put back before each point and again after the loop.
            Dim lColor As System.Drawing.Color = _line.color
            Dim lStyle As System.Drawing.Drawing2D.DashStyle
            Dim lWidth As Single = _line.width
            lStyle = _line.style
            'draw the lines using the corresponding symbol
            For p As Integer = pointList.Count - 1 To 0 Step -1
                'is there a local symbol for this point?
                Dim pPoint As sPoint = pointList.Item(p)
                ' Resetting before each point means a category's colour, width and dash style
                ' apply only to its own point.
                _line.color = lColor
                _line.width = lWidth
                _line.style = lStyle
                If pPoint.pCategory <> String.Empty Then
                    'get the corresponding symbol
                    Dim pCategory As String = pPoint.pCategory
                    For Each symCat As graphDefinition In symCategories
                        If symCat.pField <> pCategory Then Continue For
                        _line.color = symCat.pColor
                        ' pSize is used directly as the width here, where DrawBars doubles it. A
                        ' matching category with pSize 0 hides that point's line through the width
                        ' check below, and the last matching entry wins.
                        _line.width = symCat.pSize
                        _line.style = StyleParser.getDashStyle(symCat.lineType)
                    Next
                End If
                If _line.width > 0 Then
                    Dim lineOK As Boolean
                    Dim bPath As New System.Drawing.Drawing2D.GraphicsPath
                    Dim baseHeight As Single
                    If pPoint.pHeight = -1000000000 Then
                        baseHeight = chartBase
                    Else
                        baseHeight = pPoint.pHeight
                    End If
                    Dim barTop As Single
                    If pPoint.bHeight = -1000000000 Then
                        barTop = chartBase
                    Else
                        barTop = pPoint.bHeight
                    End If
                    bPath.AddLine(pPoint.Station, baseHeight, pPoint.Station, barTop)
                    bPath.Transform(trMatrix)
                    ' The zero-height test here is made in chart units before transformation,
                    ' where DrawBars tests in device units.
                    Dim barHeight As Single = baseHeight - barTop
                    Dim lPath As New System.Drawing.Drawing2D.GraphicsPath
                    lineOK = True

                    If barHeight <> 0 Then
                        lPath.AddPath(bPath, False)
                    Else
                        If pPoint.pHeight = -1000000000 And pPoint.bHeight = -1000000000 Then
                            ' When both heights were missing, the stroke runs vertically through
                            ' the base point with a length equal to the line width: with width 4
                            ' it runs from y-2 to y+2.
                            lPath.AddLine(bPath.PathPoints(0).X, bPath.PathPoints(0).Y - line.width / 2, bPath.PathPoints(1).X, bPath.PathPoints(1).Y + line.width / 2)
                        Else
                            lineOK = False
                        End If
                    End If
                    If lineOK Then line.Draw(g, lPath)
                    lPath.Dispose()
                    bPath.Dispose()
                End If
            Next
            ' Restored after the loop as well, so the values set for the last processed point
            ' (index 0) do not remain on the line.
            line.color = lColor
            line.width = lWidth
            line.style = lStyle
            'draw the labels using the corresponding symbols
            _symbol.DrawLabels(g, pointList, symCategories, trMatrix, chartBase)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' trMatrix is not applied here, so grPath is drawn exactly as passed in.
    ''' </summary>
    Public Sub DrawPathInter(ByVal g As System.Drawing.Graphics, ByRef grPath As System.Drawing.Drawing2D.GraphicsPath, ByRef trMatrix As System.Drawing.Drawing2D.Matrix)
        Try
            If Not visible Then Exit Sub
            'draw the lines using the corresponding symbol
            line.Draw(g, grPath)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub DrawLabelInter(ByVal g As System.Drawing.Graphics, ByRef pointList As List(Of sInter), ByRef trMatrix As System.Drawing.Drawing2D.Matrix, ByRef chartBase As Single)
        Try
            If Not visible Then Exit Sub
            'draw the labels using the corresponding symbols
            symbol.DrawLineLabels(g, pointList, trMatrix, chartBase)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub DrawPointInter(ByVal g As System.Drawing.Graphics, ByRef lRecord As sInter, ByRef trMatrix As System.Drawing.Drawing2D.Matrix, ByRef chartBase As Single)
        Try
            If Not visible Then Exit Sub
            'draw the points using corresponding symbol
            symbol.DrawInterPoint(g, lRecord, trMatrix, chartBase, _layerSymbol)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Draws one visibility segment through the points of pList, coloured by its Description, then,
    ''' if the settings ask for it, its breakline through vList.
    ''' </summary>
    Public Sub DrawVisibility(ByVal g As System.Drawing.Graphics, ByRef vSegment As sVisibility, ByRef trMatrix As System.Drawing.Drawing2D.Matrix)
        Try
            If Not visible Then Exit Sub
            'draw using corresponding symbol
            Dim thisPath As New System.Drawing.Drawing2D.GraphicsPath
            thisPath.AddLines(vSegment.pList.ToArray)
            thisPath.Transform(trMatrix)
            'visibility line width, style and color from the settings
            line.width = AppSettingsModule.Settings.VisLineWidth
            line.style = StyleParser.getDashStyle(AppSettingsModule.Settings.VisLineStyle)
            Select Case vSegment.Description
                Case "Visible"
                    line.color = AppSettingsModule.Settings.VisColorVisible
                    line.Draw(g, thisPath)
                Case "Invisible"
                    line.color = AppSettingsModule.Settings.VisColorInvisible
                    line.Draw(g, thisPath)
                ' NoData only sets the colour and draws nothing, and any other Description leaves
                ' the colour unchanged and draws nothing. The breakline below takes whichever
                ' colour is left on the line.
                Case "NoData"
                    line.color = AppSettingsModule.Settings.VisColorNoData
            End Select
            thisPath.Dispose()
            'Draw breaklines using corresponding symbol
            If AppSettingsModule.Settings.VisDrawBreaklines Then
                Using BreaklinePath As New System.Drawing.Drawing2D.GraphicsPath
                ' Exit Sub inside the Using still disposes BreaklinePath. At least two breakline
                ' points are needed to form a line.
                If vSegment.vList Is Nothing Then Exit Sub
                If vSegment.vList.Count <= 1 Then Exit Sub
                BreaklinePath.AddLines(vSegment.vList.ToArray)
                BreaklinePath.Transform(trMatrix)
                'breaklines line width is 1.
                line.width = 1
                line.Draw(g, BreaklinePath)
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region
End Class
End Namespace
