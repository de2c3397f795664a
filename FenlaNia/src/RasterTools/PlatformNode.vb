' Stores a platform identifier, a node type code and an angle, each exposed through a read-write
' property backed by a protected field.
Namespace RasterTools
Friend Class PlatformNode
    Protected PlatformKey As String
    Protected _nodeType As Short
    Protected AngleValue As Double

    ''' <summary>
    ''' Without arguments the identifier stays Nothing and the type and angle stay zero.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Values are stored unchecked, so Nothing or any angle is kept as given.
    ''' </summary>
    Public Sub New(ByVal plID As String, ByVal nodeType As Short, ByVal ang As Double)
        Me.PlatformKey = plID : Me._nodeType = nodeType : Me.AngleValue = ang
    End Sub

    Public Property PlatformId() As String
        Get
            Return PlatformKey
        End Get
        Set(ByVal Value As String)
            PlatformKey = Value
        End Set
    End Property

    Public Property NodeType() As Short
        Get
            Return _nodeType
        End Get
        Set(ByVal Value As Short)
            _nodeType = Value
        End Set
    End Property

    Public Property Angle() As Double
        Get
            Return AngleValue
        End Get
        Set(ByVal Value As Double)
            AngleValue = Value
        End Set
    End Property
End Class
End Namespace
