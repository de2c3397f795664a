' Holds two Point2D values as a mutable pair, with fields that subclasses can reach directly and
' properties that read or replace each one.
Namespace RasterTools
Friend Class ValuePair
    '###############################################
    Protected FirstValue As Point2D           'Region Public Function Set and Get first Point
    Public Property First() As Point2D
        Get
            Return FirstValue
        End Get
        Set(ByVal Value As Point2D)
            FirstValue = Value
        End Set
    End Property

    '###############################################
    Protected SecondValue As Point2D           'Region Public Function Set and Get Second Point
    Public Property Second() As Point2D
        Get
            Return SecondValue
        End Get
        Set(ByVal Value As Point2D)
            SecondValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves both fields at Point2D's default value until First and Second are assigned.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Argument order matters, because p1 becomes First and p2 becomes Second.
    ''' </summary>
    Public Sub New(ByVal p1 As Point2D, ByVal p2 As Point2D)
        FirstValue = p1
        SecondValue = p2
    End Sub
End Class
End Namespace
