' BaseLine holds the pen settings for an outline: colour, width, dash style, visibility and an
' antialias flag, with defaults taken from the shared fields of its nested sDefault. It builds a
' new Pen from those settings for each Draw call and disposes it afterwards. BasePane owns a
' rectangle, a Fill, a BaseLine border and a Margin. Its Draw paints the fill first and then
' outlines the rectangle, so the border lies on top. Every drawing method swallows exceptions in
' an empty Catch, so a failed draw can leave the surface partly painted and the caller gets no
' signal.
Namespace FenlaNia.ZalsaZo
Public Class BaseLine
    Inherits Object
    Protected _width As Single
    Protected _color As System.Drawing.Color
    Protected _style As Drawing2D.DashStyle
    Protected _antialias As Boolean
    Protected _visible As Boolean

    Sub New()
        ' Defaults are read from the shared sDefault fields when the object is built, so changing
        ' sDefault later affects only instances created afterwards.
        _color = sDefault.dColor
        _width = sDefault.dWidth
        _visible = sDefault.dVisible
        _style = sDefault.dStyle
        _antialias = sDefault.dAntiAlias
    End Sub

    Sub New(ByVal color As Color)

        _width = sDefault.dWidth
        _visible = sDefault.dVisible
        ' An empty Color has no value, so it falls back to the default black rather than being
        ' stored.
        If color.IsEmpty = True Then
            _color = sDefault.dColor
        Else
            _color = color
        End If
        _style = sDefault.dStyle
        _antialias = sDefault.dAntiAlias

    End Sub
    Sub New(ByVal color As Color, ByVal width As Single, ByVal visible As Boolean)

        _width = width
        _visible = visible
        If color.IsEmpty = True Then
            _color = sDefault.dColor
        Else
            _color = color
        End If
    End Sub

    Public Structure sDefault

        ''' <summary>
        ''' These fields are Shared, so changing one changes the defaults for every BaseLine
        ''' constructed after that. dInit is a per-instance field and nothing here reads it.
        ''' </summary>
        Public Shared dColor As System.Drawing.Color = Color.Black
        Public Shared dWidth As Single = 1.0F
        Public Shared dVisible As Boolean = True
        Public Shared dStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
        Public Shared dAntiAlias As Boolean = True
        Public dInit As Boolean
    End Structure
    Public Property color() As Color
        Get
            Return _color
        End Get
        Set(ByVal value As Color)
            _color = value
        End Set
    End Property

    Public Property width() As Single
        Get
            Return _width
        End Get
        Set(ByVal value As Single)
            _width = value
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

    Public Property style() As Drawing2D.DashStyle

        Get
            Return _style
        End Get
        Set(ByVal value As Drawing2D.DashStyle)
            _style = value
        End Set
    End Property
    Public Property antialias() As Boolean
        Get
            Return _antialias
        End Get
        Set(ByVal value As Boolean)
            _antialias = value
        End Set
    End Property
    ''' <summary>
    ''' Each call returns a new Pen that the caller owns and must dispose. If creating the pen
    ''' throws, the result is Nothing.
    ''' </summary>
    Function GetPen() As System.Drawing.Pen
        Try

            Dim pen = New System.Drawing.Pen(_color, _width)
            pen.DashStyle = _style
            GetPen = pen
        Catch ex As Exception
            GetPen = Nothing
        End Try
    End Function
    Public Sub Draw(ByVal g As Graphics, ByVal rect As RectangleF)
        Try
            If _visible Then
                ' If GetPen returned Nothing, the draw call below throws, and the empty Catch
                ' absorbs it.
                Using pen As Pen = GetPen()

                    g.DrawRectangle(pen, rect.X, rect.Y, rect.Width, rect.Height)

                End Using
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Draw(ByVal g As Graphics, ByVal pntArray As PointF())
        Try
            If _visible Then
                Using pen As Pen = getpen()
                    ' DrawLines needs at least two points. Fewer makes it throw, and that error is
                    ' swallowed like any other.
                    g.DrawLines(pen, pntArray)
                End Using
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Draw(ByVal g As Graphics, ByVal fillPath As Drawing2D.GraphicsPath)
        Try
            If _visible Then
                Using pen As Pen = GetPen()
                    g.DrawPath(pen, fillPath)
                End Using
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This method honours only _visible. It ignores the stored colour, width and style and always
    ''' strokes with a solid black pen one unit wide.
    ''' </summary>
    Public Sub DrawBase(ByVal g As Graphics, ByVal basePath As Drawing2D.GraphicsPath)
        Try
            If _visible Then
                Dim pen As New Pen(Color.Black, 1)
                pen.DashStyle = Drawing2D.DashStyle.Solid
                Using pen
                    g.DrawPath(pen, basePath)

                End Using

            End If


        Catch ex As Exception

        End Try
    End Sub

End Class

Public Class BasePane
    ''' <summary>
    ''' These are the pane bounds, used both for the fill and, slightly shrunk, for the border.
    ''' </summary>
    Protected _rect As System.Drawing.RectangleF
    Protected _border As BaseLine
    Protected _fill As Fill
    Protected _margin As Margin
    Public Structure sDefault
        Public Shared IsBorderVisible As Boolean = True
        Public Shared BorderColor As System.Drawing.Color = System.Drawing.Color.Black
        Public Shared FillColor As System.Drawing.Color = System.Drawing.Color.LightBlue
        Public Shared BorderPenWidth As Single = 1.0F
        Public dInit As Boolean
    End Structure

    Sub New(ByVal title As String, ByVal paneRect As System.Drawing.RectangleF)
        _rect = paneRect

        _fill = New Fill(sDefault.FillColor)
        ' The border starts with the pane defaults of black, one unit wide, and visible.
        _border = New BaseLine(sDefault.BorderColor, sDefault.BorderPenWidth, True)
        _margin = New Margin
    End Sub

    Public Property Border() As BaseLine

        Get
            Return _border
        End Get
        Set(ByVal Value As BaseLine)
            _border = Value
        End Set
    End Property

    Public Property Fill() As Fill
        Get
            Return _fill
        End Get
        Set(ByVal Value As Fill)
            _fill = Value
        End Set
    End Property
    Public Property Rect() As RectangleF
        Get
            Return _rect
        End Get
        Set(ByVal Value As RectangleF)
            _rect = Value
        End Set
    End Property
    Public Property Margin() As Margin
        Get
            Return _margin
        End Get
        Set(ByVal Value As Margin)
            _margin = Value
        End Set
    End Property

    Public Sub Draw(ByVal g As Graphics)
        Try
            ' Drawing happens only when both sides exceed one unit. For example, a 1 x 50 pane
            ' draws nothing at all, neither fill nor border.
            If _rect.Width > 1 Then
                If _rect.Height > 1 Then
                    _fill.Draw(g, _rect)
                    ' DrawRectangle covers width+1 by height+1 pixels, so the outline is shrunk by
                    ' one. For example, bounds (0,0,100,50) are outlined as (0,0,99,49), which
                    ' keeps the right and bottom edges inside the filled area.
                    Dim rect As New RectangleF(_rect.X, _rect.Y, _rect.Width - 1, _rect.Height - 1)
                    _border.Draw(g, rect)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
