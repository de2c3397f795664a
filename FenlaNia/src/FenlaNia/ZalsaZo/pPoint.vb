' Holds a named set of sPoint items together with settings for type, source, surface, name field,
' buffer, elevation type, a stacked flag and a list of graphDefinition entries. It also stores the
' height and stationing bounds of the points. The class only stores values: nothing here fills the
' lists or computes the bounds, so a caller must set them before they are read.
Namespace FenlaNia.ZalsaZo
Public Class pPoint
    ''' <summary>
    ''' Only the name is set here; strings and lists start as Nothing, numbers at 0 and bStacked at
    ''' False.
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
    ''' A Single, unlike the Double bounds below; defaults to 0.
    ''' </summary>
    Protected _buffer As Single
    Protected _elevationType As String
    Protected _bStacked As Boolean
    ''' <summary>
    ''' Each graphDefinition carries its own preview bitmap. The list is held by reference, so
    ''' adding or removing entries through the property changes this object directly.
    ''' </summary>
    Protected _definitionList As List(Of graphDefinition)
    Protected _pointList As List(Of sPoint)
    ''' <summary>
    ''' Not derived from pointList; they stay 0 until set, so a caller that changes the points must
    ''' update them too.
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

    Public Property Surface() As String
        Get
            Return _surface
        End Get
        Set(ByVal Value As String)
            _surface = Value
        End Set
    End Property

    Public Property Buffer() As Single
        Get
            Return _buffer
        End Get
        Set(ByVal Value As Single)
            _buffer = Value
        End Set
    End Property

    Public Property definitionList() As List(Of graphDefinition)
        Get
            Return _definitionList
        End Get
        Set(ByVal Value As List(Of graphDefinition))
            _definitionList = Value
        End Set
    End Property

    Public Property elevationType() As String
        Get
            Return _elevationType
        End Get
        Set(ByVal Value As String)
            _elevationType = Value
        End Set
    End Property

    ''' <summary>
    ''' A Boolean flag, False unless set; this class stores it but does not act on it.
    ''' </summary>
    Public Property bStacked() As Boolean
        Get
            Return _bStacked
        End Get
        Set(ByVal Value As Boolean)
            _bStacked = Value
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

    Public Property pointList() As List(Of sPoint)
        Get
            Return _pointList
        End Get
        Set(ByVal Value As List(Of sPoint))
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
