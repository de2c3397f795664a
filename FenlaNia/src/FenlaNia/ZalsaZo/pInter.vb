' Holds a named collection of sInter items along with string settings for type, source, surface
' and name field. The class only stores these values and does no work on them.
Namespace FenlaNia.ZalsaZo
Public Class pInter
    ''' <summary>
    ''' Only the name is set here; every other field starts as Nothing.
    ''' </summary>
    Public Sub New(ByVal name As String)
        _name = name
    End Sub

    Protected _name As String
    Protected _type As String
    Protected _source As String
    Protected _surface As String
    Protected _nameField As String
    ''' <summary>
    ''' Nothing until assigned; the property hands out and accepts the list by reference, so edits
    ''' made through either side are shared.
    ''' </summary>
    Protected _pointList As List(Of sInter)

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal Value As String)
            _type = Value
        End Set
    End Property

    Public Property Source() As String
        Get
            Return _source
        End Get
        Set(ByVal Value As String)
            _source = Value
        End Set
    End Property

    Public Property Surface() As String
        Get
            Return _surface
        End Get
        Set(ByVal Value As String)
            _surface = Value
        End Set
    End Property

    Public Property NameField() As String
        Get
            Return _nameField
        End Get
        Set(ByVal Value As String)
            _nameField = Value
        End Set
    End Property

    Public Property pointList() As List(Of sInter)
        Get
            Return _pointList
        End Get
        Set(ByVal Value As List(Of sInter))
            _pointList = Value
        End Set
    End Property
End Class
End Namespace
