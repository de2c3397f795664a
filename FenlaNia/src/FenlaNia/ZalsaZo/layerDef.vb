' Holds a layer's name, type and legend bitmap, all set in the constructor and exposed as
' read/write properties.
Namespace FenlaNia.ZalsaZo
Public Class layerDef
    Public Sub New(ByVal layerName As String, ByVal layerType As String, ByVal legendImage As Bitmap)
        _name = layerName
        _type = layerType
        _image = legendImage
    End Sub

    Protected _name As String
    Protected _type As String
    Protected _image As Bitmap
    ''' <summary>
    ''' The 80×20 size is set here, but the constructor stores legendImage as given without resizing
    ''' it.
    ''' </summary>
    Protected _imageWidth As Integer = 80
    Protected _imageHeight As Integer = 20

    Public Property pName() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property pType() As String
        Get
            Return _type
        End Get
        Set(ByVal Value As String)
            _type = Value
        End Set
    End Property

    Public Property pImage() As Bitmap
        Get
            Return _image
        End Get
        Set(ByVal Value As Bitmap)
            _image = Value
        End Set
    End Property
End Class
End Namespace
