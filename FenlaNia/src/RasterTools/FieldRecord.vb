' A plain data holder for one vertex. It stores three coordinates, a position value, an integer
' type code and a text, each in a protected field exposed through a read-write property with no
' checks or conversion.
Namespace RasterTools
Friend Class FieldRecord
    ''' <summary>
    ''' Protected, so derived classes can read and write these values directly, bypassing the
    ''' properties.
    ''' </summary>
    Protected ValueX As Double
    Protected ValueY As Double
    Protected ValueZ As Double
    Protected Offset As Double
    Protected TypeCode As Integer
    Protected Text As String

    ''' <summary>
    ''' Leaves every number at 0 and Text as Nothing until the properties are set.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Arguments map by role, not by name: Pos goes to Offset (Location), Typ to TypeCode (Kind),
    ''' and XY to Text (Caption).
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal Z As Double, ByVal Pos As Double, ByVal Typ As Integer, ByVal XY As String)
        ValueX = x
        ValueY = y
        ValueZ = Z
        TypeCode = Typ
        Offset = Pos
        Text = XY
    End Sub

    Public Property OriginX() As Double
        'X-Coord of Vertice
        Get
            Return ValueX
        End Get
        Set(ByVal value As Double)
            ValueX = value
        End Set
    End Property

    Public Property OriginY() As Double
        'Y-Coord of Vertice
        Get
            Return ValueY
        End Get
        Set(ByVal value As Double)
            ValueY = value
        End Set
    End Property

    Public Property OriginZ() As Double
        'Z-Coord of Vertice
        Get
            Return ValueZ
        End Get
        Set(ByVal value As Double)
            ValueZ = value
        End Set
    End Property

    Public Property Location() As Double
        'pos of Vertice
        Get
            Return Offset
        End Get
        Set(ByVal value As Double)
            Offset = value
        End Set
    End Property

    Public Property Kind() As Integer
        'Type of Vertice
        Get
            Return TypeCode
        End Get
        Set(ByVal value As Integer)
            TypeCode = value
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

End Class
End Namespace
