' Holds a named profile: a list of profPoint items together with its type, source and the height
' and stationing ranges it spans. Every value is set from outside and the class does no
' computation. The ranges stay 0 and the point list stays Nothing until a caller assigns them.
Namespace FenlaNia.ZalsaZo
Public Class Profile
    Public Sub New(ByVal name As String)
        _name = name
    End Sub

    Protected _name As String
    Protected _type As String
    Protected _source As String
    ''' <summary>
    ''' Returned and replaced by reference, so a caller that edits the list returned by pointList
    ''' edits this profile's points.
    ''' </summary>
    Protected _pointList As List(Of profPoint)
    ''' <summary>
    ''' These four bounds are not derived from pointList; whoever fills the list must keep them in
    ''' step.
    ''' </summary>
    Protected _minHeight As Double
    Protected _maxHeight As Double
    Protected _minStationing As Double
    Protected _maxStationing As Double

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

    Public Property pointList() As List(Of profPoint)
        Get
            Return _pointList
        End Get
        Set(ByVal Value As List(Of profPoint))
            _pointList = Value
        End Set
    End Property

    Public Property MinHeight() As Double
        Get
            Return _minHeight
        End Get
        Set(ByVal value As Double)
            _minHeight = value
        End Set
    End Property

    Public Property MaxHeight() As Double
        Get
            Return _maxHeight
        End Get
        Set(ByVal value As Double)
            _maxHeight = value
        End Set
    End Property

    Public Property MinStationing() As Double
        Get
            Return _minStationing
        End Get
        Set(ByVal value As Double)
            _minStationing = value
        End Set
    End Property

    Public Property MaxStationing() As Double
        Get
            Return _maxStationing
        End Get
        Set(ByVal value As Double)
            _maxStationing = value
        End Set
    End Property
End Class
End Namespace
