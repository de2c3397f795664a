' Holds a name, an ArcGIS point and a double position together as one mutable record, with each
' value read and written through its own property.
Namespace RasterTools
Friend Class NamedPoint
    ''' <summary>
    ''' Protected fields let derived classes change the values directly, without going through the
    ''' properties.
    ''' </summary>
    Protected _name As String
    Protected _point As ESRI.ArcGIS.Geometry.IPoint
    Protected _pos As Double
    ''' <summary>
    ''' Leaves the name and point as Nothing and the position as 0 until the properties are set.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Stores the arguments unchecked, keeping the same point object the caller passed.
    ''' </summary>
    Public Sub New(name As String, point As ESRI.ArcGIS.Geometry.IPoint, pos As Double)
        _name = name
        _point = point
        _pos = pos
    End Sub
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Point() As ESRI.ArcGIS.Geometry.IPoint
        Get
            Return _point
        End Get
        Set(ByVal value As ESRI.ArcGIS.Geometry.IPoint)
            _point = value
        End Set
    End Property
    Public Property Position() As Double
        Get
            Return _pos
        End Get
        Set(ByVal value As Double)
            _pos = value
        End Set
    End Property
End Class
End Namespace
