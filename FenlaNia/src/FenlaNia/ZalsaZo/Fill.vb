' Describes how an area is painted (solid, two-colour gradient, hatch or nothing) and turns that
' description into GDI+ brushes. MakeBrush returns a new brush for the caller to use and dispose,
' and it applies neither transparency nor hatch. The three Draw overloads each build a brush with
' transparency applied, fill a rectangle or path with it and dispose it themselves. MakeBrush and
' every Draw overload catch all exceptions, so a failure shows up as a Nothing brush or an
' unpainted area rather than an error.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace FenlaNia.ZalsaZo
Public Class Fill
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only a non-empty colour sets the type explicitly to Solid; an empty colour keeps the field
    ''' default.
    ''' </summary>
    Public Sub New(ByVal color As Color)
        _color = color
        If color <> Color.Empty Then
            _type = fillType.Solid
        End If
    End Sub

    Public Sub New(ByVal color As Color, ByVal brush As Brush, ByVal type As fillType)
        _color = color
        _type = type
    End Sub

    ''' <summary>
    ''' Stores both colours for later gradients but leaves the type as Solid, so Draw paints only
    ''' color1 until pType is set to Gradient.
    ''' </summary>
    Public Sub New(ByVal color1 As Color, ByVal color2 As Color, ByVal angle As Single)
        _color = color1
        _color2 = color2
        Dim b As New ColorBlend(2)
        b.Colors(0) = color1
        b.Colors(1) = color2
        b.Positions(0) = 0.0F
        b.Positions(1) = 1.0F
        _type = fillType.Solid
        Me.SetColorBlend(b, angle)
    End Sub

    Protected _color As Color = Color.White
    Protected _color2 As Color = Color.White
    Protected _type As fillType = fillType.Solid
    Protected _hatch As Drawing2D.HatchStyle = Drawing2D.HatchStyle.Horizontal
    Protected _gradientMode As LinearGradientMode = LinearGradientMode.Horizontal
    ''' <summary>
    ''' Percentage from 0 to 100, where 0 is opaque and 100 fully clear; Draw turns it into an alpha
    ''' channel value.
    ''' </summary>
    Protected _transparency As Integer = 0

    Private Sub SetColorBlend(ByVal blend As ColorBlend, ByVal angle As Single)
        Dim c As Brush
        Dim r As New Rectangle(0, 0, 100, 100)
        c = New LinearGradientBrush(r, Color.Red, Color.White, angle)
        CType(c, LinearGradientBrush).InterpolationColors = blend
    End Sub

    Public Property pColor() As Color
        Get
            Return _color
        End Get
        Set(ByVal Value As Color)
            _color = Value
        End Set
    End Property

    Public Property pColor2() As Color
        Get
            Return _color2
        End Get
        Set(ByVal Value As Color)
            _color2 = Value
        End Set
    End Property

    Public Property pType() As fillType
        Get
            Return _type
        End Get
        Set(ByVal Value As fillType)
            _type = Value
        End Set
    End Property

    Public Property pHatch() As Drawing2D.HatchStyle
        Get
            Return _hatch
        End Get
        Set(ByVal Value As Drawing2D.HatchStyle)
            _hatch = Value
        End Set
    End Property

    Public Property pGradientMode() As LinearGradientMode
        Get
            Return _gradientMode
        End Get
        Set(ByVal Value As LinearGradientMode)
            _gradientMode = Value
        End Set
    End Property

    Public Property pTransparency() As Integer
        Get
            Return _transparency
        End Get
        Set(ByVal Value As Integer)
            _transparency = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new brush for the caller to own and dispose, with gradients sized to rect. Hatch
    ''' and None fall to Case Else and yield a solid brush of _color.
    ''' </summary>
    Public Function MakeBrush(ByVal rect As RectangleF) As Brush
        Dim myBrush As Brush
        Try
            ' LinearGradientBrush throws on a zero-width or zero-height rectangle, so each side is
            ' clamped to at least 1; for example a 0×20 rectangle becomes 1×20. rect is a
            ' structure passed ByVal, so the caller's value is unchanged.
            If rect.Height < 1 Then
                rect.Height = 1
            End If
            If rect.Width < 1 Then
                rect.Width = 1
            End If
            ' An empty colour paints white whatever the type.
            If _color.IsEmpty Then
                myBrush = New SolidBrush(Color.White)
            Else
                Select Case _type
                    Case fillType.Solid

                        myBrush = New SolidBrush(_color)
                    Case fillType.Gradient


                        myBrush = New LinearGradientBrush(rect, _color, _color2, _gradientMode)
                    Case Else


                        myBrush = New SolidBrush(_color)
                End Select
            End If
        Catch ex As Exception
            ' Any failure yields Nothing, so callers must check the result before using it.
            myBrush = Nothing
        End Try
        Return myBrush
    End Function

    ''' <summary>
    ''' Fills rect with a brush built from the current settings with transparency applied, then
    ''' disposes that brush.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal rect As RectangleF)
        Try
            'calculate transparency
            Dim dAlpha As Integer = 255 - (_transparency * 255 \ 100)
            Dim colorWalls As Color = Color.FromArgb(dAlpha, _color)
            Dim colorFloor As Color = Color.FromArgb(dAlpha, _color2)
            Dim myBrush As Brush = Brushes.Transparent
            Select Case _type
                Case fillType.Solid

                    myBrush = New SolidBrush(colorWalls)
                Case fillType.Gradient


                    ' Unlike MakeBrush, rect is not clamped here, so an empty rectangle makes the
                    ' gradient constructor throw and nothing is drawn.
                    myBrush = New LinearGradientBrush(rect, colorWalls, colorFloor, _gradientMode)
                Case fillType.Hatch
                    ' Hatch lines take the first colour and the gaps between them the second.
                    myBrush = New HatchBrush(_hatch, colorWalls, colorFloor)
                Case fillType.None
                    myBrush = Brushes.Transparent
            End Select

            g.FillRectangle(myBrush, rect)
            ' Brushes.Transparent is a shared system brush and must not be disposed; the brushes
            ' created above are disposed here.
            If myBrush IsNot Brushes.Transparent Then myBrush.Dispose()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same as the rectangle overload but fills a path; a gradient spans the path's bounding box
    ''' from GetBounds.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal fillPath As GraphicsPath)
        Try


            'calculate transparency
            Dim dAlpha As Integer = 255 - (_transparency * 255 \ 100)
            Dim colorWalls As Color = Color.FromArgb(dAlpha, _color)
            Dim colorFloor As Color = Color.FromArgb(dAlpha, _color2)
            Dim myBrush As Brush = Brushes.Transparent
            If _type = fillType.Solid Then
                myBrush = New SolidBrush(colorWalls)
            ElseIf _type = fillType.Gradient Then
                Dim rect As RectangleF = fillPath.GetBounds()
                myBrush = New LinearGradientBrush(rect, colorWalls, colorFloor, _gradientMode)
            ElseIf _type = fillType.Hatch Then
                myBrush = New HatchBrush(_hatch, colorWalls, colorFloor)
            ElseIf _type = fillType.None Then
                myBrush = Brushes.Transparent
            End If

            g.FillPath(myBrush, fillPath)
            If myBrush IsNot Brushes.Transparent Then myBrush.Dispose()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Like the path overload, but fColor replaces the stored first colour for this one call
    ''' without changing the stored setting.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal fillPath As GraphicsPath, ByVal fColor As Color)
        Try
            'calculate transparency
            Dim dAlpha As Integer = 255 - (_transparency * 255 \ 100)
            Dim colorWalls As Color = Color.FromArgb(dAlpha, fColor)
            Dim colorFloor As Color = Color.FromArgb(dAlpha, _color2)
            Dim myBrush As Brush = Brushes.Transparent
            Select Case _type
                Case fillType.Solid

                    myBrush = New SolidBrush(colorWalls)
                Case fillType.Gradient
                    Dim rect As RectangleF = fillPath.GetBounds()
                    myBrush = New LinearGradientBrush(rect, colorWalls, colorFloor, _gradientMode)
                Case fillType.Hatch
                    myBrush = New HatchBrush(_hatch, colorWalls, colorFloor)
                Case fillType.None
                    myBrush = Brushes.Transparent
            End Select

            g.FillPath(myBrush, fillPath)
            If myBrush IsNot Brushes.Transparent Then myBrush.Dispose()
        Catch ex As Exception
        End Try

    End Sub
End Class
End Namespace
