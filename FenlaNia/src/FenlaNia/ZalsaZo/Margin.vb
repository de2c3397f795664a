' Holds four margins, one per side, as Single values. Each new instance copies the shared values
' in sDefault (10 on every side unless changed), so changing sDefault affects only margins created
' afterwards.
Namespace FenlaNia.ZalsaZo
Public Class Margin
        Public Sub New()
            _left = sDefault.Left
            _right = sDefault.Right
            _top = sDefault.Top
            _bottom = sDefault.Bottom
        End Sub

    Protected _bottom As Single
    Protected _left As Single
    Protected _right As Single
    Protected _top As Single

    ''' <summary>
    ''' Shared, writable fields: one set of defaults for the whole process, read by the constructor.
    ''' </summary>
    Public Class sDefault
        Public Shared Bottom As Single = 10.0F
        Public Shared Left As Single = 10.0F
        Public Shared Right As Single = 10.0F
        Public Shared Top As Single = 10.0F
    End Class

    ''' <summary>
    ''' Sets all four sides to one value; it is write-only, so sides are read back one at a time.
    ''' </summary>
    Public WriteOnly Property All() As Single
        Set(ByVal Value As Single)

            _bottom = Value
                _top = Value
                _left = Value
                _right = Value
        End Set
    End Property

    Public Property Bottom() As Single
        Get
            Return _bottom
        End Get
        Set(ByVal Value As Single)
            _bottom = Value
        End Set
    End Property

    Public Property Left() As Single
        Get
            Return _left
        End Get
        Set(ByVal Value As Single)
            _left = Value
        End Set
    End Property

    Public Property Right() As Single
        Get
            Return _right
        End Get
        Set(ByVal Value As Single)
            _right = Value
        End Set
    End Property

    Public Property Top() As Single
        Get
            Return _top
        End Get
        Set(ByVal Value As Single)
            _top = Value
        End Set
    End Property
End Class
End Namespace
