' Draws point symbols (square, diamond, upward and downward triangles, circle, X cross, plus and
' star) and their text labels onto a GDI+ Graphics, and tests whether a screen point hits a drawn
' symbol. A symbol can be drawn for each point in a list of chart points, for each vertex of a
' path, or at a single location. Each list-based method first runs data coordinates (station,
' height) through a GraphicsPath transformed by the caller's matrix to get device coordinates. It
' then builds the symbol outline around the origin with MakePath and translates the Graphics to
' each point before filling and stroking it. Labels are placed from the point, the symbol size and
' the measured text, using a position code whose last digit is 1 to 9. DrawPoints and DrawLabels
' overwrite the symbol's own type, size, fill and border with a matching category's style for one
' point and restore them afterward, so these fields are shared, changing state during a draw call.
Imports System.Drawing.Drawing2D
Namespace FenlaNia.ZalsaZo
Public Class Symbol
    Private _Border As BaseLine
    Private _Fill As Fill
    ''' <summary>
    ''' Half the symbol's width: MakePath draws shapes from -_Size to +_Size about the origin, and
    ''' label placement offsets text by the same amount so it clears the symbol edge. A value of
    ''' zero or less makes DrawPoints and DrawLabels skip the point.
    ''' </summary>
    Private _Size As Single
    Private _Type As symbolType

    Private _PointVisible As Integer
    ''' <summary>
    ''' Used both to measure and to draw label text, so the background box matches the drawn string.
    ''' </summary>
    Private _LabelFont As Font
    Private _LabelColor As Color
    Private _LabelBackground As Color
    Private _LabelBorder As Color
    ''' <summary>
    ''' When True, each label is drawn over a filled rectangle of _LabelBackground outlined with
    ''' _LabelBorder, sized to the measured text.
    ''' </summary>
    Private _LabelBackDisplay As Boolean
    Private _LabelPrecision As Integer
    ''' <summary>
    ''' Nonzero turns labels on in DrawPoints, DrawLabels and DrawLineLabels, while DrawInterPoint
    ''' needs it greater than zero. The constructor leaves it at 0, so labels start off.
    ''' </summary>
    Private _LabelVisible As Integer
    ''' <summary>
    ''' When True, a point matched to a category keeps its own Description as its label text; when
    ''' False it takes the category's pLabel.
    ''' </summary>
    Private _LabelFromName As Boolean
    ''' <summary>
    ''' Its last digit, 1 to 9, picks the label's place like a keypad. Columns are 1, 4, 7 left; 2,
    ''' 5, 8 centered; 3, 6, 9 right. Rows are 1 to 3 above, 4 to 6 middle, 7 to 9 below.
    ''' DrawLineLabels also reads the tens digit to choose which point of each path carries the
    ''' label.
    ''' </summary>
    Private _LabelPosition As Integer


    Private _Vertical As BaseLine
    Private _VerticalVisible As Integer

    Private _Visible As Boolean
    ''' <summary>
    ''' When True, the draw methods switch the Graphics to HighQuality smoothing and put the
    ''' caller's previous mode back afterward.
    ''' </summary>
    Private _IsAntiAlias As Boolean
    ''' <summary>
    ''' The Shared fields hold class-wide defaults read by the constructor; being Shared, changing
    ''' one affects every Symbol created later but not ones already built.
    ''' </summary>
    Public Structure sDefault
        Public Shared dSize As Single = 7
        Public Shared dPenWidth As Single = 1
        Public Shared dFillColor As Color = Color.Red
        Public Shared dFillBrush As Brush
        Public Shared dFillType As fillType = fillType.Solid
        Public Shared dType As symbolType = symbolType.Square
        Public Shared dIsAntiAlias As Boolean = True
        Public Shared dIsVisible As Boolean = True
        Public Shared dIsBorderVisible As Boolean = True
        Public Shared dBorderColor As Color = Color.Red
        Public dInit As Boolean
    End Structure
    ''' <summary>
    ''' Delegates to the main constructor, so a parameterless Symbol is a red circle with the shared
    ''' default size and pen width.
    ''' </summary>
    Public Sub New()
        Me.New(symbolType.Circle, Color.Red)
    End Sub
    ''' <summary>
    ''' The same color feeds both the border and the fill. Fields not set here keep their type
    ''' defaults: labels and the visible flag start off, and the label font starts as Nothing, so a
    ''' font must be assigned before any label can be measured and drawn.
    ''' </summary>
    Public Sub New(ByVal type As symbolType, ByVal color As Color)
        Try
            Me._Size = sDefault.dSize
            Me._Type = type
            Me._IsAntiAlias = sDefault.dIsAntiAlias
            Me._Border = New BaseLine(color, sDefault.dPenWidth, sDefault.dIsBorderVisible)
            Me._Fill = New Fill(color, sDefault.dFillBrush, sDefault.dFillType)
            Me._LabelFromName = True
            ' Position 3 places labels to the right of the point and above it.
            Me._LabelPosition = 3
            Me._VerticalVisible = 1
        Catch ex As Exception

        End Try
    End Sub
    Public Property Border() As BaseLine
        Get
            Return Me._Border
        End Get
        Set(ByVal Value As BaseLine)
            Me._Border = Value
        End Set
    End Property
    Public Property Fill() As Fill
        Get
            Return Me._Fill
        End Get
        Set(ByVal Value As Fill)
            Me._Fill = Value
        End Set
    End Property
    Public Property Size() As Single
        Get
            Return Me._Size
        End Get
        Set(ByVal Value As Single)
            Me._Size = Value
        End Set
    End Property
    Public Property Type() As symbolType
        Get
            Return Me._Type
        End Get
        Set(ByVal Value As symbolType)
            Me._Type = Value
        End Set
    End Property
    Public Property pointVisible() As Integer
        Get
            Return Me._PointVisible
        End Get
        Set(ByVal value As Integer)
            Me._PointVisible = value
        End Set
    End Property
    Public Property labelFont() As Font
        Get
            Return Me._LabelFont
        End Get
        Set(ByVal value As Font)
            Me._LabelFont = value
        End Set
    End Property
    Public Property labelColor() As Color
        Get
            Return Me._LabelColor
        End Get
        Set(ByVal value As Color)
            Me._LabelColor = value
        End Set
    End Property
    Public Property labelBackground() As Color
        Get
            Return Me._LabelBackground
        End Get
        Set(ByVal value As Color)
            Me._LabelBackground = value
        End Set
    End Property
    Public Property labelBorder() As Color
        Get
            Return Me._LabelBorder
        End Get
        Set(ByVal value As Color)
            Me._LabelBorder = value
        End Set
    End Property
    Public Property labelPrecision() As Integer
        Get
            Return Me._LabelPrecision
        End Get
        Set(ByVal value As Integer)
            Me._LabelPrecision = value
        End Set
    End Property
    Public Property labelBackDisplay() As Boolean
        Get
            Return Me._LabelBackDisplay
        End Get
        Set(ByVal value As Boolean)
            Me._LabelBackDisplay = value
        End Set
    End Property
    Public Property labelVisible() As Integer
        Get
            Return Me._LabelVisible
        End Get
        Set(ByVal value As Integer)
            Me._LabelVisible = value
        End Set
    End Property
    Public Property labelFromName() As Boolean
        Get
            Return Me._LabelFromName
        End Get
        Set(ByVal value As Boolean)
            Me._LabelFromName = value
        End Set
    End Property
    Public Property labelPosition() As Integer
        Get
            Return Me._LabelPosition
        End Get
        Set(ByVal value As Integer)
            Me._LabelPosition = value
        End Set
    End Property

    Public Property Vertical() As BaseLine
        Get
            Return Me._Vertical
        End Get
        Set(ByVal Value As BaseLine)
            Me._Vertical = Value
        End Set
    End Property
    Public Property verticalVisible() As Integer
        Get
            Return Me._VerticalVisible
        End Get
        Set(ByVal Value As Integer)
            Me._VerticalVisible = Value
        End Set
    End Property
    Public Property visible() As Boolean
        Get
            Return Me._Visible
        End Get
        Set(ByVal Value As Boolean)
            Me._Visible = Value
        End Set
    End Property
    Public Property IsAntiAlias() As Boolean
        Get
            Return Me._IsAntiAlias
        End Get
        Set(ByVal Value As Boolean)
            Me._IsAntiAlias = Value
        End Set
    End Property
    ''' <summary>
    ''' Draws one symbol, and optionally a label, at each point in symPoints. The points are joined
    ''' into a GraphicsPath only so the caller's trMatrix maps all of them to device coordinates at
    ''' once. The path is then discarded and its PathPoints read back in order, and ptPoint(i) is
    ''' taken to belong to symPoints(i). symCategories supplies per-point styles, looked up by each
    ''' point's pCategory.
    ''' </summary>
    Public Sub DrawPoints(ByVal g As Graphics, ByRef symPoints As List(Of sPoint), ByRef symCategories As List(Of graphDefinition), ByRef trMatrix As Drawing2D.Matrix, ByRef chartBase As Single)

        Try
            If Not symPoints Is Nothing And symPoints.Count > 0 Then
                Dim macaPath As GraphicsPath
                Dim macaMatrix As Drawing2D.Matrix
                Dim macaSmoothing As SmoothingMode
                ' Saved so the caller's smoothing mode can be put back after all points are drawn.
                macaSmoothing = g.SmoothingMode
                If Me._IsAntiAlias = True Then

                    g.SmoothingMode = SmoothingMode.HighQuality
                End If

                macaPath = New GraphicsPath()
                Dim points As New List(Of PointF)
                For Each obSpoint As sPoint In symPoints
                    ' A height equal to -1000000000 is drawn on the baseline chartBase instead.
                    If obSpoint.pHeight = -1000000000 Then
                        points.Add(New PointF(obSpoint.Station, chartBase))
                    Else
                        points.Add(New PointF(obSpoint.Station, obSpoint.pHeight))
                    End If
                Next
                macaPath.AddLines(points.ToArray)

                macaPath.Transform(trMatrix)

                Dim ptPoint() As PointF
                Dim macaX As Single, macaY As Single
                Dim iCount As Integer
                Dim SName As String
                ptPoint = macaPath.PathPoints
                macaPath.Dispose()
                For iCount = 0 To ptPoint.Length() - 1
                    ' Snapshot of the style fields before any category override; the Finally block
                    ' restores them from these locals.
                    Dim pType As symbolType = _Type, sngSize As Single = _Size, pFillType As fillType = _Fill.pType
                    Dim pFillColor As Color = _Fill.pColor, pBorderColor As Color = _Border.color, sngBorderWidth As Single = _Border.width
                    macaX = ptPoint(iCount).X
                    macaY = ptPoint(iCount).Y
                    'get description

                    SName = symPoints(iCount).Description

                    If symPoints(iCount).pCategory <> String.Empty Then
                        Dim pName As String
                        pName = symPoints(iCount).pCategory
                        ' A category equal to resources.resISNo skips the lookup: the label
                        ' becomes that resource text and the symbol keeps its own style.
                        If pName = resources.resISNo Then
                            SName = resources.resISNo

                        Else

                            ' The first category whose pField equals the point's category wins;
                            ' Exit For makes later duplicates irrelevant.
                            For Each obSymcat As graphDefinition In symCategories
                                If obSymcat.pField = pName Then
                                    ' A matching category sets this symbol's type, size, fill and
                                    ' border for this point; they are put back after it.
                                    _Type = RasterTools.StyleParser.getSymbolType(obSymcat.pSymbol)
                                    _Size = obSymcat.pSize
                                    _Fill.pColor = obSymcat.pColor
                                    _Fill.pType = fillType.Solid
                                    _Border.color = obSymcat.pColor2
                                    _Border.width = 1
                                    If labelFromName = True Then
                                        SName = symPoints(iCount).Description
                                    Else
                                        SName = obSymcat.pLabel
                                    End If
                                    Exit For
                                End If
                            Next
                        End If

                    End If
                    ' g.Transform returns a copy of the current matrix, which is why it can be
                    ' assigned back later to undo TranslateTransform, and why it is disposed.
                    macaMatrix = g.Transform()
                    Try

                    ' A zero or negative size, including one taken from a category, draws neither
                    ' the symbol nor the label for this point.
                    If _Size > 0 Then


                        g.TranslateTransform(macaX, macaY)
                        ' The outline is rebuilt for every point because a category may have just
                        ' changed _Type and _Size.
                        Dim macaMainPath As GraphicsPath = MakePath(g)
                        Using macaMainPath
                            Dim macaMainPathRect As RectangleF = macaMainPath.GetBounds()
                            Using macaMainPathBrush As Brush = Me.Fill.MakeBrush(macaMainPathRect)
                                _Fill.Draw(g, macaMainPath)

                                _Border.Draw(g, macaMainPath)
                                ' The translation is undone before labels because the label
                                ' coordinates below are computed in untranslated device space from
                                ' macaX and macaY.
                                g.Transform = macaMatrix
                            End Using

                        End Using
                        Dim macaFormat As Integer
                        'labels
                        If _LabelVisible <> 0 Then

                            ' Example: _LabelPosition 23 gives 3. With _Size 7, text 40 by 12 and
                            ' a point at (100, 50), the label's top-left is (107, 31): to the
                            ' right of the symbol, and above it by _Size plus the text height.
                            macaFormat = (_LabelPosition) Mod 10
                            Dim macaTextSizeF As Drawing.SizeF
                            macaTextSizeF = g.MeasureString(SName, labelFont)
                            Dim macaFTmpX, macaFTmpY As Single
                            If macaFormat = 1 Or macaFormat = 4 Or macaFormat = 7 Then
                                macaFTmpX = macaX - _Size - macaTextSizeF.Width 'left
                            ElseIf macaFormat = 2 Or macaFormat = 5 Or macaFormat = 8 Then
                                macaFTmpX = macaX - macaTextSizeF.Width / 2 ' center
                            ElseIf macaFormat = 3 Or macaFormat = 6 Or macaFormat = 9 Then
                                macaFTmpX = macaX + _Size ' right
                            End If
                            If macaFormat = 1 Or macaFormat = 2 Or macaFormat = 3 Then
                                macaFTmpY = macaY - _Size - macaTextSizeF.Height
                            ElseIf macaFormat = 4 Or macaFormat = 5 Or macaFormat = 6 Then
                                macaFTmpY = macaY - macaTextSizeF.Height / 2
                            ElseIf macaFormat = 7 Or macaFormat = 8 Or macaFormat = 9 Then
                                macaFTmpY = macaY + _Size
                            End If
                            ' The box uses exactly the measured text size at the same top-left, so
                            ' it sits directly behind the string.
                            If labelBackDisplay = True Then
                                Dim macaNewBrush As Brush = New SolidBrush(_LabelBackground)
                                Dim macaNewPen As Pen = New Pen(_LabelBorder)
                                g.FillRectangle(macaNewBrush, macaFTmpX, macaFTmpY, macaTextSizeF.Width, macaTextSizeF.Height)
                                g.DrawRectangle(macaNewPen, macaFTmpX, macaFTmpY, macaTextSizeF.Width, macaTextSizeF.Height)
                                macaNewBrush.Dispose()
                                macaNewPen.Dispose()
                            End If
                            Dim macaBrush As Brush = New SolidBrush(_LabelColor)
                            g.DrawString(SName, labelFont, macaBrush, macaFTmpX, macaFTmpY)
                            macaBrush.Dispose()

                        End If
                    End If
                    Finally
                        ' Runs even if drawing throws, so the Graphics transform and the
                        ' category-overridden style fields are back at the caller's values before
                        ' the next point.
                        g.Transform = macaMatrix
                        macaMatrix.Dispose()
                        _Type = pType
                        _Size = sngSize
                        _Fill.pColor = pFillColor
                        _Fill.pType = pFillType
                        _Border.color = pBorderColor
                        _Border.width = sngBorderWidth
                    End Try
                Next iCount
                g.SmoothingMode = macaSmoothing
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Draws the symbol at every vertex of symPoint.grPath, using the path's Description as the
    ''' label at each vertex. There is no category lookup here, so one outline from MakePath is
    ''' built once and reused for all vertices. When layerSymbol is True, the fill color comes from
    ''' symPoint.Color, read as a 32-bit ARGB value, instead of the fill's own color; the border is
    ''' unchanged.
    ''' </summary>
    Public Sub DrawInterPoint(ByVal g As Graphics, ByRef symPoint As sInter, ByRef trMatrix As Drawing2D.Matrix, ByRef chartBase As Single, ByVal layerSymbol As Boolean)
        Try

            Dim macaSmoothing As SmoothingMode
            macaSmoothing = g.SmoothingMode
            If Me._IsAntiAlias = True Then
                g.SmoothingMode = SmoothingMode.HighQuality
            End If
            Dim macaPath As GraphicsPath
            macaPath = New GraphicsPath()
            Dim points As New List(Of PointF)
            ' obSpoint is a copy of each vertex, so moving its Y to chartBase changes only the
            ' list being built, not symPoint.grPath.
            For Each obSpoint As PointF In symPoint.grPath.PathPoints
                If obSpoint.Y = -1000000000 Then
                    obSpoint.Y = chartBase
                End If
                points.Add(obSpoint)
            Next
            macaPath.AddLines(points.ToArray)

            macaPath.Transform(trMatrix)
            Dim ptPoint() As PointF
            Dim macaX As Single, macaY As Single
            ptPoint = macaPath.PathPoints
            macaPath.Dispose()
            Dim macaMainPath As GraphicsPath = MakePath(g)
            Using macaMainPath
                Dim macaMainPathRect As RectangleF = macaMainPath.GetBounds()
                Using macaMainPathBrush As Brush = Me.Fill.MakeBrush(macaMainPathRect)
                    Dim iCount As Integer
                    For iCount = 0 To ptPoint.Length() - 1
                        macaX = ptPoint(iCount).X
                        macaY = ptPoint(iCount).Y
                        Dim macaMatrix As Drawing2D.Matrix
                        macaMatrix = g.Transform()
                        g.TranslateTransform(macaX, macaY)
                        If layerSymbol = True Then
                            Dim LColor As Color
                            LColor = Color.FromArgb(symPoint.Color)
                            _Fill.Draw(g, macaMainPath, LColor)
                            _Border.Draw(g, macaMainPath)
                        Else
                            _Fill.Draw(g, macaMainPath)
                            _Border.Draw(g, macaMainPath)
                        End If
                        g.Transform = macaMatrix
                        macaMatrix.Dispose()
                        ' Labels here need _LabelVisible greater than zero, whereas the other draw
                        ' methods accept any nonzero value.
                        If _LabelVisible > 0 Then
                            Dim SName As String = String.Empty
                            SName = symPoint.Description
                            Dim macaFormat As Integer
                            ' Placement follows the same last-digit rule and _Size offsets as
                            ' DrawPoints, with each vertex as the anchor.
                            macaFormat = (_LabelPosition) Mod 10
                            Dim macaTextSizeF As Drawing.SizeF
                            macaTextSizeF = g.MeasureString(SName, labelFont)
                            Dim macaFTmpX, macaFTmpY As Single
                            If macaFormat = 1 Or macaFormat = 4 Or macaFormat = 7 Then
                                macaFTmpX = macaX - _Size - macaTextSizeF.Width
                            ElseIf macaFormat = 2 Or macaFormat = 5 Or macaFormat = 8 Then
                                macaFTmpX = macaX - macaTextSizeF.Width / 2
                            ElseIf macaFormat = 3 Or macaFormat = 6 Or macaFormat = 9 Then
                                macaFTmpX = macaX + _Size
                            End If
                            If macaFormat = 1 Or macaFormat = 2 Or macaFormat = 3 Then
                                macaFTmpY = macaY - _Size - macaTextSizeF.Height
                            ElseIf macaFormat = 4 Or macaFormat = 5 Or macaFormat = 6 Then
                                macaFTmpY = macaY - macaTextSizeF.Height / 2
                            ElseIf macaFormat = 7 Or macaFormat = 8 Or macaFormat = 9 Then
                                macaFTmpY = macaY + _Size
                            End If
                            If labelBackDisplay = True Then
                                Dim macaNewBrush As Brush = New SolidBrush(_LabelBackground)
                                Dim macaNewPen As Pen = New Pen(_LabelBorder)
                                g.FillRectangle(macaNewBrush, macaFTmpX, macaFTmpY, macaTextSizeF.Width, macaTextSizeF.Height)
                                g.DrawRectangle(macaNewPen, macaFTmpX, macaFTmpY, macaTextSizeF.Width, macaTextSizeF.Height)
                                macaNewBrush.Dispose()
                                macaNewPen.Dispose()
                            End If
                            Dim macaBrush As Brush = New SolidBrush(_LabelColor)
                            g.DrawString(SName, labelFont, macaBrush, macaFTmpX, macaFTmpY)
                            macaBrush.Dispose()
                        End If
                    Next iCount

                End Using
            End Using
            g.SmoothingMode = macaSmoothing

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Draws only labels, no symbols, for points that each carry a top height pHeight and a bottom
    ''' height bHeight at the same station. Both rows are mapped through trMatrix separately. The
    ''' vertical distance between a point's top and bottom after mapping places middle-row labels
    ''' and decides which points are skipped. Category styles are applied per point as in
    ''' DrawPoints; here that affects only _Size, which gates and offsets the label.
    ''' </summary>
    Public Sub DrawLabels(ByVal g As Graphics, ByRef symPoints As List(Of sPoint), ByRef symCategories As List(Of graphDefinition), ByRef trMatrix As Drawing2D.Matrix, ByRef chartBase As Single)
        Try
            If labelVisible <> 0 Then
                If Not symPoints Is Nothing Then

                    If symPoints.Count > 0 Then
                        Dim macaSmoothing As SmoothingMode
                        macaSmoothing = g.SmoothingMode
                        If Me._IsAntiAlias = True Then
                            g.SmoothingMode = SmoothingMode.HighQuality
                        End If
                        'beg layer symbol
                        Dim macaGraph, macaBottomGraph As GraphicsPath
                        macaGraph = New GraphicsPath()
                        macaBottomGraph = New GraphicsPath()
                        Dim points As New List(Of PointF)
                        Dim bottomPoints As New List(Of PointF)
                        For Each obSpoint As sPoint In symPoints
                            ' Either height equal to -1000000000 is moved to chartBase before
                            ' transforming.
                            If obSpoint.pHeight = -1000000000 Then
                                points.Add(New PointF(obSpoint.Station, chartBase))
                            Else
                                points.Add(New PointF(obSpoint.Station, obSpoint.pHeight))
                            End If
                            If obSpoint.bHeight = -1000000000 Then
                                bottomPoints.Add(New PointF(obSpoint.Station, chartBase))
                            Else
                                bottomPoints.Add(New PointF(obSpoint.Station, obSpoint.bHeight))
                            End If
                        Next
                        macaGraph.AddLines(points.ToArray)
                        macaBottomGraph.AddLines(bottomPoints.ToArray)
                        macaGraph.Transform(trMatrix)
                        macaBottomGraph.Transform(trMatrix)
                        Dim ptPoint(), ptbPoint() As PointF
                        ptPoint = macaGraph.PathPoints
                        ptbPoint = macaBottomGraph.PathPoints
                        macaGraph.Dispose()
                        macaBottomGraph.Dispose()
                        Dim macaMainPath As GraphicsPath = MakePath(g)
                        Using macaMainPath
                            Dim macaMainPathRect As RectangleF = macaMainPath.GetBounds()
                            Using macaMainPathBrush As Brush = Me.Fill.MakeBrush(macaMainPathRect)
                                Dim macaX As Single, macaY, macaBottomY, macaDif As Single
                                Dim labelIndex As Integer
                                Dim SName As String
                                For labelIndex = 0 To ptPoint.Length - 1
                                    Dim pType As symbolType = _Type, sngSize As Single = _Size, pFillType As fillType = _Fill.pType
                                    Dim pFillColor As Color = _Fill.pColor, pBorderColor As Color = _Border.color, sngBorderWidth As Single = _Border.width
                                    macaX = ptPoint(labelIndex).X
                                    macaY = ptPoint(labelIndex).Y
                                    macaBottomY = ptbPoint(labelIndex).Y
                                    ' Distance in device units between this point's top and
                                    ' bottom; for example, top y 100 and bottom y 160 give 60.
                                    macaDif = Math.Abs(macaBottomY - macaY)
                                    SName = symPoints(labelIndex).Description
                                    ' A point whose top and bottom coincide gets no label unless
                                    ' its top height is the baseline marker. The jump still passes
                                    ' through the restore at endloop.
                                    If macaDif = 0 And symPoints(labelIndex).pHeight <> -1000000000 Then
                                        GoTo endloop
                                    End If
                                    If symPoints(labelIndex).pCategory <> String.Empty Then
                                        Dim pName As String
                                        pName = symPoints(labelIndex).pCategory
                                        If pName = resources.resISNo Then
                                            SName = resources.resISNo
                                            ' This skips the category search, so the symbol's own
                                            ' style applies.
                                            GoTo setLabel
                                        End If
                                        For Each obSymcat As graphDefinition In symCategories
                                            If obSymcat.pField = pName Then
                                                _Type = RasterTools.StyleParser.getSymbolType(obSymcat.pSymbol)
                                                _Size = obSymcat.pSize
                                                _Fill.pColor = obSymcat.pColor
                                                _Fill.pType = fillType.Solid
                                                _Border.color = obSymcat.pColor2
                                                _Border.width = 1
                                                If labelFromName = True Then
                                                    SName = symPoints(labelIndex).Description
                                                Else
                                                    SName = obSymcat.pLabel
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If

