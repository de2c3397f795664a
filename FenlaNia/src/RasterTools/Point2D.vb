Namespace RasterTools
    ''' <summary>
    ''' Define simple point structure
    ''' </summary>
    Friend Class Point2D
        Protected _X As Double
        Protected _Y As Double
        ''' <summary>
        ''' The parameterless constructor leaves X and Y at 0.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(ByVal x As Double, ByVal y As Double)
            _X = x
            _Y = y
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
    End Class
End Namespace
