' Holds the geometry of one circular arc as nine separate Double values: start and end angles,
' start and end points, centre and radius. They are set together through the full constructor or
' one at a time through matching read/write properties, and nothing is computed from them or
' checked against them.
Namespace RasterTools
Friend Class ArcSegment
#Region " Variable declaration "
    ''' <summary>
    ''' Fields are Protected so derived classes can read and write them directly without the
    ''' properties, and no field is derived from another.
    ''' </summary>
    Protected _arcStartAngle As Double
    Protected _arcEndAngle As Double
    Protected _arcStartX As Double
    Protected _arcStartY As Double
    Protected _arcEndX As Double
    Protected _arcEndY As Double
    Protected _arcCenterX As Double
    Protected _arcCenterY As Double
    Protected _arcRadius As Double
#End Region
#Region " Constructor "
    ''' <summary>
    ''' Leaves every field at 0.0, the Double default, so each property must be set before the arc
    ''' describes anything.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal arcStartAngle As Double, ByVal arcEndAngle As Double, ByVal arcStartX As Double, ByVal arcStartY As Double, _
                    ByVal arcEndX As Double, ByVal arcEndY As Double, ByVal arcCenterX As Double, ByVal arcCenterY As Double, ByVal arcRadius As Double)
        ' Values are stored exactly as passed, with no range check or normalisation, so a radius
        ' of 5 is kept alongside a centre of (0,0) and a start point of (10,0).
        _arcStartAngle = arcStartAngle
        _arcEndAngle = arcEndAngle
        _arcStartX = arcStartX
        _arcStartY = arcStartY
        _arcEndX = arcEndX
        _arcEndY = arcEndY
        _arcCenterX = arcCenterX
        _arcCenterY = arcCenterY
        _arcRadius = arcRadius
    End Sub
#End Region
#Region " Properties "
    ''' <summary>
    ''' The unit of both angles is not fixed here; it is whatever the caller supplies.
    ''' </summary>
    Public Property ArcStartAngle() As Double
        Get
            Return _arcStartAngle
        End Get
        Set(ByVal Value As Double)
            _arcStartAngle = Value
        End Set
    End Property
    Public Property ArcEndAngle() As Double
        Get
            Return _arcEndAngle
        End Get
        Set(ByVal Value As Double)
            _arcEndAngle = Value
        End Set
    End Property
    Public Property ArcStartX() As Double
        Get
            Return _arcStartX
        End Get
        Set(ByVal Value As Double)
            _arcStartX = Value
        End Set
    End Property
    Public Property ArcStartY() As Double
        Get
            Return _arcStartY
        End Get
        Set(ByVal Value As Double)
            _arcStartY = Value
        End Set
    End Property
    Public Property ArcEndX() As Double
        Get
            Return _arcEndX
        End Get
        Set(ByVal Value As Double)
            _arcEndX = Value
        End Set
    End Property
    Public Property ArcEndY() As Double
        Get
            Return _arcEndY
        End Get
        Set(ByVal Value As Double)
            _arcEndY = Value
        End Set
    End Property
    Public Property ArcCenterX() As Double
        Get
            Return _arcCenterX
        End Get
        Set(ByVal Value As Double)
            _arcCenterX = Value
        End Set
    End Property
    Public Property ArcCenterY() As Double
        Get
            Return _arcCenterY
        End Get
        Set(ByVal Value As Double)
            _arcCenterY = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting the radius moves neither the endpoints nor the centre, so a caller changing one
    ''' value must update the related ones to keep the arc consistent.
    ''' </summary>
    Public Property ArcRadius() As Double
        Get
            Return _arcRadius
        End Get
        Set(ByVal Value As Double)
            _arcRadius = Value
        End Set
    End Property


#End Region

End Class
End Namespace