setLabel:

                                    ' Rows differ from DrawPoints. Above puts the text's bottom
                                    ' edge on the top point with no _Size gap, middle centers the
                                    ' text in the span, and below puts its top edge on the bottom
                                    ' point. With top 100, bottom 160 and text height 12, the
                                    ' middle row gives 100 + 30 - 6 = 124.
                                    If _Size > 0 Then
                                        Dim TextSizeF As Drawing.SizeF = g.MeasureString(SName, labelFont)
                                        Dim macaTmpX As Single, macaTmpY As Single

                                        ' The full labelPosition is compared here, not its last
                                        ' digit, so only values 1 to 9 select a column and row.
                                        If labelPosition = 1 Or labelPosition = 4 Or labelPosition = 7 Then
                                            macaTmpX = macaX - _Size - TextSizeF.Width
                                        ElseIf labelPosition = 2 Or labelPosition = 5 Or labelPosition = 8 Then
                                            macaTmpX = macaX - TextSizeF.Width / 2
                                        ElseIf labelPosition = 3 Or labelPosition = 6 Or labelPosition = 9 Then
                                            macaTmpX = macaX + _Size
                                        End If

                                        If labelPosition = 1 Or labelPosition = 2 Or labelPosition = 3 Then
                                            macaTmpY = macaY - TextSizeF.Height
                                        ElseIf labelPosition = 4 Or labelPosition = 5 Or labelPosition = 6 Then
                                            macaTmpY = macaY + macaDif / 2 - TextSizeF.Height / 2
                                        ElseIf labelPosition = 7 Or labelPosition = 8 Or labelPosition = 9 Then
                                            macaTmpY = macaBottomY
                                        End If

                                        If labelBackDisplay = True Then
                                            Dim macaNewBrush As Brush = New SolidBrush(_LabelBackground)
                                            Dim macaNewPen As Pen = New Pen(_LabelBorder)
                                            g.FillRectangle(macaNewBrush, macaTmpX, macaTmpY, TextSizeF.Width, TextSizeF.Height)
                                            g.DrawRectangle(macaNewPen, macaTmpX, macaTmpY, TextSizeF.Width, TextSizeF.Height)
                                            macaNewBrush.Dispose()
                                            macaNewPen.Dispose()
                                        End If
                                        Dim macaBrush As Brush = New SolidBrush(_LabelColor)
                                        g.DrawString(SName, labelFont, macaBrush, macaTmpX, macaTmpY)
                                        macaBrush.Dispose()
                                    End If
