' Represents one road piece as an ArcGIS polyline plus string identifiers for its start and end
' nodes, all readable and replaceable through properties.
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Friend Class RoadSegment
    'Fields
    Protected _polyline As IPolyline
    Protected _fromNode As String
    Protected _toNode As String

    'Constructor
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Stores the arguments unchecked, so any of them may be Nothing.
    ''' </summary>
    Public Sub New(ByVal pl As IPolyline, ByVal startNode As String, ByVal endNode As String)
        Me._polyline = pl
        Me._fromNode = startNode
        Me._toNode = endNode
    End Sub

    'Propertys
    Public Property Polyline() As IPolyline
        Get
            Return Me._polyline
        End Get
        Set(ByVal value As IPolyline)
            Me._polyline = value
        End Set
    End Property

    ''' <summary>
    ''' The node properties are never compared with the polyline, so the caller must keep them
    ''' matching its ends.
    ''' </summary>
    Public Property FromNode() As String
        Get
            Return Me._fromNode
        End Get
        Set(ByVal value As String)
            Me._fromNode = value
        End Set
    End Property

    Public Property ToNode() As String
        Get
            Return Me._toNode
        End Get
        Set(ByVal value As String)
            Me._toNode = value
        End Set
    End Property
End Class

End Namespace
