' Holds three strings for a layer being imported (name, type and status), set in the constructor
' and changeable through the properties, with no checks on any of them.
Namespace FenlaNia.ZalsaZo
Public Class importDef
    ''' <summary>
    ''' Values are stored as given; Nothing or empty strings are accepted.
    ''' </summary>
    Public Sub New(ByVal layerName As String, ByVal layerType As String, ByVal layerStatus As String)
        _name = layerName
        _type = layerType
        _status = layerStatus
    End Sub

    Protected _name As String
    Protected _type As String
    Protected _status As String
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

    Public Property pStatus() As String
        Get
            Return _status
        End Get
        Set(ByVal Value As String)
            _status = Value
        End Set
    End Property
End Class
End Namespace