' The normal path and both jumps land here, so the style snapshot taken at the top of the loop is
' restored before the next point.
endloop:
                                    _Type = pType
                                    _Size = sngSize
                                    _Fill.pColor = pFillColor
                                    _Fill.pType = pFillType
                                    _Border.color = pBorderColor
                                    _Border.width = sngBorderWidth
                                Next labelIndex
                            End Using
                        End Using
                        g.SmoothingMode = macaSmoothing

                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Draws one label per path in symPoints, anchored at the path's first point, midpoint or last
    ''' point as chosen by the tens digit of labelPosition. The anchors are gathered into one
    ''' GraphicsPath so trMatrix maps them together, and ptPoint(i) is then labelled with
    ''' symPoints(i).Description. No symbol is drawn; _Size only offsets the text.
    ''' </summary>
    Public Sub DrawLineLabels(ByVal g As Graphics, ByRef symPoints As List(Of sInter), ByRef trMatrix As Drawing2D.Matrix, ByRef chartBase As Single)
        Try
            If labelVisible <> 0 Then
                If Not symPoints Is Nothing Then
                    If symPoints.Count > 0 Then
                        Dim macaSmoothing As SmoothingMode
                        macaSmoothing = g.SmoothingMode
                        If Me._IsAntiAlias = True Then

                            g.SmoothingMode = SmoothingMode.HighQuality
                        End If
                        Dim macaPath As GraphicsPath
                        macaPath = New GraphicsPath()
                        Dim points As New List(Of PointF)
                        Dim lp, pt As Integer
                        ' Example: labelPosition 15 gives tens digit 1, which anchors each label
                        ' at its path's midpoint, and last digit 5, which centers the label there.
                        pt = labelPosition \ 10
                        For Each obSpoint As sInter In symPoints
                            Dim macaPoint As PointF
                            If pt = 0 Then
                                macaPoint = obSpoint.grPath.PathPoints(0)
                            ElseIf pt = 1 Then
                                ' The midpoint is interpolated along the path at the X halfway
                                ' between its ends; see getMiddlePoint.
                                macaPoint = getMiddlePoint(obSpoint.grPath)
                            ElseIf pt = 2 Then
                                macaPoint = obSpoint.grPath.GetLastPoint()
                            End If

                            If macaPoint.Y = -1000000000 Then
                                macaPoint.Y = chartBase
                            End If
                            points.Add(macaPoint)
                        Next
                        macaPath.AddLines(points.ToArray)

                        macaPath.Transform(trMatrix)
                        Dim ptPoint() As PointF

                        ptPoint = macaPath.PathPoints
                        macaPath.Dispose()
                        Dim macaMainPath As GraphicsPath = MakePath(g)
                        Using macaMainPath
                            Dim macaMainPathRect As RectangleF = macaMainPath.GetBounds()
                            Using macaMainPathBrush As Brush = Me.Fill.MakeBrush(macaMainPathRect)
                                Dim macaX As Single, macaY As Single
                                Dim labelIndex As Integer
                                Dim SName As String
                                Dim macaLabelX, macaLabelY As Single
                                For labelIndex = 0 To ptPoint.Length - 1
                                    macaX = ptPoint(labelIndex).X
                                    macaY = ptPoint(labelIndex).Y
                                    SName = symPoints(labelIndex).Description
                                    macaLabelX = ptPoint(labelIndex).X
                                    macaLabelY = ptPoint(labelIndex).Y
                                    lp = labelPosition Mod 10
                                    Dim macaTextSizeF As Drawing.SizeF = g.MeasureString(SName, labelFont)
                                    If lp = 1 Or lp = 4 Or lp = 7 Then
                                        macaLabelX = macaX - _Size - macaTextSizeF.Width
                                    ElseIf lp = 2 Or lp = 5 Or lp = 8 Then
                                        macaLabelX = macaX - macaTextSizeF.Width / 2
                                    ElseIf lp = 3 Or lp = 6 Or lp = 9 Then
                                        macaLabelX = macaX + _Size
                                    End If

                                    If lp = 1 Or lp = 2 Or lp = 3 Then
                                        macaLabelY = macaY - macaTextSizeF.Height
                                    ElseIf lp = 4 Or lp = 5 Or lp = 6 Then
                                        ' Middle row: with _Size 7 and text height 12, the label's
                                        ' top lands 3.5 - 6 = -2.5, that is 2.5 units above the
                                        ' anchor.
                                        macaLabelY = macaY + _Size / 2 - macaTextSizeF.Height / 2
                                    ElseIf lp = 7 Or lp = 8 Or lp = 9 Then
                                        macaLabelY = macaY
                                    End If
                                    If labelBackDisplay = True Then
                                        Dim macaNewBrush As Brush = New SolidBrush(_LabelBackground)
                                        Dim macaNewPen As Pen = New Pen(_LabelBorder)
                                        g.FillRectangle(macaNewBrush, macaLabelX, macaLabelY, macaTextSizeF.Width, macaTextSizeF.Height)
                                        g.DrawRectangle(macaNewPen, macaLabelX, macaLabelY, macaTextSizeF.Width, macaTextSizeF.Height)
                                        macaNewBrush.Dispose()
                                        macaNewPen.Dispose()
                                    End If
                                    Dim macaBrush As Brush = New SolidBrush(_LabelColor)
                                    g.DrawString(SName, labelFont, macaBrush, macaLabelX, macaLabelY)
                                    macaBrush.Dispose()
                                Next labelIndex

                            End Using
                        End Using
                        g.SmoothingMode = macaSmoothing
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Draws one symbol centered on sPoint, in the Graphics' current coordinates, with no label and
    ''' no category styling; the caller's transform is restored afterward.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByRef sPoint As Point)
        Try

            Dim macaMainPath As GraphicsPath = MakePath(g)
            Using macaMainPath
                Dim macaMainPathRect As RectangleF = macaMainPath.GetBounds()
                Using macaMainPathBrush As Brush = Me.Fill.MakeBrush(macaMainPathRect)
                    Dim macaMatrix As Drawing2D.Matrix
                    macaMatrix = g.Transform()
                    g.TranslateTransform(sPoint.X, sPoint.Y)
                    _Fill.Draw(g, macaMainPath)
                    _Border.Draw(g, macaMainPath)
                    g.Transform = macaMatrix
                    macaMatrix.Dispose()
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds the symbol outline centered on the origin, spanning -_Size to +_Size on each axis, so
    ''' callers translate the Graphics to a point before drawing it. With _Size 7, a square runs
    ''' from (-7, -7) to (7, 7) and a circle has diameter 14. A type matching no case yields an
    ''' empty path, and an exception yields Nothing.
    ''' </summary>
    Public Function MakePath(ByVal g As Graphics) As GraphicsPath
        Try
            Dim macaWidth As Single
            Dim macaXFew, macaYFew As Single
            macaWidth = _Size * 2
            macaXFew = macaWidth / 2
            ' One unit past the half width; the line-based shapes end each stroke here, so one end
            ' of every stroke reaches one unit beyond the others.
            macaYFew = macaXFew + 1
            Dim macaPath As GraphicsPath
            macaPath = New GraphicsPath()
            Select Case _Type
                Case symbolType.Square
                    macaPath.AddLine(-macaXFew, -macaXFew, macaXFew, -macaXFew)
                    macaPath.AddLine(macaXFew, -macaXFew, macaXFew, macaXFew)
                    macaPath.AddLine(macaXFew, macaXFew, -macaXFew, macaXFew)
                    macaPath.AddLine(-macaXFew, macaXFew, -macaXFew, -macaXFew)
                    Return macaPath
                Case symbolType.Diamond
                    macaPath.AddLine(0, -macaXFew, macaXFew, 0)
                    macaPath.AddLine(macaXFew, 0, 0, macaXFew)
                    macaPath.AddLine(0, macaXFew, -macaXFew, 0)
                    macaPath.AddLine(-macaXFew, 0, 0, -macaXFew)
                    Return macaPath
                Case symbolType.Triangle
                    ' The apex is at negative Y, which points up when Y grows downward as in
                    ' default GDI+ device space; TriangleDown mirrors it.
                    macaPath.AddLine(0, -macaXFew, macaXFew, macaXFew)
                    macaPath.AddLine(macaXFew, macaXFew, -macaXFew, macaXFew)
                    macaPath.AddLine(-macaXFew, macaXFew, 0, -macaXFew)
                    Return macaPath
                Case symbolType.Circle
                    macaPath.AddEllipse(-macaXFew, -macaXFew, macaWidth, macaWidth)
                    Return macaPath
                Case symbolType.XCross
                    macaPath.AddLine(-macaXFew, -macaXFew, macaYFew, macaYFew)
                    ' StartFigure keeps the second stroke a separate figure so the two lines are
                    ' not joined. These line shapes enclose no interior, so hitTest relies on
                    ' their outline.
                    macaPath.StartFigure()
                    macaPath.AddLine(macaXFew, -macaXFew, -macaYFew, macaYFew)
                    Return macaPath
                Case symbolType.Plus
                    macaPath.AddLine(0, -macaXFew, 0, macaYFew)
                    macaPath.StartFigure()
                    macaPath.AddLine(-macaXFew, 0, macaYFew, 0)
                    Return macaPath
                Case symbolType.Star
                    macaPath.AddLine(0, -macaXFew, 0, macaYFew)
                    macaPath.StartFigure()
                    macaPath.AddLine(-macaXFew, 0, macaYFew, 0)
                    macaPath.StartFigure()
                    macaPath.AddLine(-macaXFew, -macaXFew, macaYFew, macaYFew)
                    macaPath.StartFigure()
                    macaPath.AddLine(macaXFew, -macaXFew, -macaYFew, macaYFew)
                    Return macaPath
                Case symbolType.TriangleDown
                    macaPath.AddLine(0, macaXFew, macaXFew, -macaXFew)
                    macaPath.AddLine(macaXFew, -macaXFew, -macaXFew, -macaXFew)
                    macaPath.AddLine(-macaXFew, -macaXFew, 0, macaXFew)
                    Return macaPath
            End Select
            Return macaPath
        Catch ex As Exception
            MakePath = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reports whether hPoint falls inside, or on the outline of, the symbol at any of symPoints,
    ''' and writes the index and device position of the hit into labelInfo. Points are mapped
    ''' through trMatrix as in the draw methods, but heights are used as given, with no baseline
    ''' substitution. Every point is tested and a later hit overwrites an earlier one, so labelInfo
    ''' ends with the last match in list order. Returns False when symPoints is Nothing (the
    ''' function's default value) or when an exception occurs.
    ''' </summary>
    Public Function hitTest(ByRef hPoint As Point, ByVal g As Graphics, ByRef symPoints As List(Of profPoint), ByRef trMatrix As Drawing2D.Matrix, ByRef labelInfo As labelDetails) As Boolean
        Try
            If Not symPoints Is Nothing Then
                Dim _result As Boolean = False
                Dim macaPath As GraphicsPath
                macaPath = New GraphicsPath()
                Dim points As New List(Of PointF)
                For Each obSpoint As profPoint In symPoints
                    points.Add(New PointF(obSpoint.Station, obSpoint.Height))
                Next
                macaPath.AddLines(points.ToArray)
                macaPath.Transform(trMatrix)
                Dim ptPoint() As PointF
                ptPoint = macaPath.PathPoints
                macaPath.Dispose()
                Dim macaMainPath As GraphicsPath = MakePath(g)

                Dim iCount As Integer
                Dim macaHitPen As New Pen(Color.Black, _Border.width)
                For iCount = 0 To ptPoint.Length() - 1
                    ' Instead of moving the outline to each point, the hit point is shifted into
                    ' the outline's origin-centered space. IsOutlineVisible, with a pen as wide as
                    ' the border, catches the open line shapes, which have no interior for
                    ' IsVisible.
                    If macaMainPath.IsVisible(hPoint.X - ptPoint(iCount).X, hPoint.Y - ptPoint(iCount).Y) OrElse macaMainPath.IsOutlineVisible(hPoint.X - ptPoint(iCount).X, hPoint.Y - ptPoint(iCount).Y, macaHitPen) Then
                        _result = True
                        labelInfo.labelIndex = iCount
                        labelInfo.labelX = ptPoint(iCount).X
                        labelInfo.labelY = ptPoint(iCount).Y
                    End If
                Next iCount
                macaHitPen.Dispose()
                If Not macaMainPath Is Nothing Then
                    macaMainPath.Dispose()
                End If
                Return _result
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the point on the path at the X halfway between its first and last points, found by
    ''' linear interpolation between the two vertices that bracket that X. It walks the vertices in
    ''' order and expects X to increase along the path. Example: vertices (0, 0), (4, 8), (10, 20)
    ''' give X 5, bracketed by (4, 8) and (10, 20) with slope 2, so Y is 2 × (5 - 4) + 8 = 10.
    ''' </summary>
    Private Function getMiddlePoint(ByVal tMacaPath As GraphicsPath) As PointF
        Try
            Dim macaPoint, ptTop, ptBottom As PointF
            ptTop = tMacaPath.PathPoints(0)
            ptBottom = tMacaPath.GetLastPoint()
            Dim macaX As Single = (ptTop.X + ptBottom.X) / 2
            Dim macaY As Single = 0
            Dim macaPrev As PointF
            For Each macaP As PointF In tMacaPath.PathPoints
                If macaX > macaP.X Then
                    macaPrev = macaP
                Else
                    ' When a vertex lies exactly on the halfway X, its Y is taken directly with no
                    ' interpolation.
                    If macaX = macaP.X Then
                        macaY = macaP.Y
                        Exit For
                    End If
                    Dim macaTangen As Double
                    macaTangen = (macaP.Y - macaPrev.Y) / (macaP.X - macaPrev.X)
                    macaY = CSng(macaTangen * (macaX - macaPrev.X) + macaPrev.Y)
                    Exit For
                End If
            Next
            macaPoint = New PointF(macaX, macaY)
            Return macaPoint
        Catch ex As Exception
        End Try
    End Function

End Class
End Namespace
