Namespace RasterTools
    ''' <summary>
    ''' Define simple point structure with two positions
    ''' </summary>
    Friend Class PositionedPoint
        Protected _X As Double
        Protected _Y As Double
        Protected _Pos1 As Double
        Protected _Pos2 As Double
        ''' <summary>
        ''' The parameterless constructor leaves all four values at 0.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' The arguments are taken in the order x, y, Pos1, Pos2, and each is stored unchanged.
        ''' </summary>
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal Pos1 As Double, ByVal Pos2 As Double)
            _X = x
            _Y = y
            _Pos1 = Pos1
            _Pos2 = Pos2
        End Sub
        Public Property X() As Double
            Get
                Return _X
            End Get
            Set(ByVal Value As Double)
                _X = Value
            End Set
        End Property
        Public Property Y() As Double
            Get
                Return _Y
            End Get
            Set(ByVal Value As Double)
                _Y = Value
            End Set
        End Property
        Public Property Position1() As Double
            Get
                Return _Pos1
            End Get
            Set(ByVal Value As Double)
                _Pos1 = Value
            End Set
        End Property
        Public Property Position2() As Double
            Get
                Return _Pos2
            End Get
            Set(ByVal Value As Double)
                _Pos2 = Value
            End Set
        End Property
    End Class
End Namespace
