' Holds the drawing settings for one data field (kind, label, symbol, line type, two colours and a
' size) and keeps a 30×20 preview bitmap of how the field will be drawn. Each setter that affects
' appearance calls GetImage to rebuild the preview. pField and pLabel do not rebuild it, since
' GetImage does not read them. GetImage picks one of three drawings by comparing the type with
' strings from EmbeddedResources and draws a symbol, a line or a filled band with Symbol, BaseLine
' and Fill. Clone copies every setting and gives the copy its own bitmap.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports RasterTools

Namespace FenlaNia.ZalsaZo
Public Class graphDefinition
    Implements ICloneable

    ''' <summary>
    ''' Takes the symbol and line type from resource strings and the fill colour from
    ''' StyleParser.GetRandomColor, then builds the preview. Any exception is swallowed, leaving the
    ''' fields after the failing step unset.
    ''' </summary>
    Public Sub New(ByVal fieldName As String, ByVal graphType As String, ByVal sLabel As String)
        Try
            _field = fieldName
            _type = graphType
            _label = sLabel
            _symbol = EmbeddedResources.aex(70548)
            _lineType = EmbeddedResources.aex(70561)
            _color = StyleParser.GetRandomColor
            _color2 = Color.DarkBlue
            _size = 5
            _imageWidth = 30
            _imageHeight = 20
            _image = GetImage()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' fillColor and lineColor are packed 32-bit ARGB values read with Color.FromArgb(Integer); for
    ''' example &amp;HFF0000FF is opaque blue.
    ''' </summary>
    Public Sub New(ByVal fieldName As String, ByVal graphType As String, ByVal sLabel As String, ByVal symbol As String, ByVal lineType As String, ByVal fillColor As Integer, ByVal lineColor As Integer, ByVal size As Integer)
        Try
            _field = fieldName
            _type = graphType
            _label = sLabel
            _symbol = symbol
            _lineType = lineType
            _color = Color.FromArgb(fillColor)
            _color2 = Color.FromArgb(lineColor)
            _size = size
            _imageWidth = 30
            _imageHeight = 20
            _image = GetImage()
        Catch ex As Exception

        End Try
    End Sub

    Protected _field As String
    Protected _type As String
    Protected _label As String
    Protected _symbol As String
    Protected _lineType As String
    Protected _color As Color
    Protected _color2 As Color
    Protected _size As Integer
    Protected _image As Bitmap
    ''' <summary>
    ''' Both constructors fix the size at 30×20, so the preview centre is (15, 10).
    ''' </summary>
    Protected _imageWidth As Integer
    Protected _imageHeight As Integer

    Public Property pField() As String
        Get
            Return _field
        End Get
        Set(ByVal Value As String)
            _field = Value
        End Set
    End Property

    Public Property pType() As String
        Get
            Return _type
        End Get
        Set(ByVal Value As String)
            _type = Value
            _image = GetImage()
        End Set
    End Property

    Public Property pLabel() As String
        Get
            Return _label
        End Get
        Set(ByVal Value As String)
            _label = Value
        End Set
    End Property

    Public Property pSymbol() As String
        Get
            Return _symbol
        End Get
        Set(ByVal Value As String)
            _symbol = Value
            _image = GetImage()
        End Set
    End Property

    Public Property lineType() As String
        Get
            Return _lineType
        End Get
        Set(ByVal Value As String)
            _lineType = Value
            _image = GetImage()
        End Set
    End Property

    Public Property pColor() As Color
        Get
            Return _color
        End Get
        Set(ByVal Value As Color)
            _color = Value
            _image = GetImage()
        End Set
    End Property

    Public Property pColor2() As Color
        Get
            Return _color2
        End Get
        Set(ByVal Value As Color)
            _color2 = Value
            _image = GetImage()
        End Set
    End Property

    Public Property pSize() As Integer
        Get
            Return _size
        End Get
        Set(ByVal Value As Integer)
            _size = Value
            _image = GetImage()
        End Set
    End Property

    ''' <summary>
    ''' Assigning pImage replaces the preview without touching the settings, and any later
    ''' appearance setter overwrites it again.
    ''' </summary>
    Public Property pImage() As Bitmap
        Get
            Return _image
        End Get
        Set(ByVal Value As Bitmap)
            _image = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new bitmap on each call. A type matching none of the three resource strings gives a
    ''' fully transparent bitmap, and any exception gives Nothing.
    ''' </summary>
    Public Function GetImage() As Bitmap
        Try
            Dim image As New Bitmap(_imageWidth, _imageHeight)
            Using gr As Graphics = Graphics.FromImage(image)
            If _type = EmbeddedResources.aex(3047) Then
                'create default symbol
                Dim dSymbol As New Symbol(StyleParser.getSymbolType(_symbol), _color)
                dSymbol.Border.color = _color2
                dSymbol.Fill.pColor = _color
                dSymbol.Fill.pType = fillType.Solid
                dSymbol.Size = _size
                ' Centres the symbol in the bitmap: (30 \ 2, 20 \ 2) = (15, 10).
                dSymbol.Draw(gr, New Point(_imageWidth \ 2, _imageHeight \ 2))
            ElseIf _type = EmbeddedResources.aex(69256) Then
                'create default line
                Dim dLine As New BaseLine(_color, _size, True)
                dLine.style = StyleParser.getDashStyle(_lineType)
                Dim p1 As New PointF(0, _imageHeight \ 2)
                Dim p2 As New PointF(_imageWidth, _imageHeight \ 2)
                Dim pts(1) As PointF
                pts(0) = p1
                pts(1) = p2
                ' A size of 0 or less skips drawing and leaves a blank preview.
                If _size > 0 Then
                    dLine.Draw(gr, pts)
                End If
            ElseIf _type = EmbeddedResources.aex(69265) Then
                'create default fill
                Dim dFill As New Fill(_color)
                dFill.pType = fillType.Solid
                Dim dBorder As New BaseLine(_color2, 1, True)
                dBorder.style = Drawing2D.DashStyle.Solid
                ' Draws a band _size pixels tall, centred vertically: size 5 gives a top of (20 -
                ' 5) \ 2 = 7, so rect = (0, 7, 29, 5). The width is one less than the bitmap so
                ' the border's right edge falls inside it.
                Dim rect As RectangleF = New RectangleF(0, (_imageHeight - _size) \ 2, _imageWidth - 1, _size)
                dFill.Draw(gr, rect)
                dBorder.Draw(gr, rect)
            End If
            End Using
            Return image
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the copy through the three-argument constructor, then overwrites its settings with
    ''' this instance's. The preview that constructor made is disposed and replaced by a copy of
    ''' this bitmap, so the two definitions do not share one. Any exception, including this instance
    ''' having no image, returns Nothing.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Try
            Dim newDef = New graphDefinition(_field, _type, _label)
            newDef._symbol = _symbol
            newDef._lineType = _lineType
            newDef._color = _color
            newDef._color2 = _color2
            newDef._size = _size
            newDef._imageWidth = _imageWidth
            newDef._imageHeight = _imageHeight
            If newDef._image IsNot Nothing Then newDef._image.Dispose()
            newDef._image = _image.Clone
            Return newDef
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
End Namespace
