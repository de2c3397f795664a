' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geometry spatial references, read from their WKT text.
Imports ESRI.ArcGIS.esriSystem
Namespace ESRI.ArcGIS.Geometry
    ' One WKT node: KEYWORD["value", ..., CHILD[...]].
    Friend Class WktNode
        Public Keyword As String = "", Values As New List(Of String), Children As New List(Of WktNode)
        Public Shared Function Parse(wkt As String) As WktNode
            Dim pos = 0
            Return If(String.IsNullOrWhiteSpace(wkt), New WktNode, ParseNode(wkt, pos))
        End Function
        Private Shared Function ParseNode(s As String, ByRef pos As Integer) As WktNode
            Dim n As New WktNode
            Dim start = pos
            While pos < s.Length AndAlso s(pos) <> "["c AndAlso s(pos) <> "("c
                pos += 1
            End While
            n.Keyword = s.Substring(start, pos - start).Trim().ToUpperInvariant()
            pos += 1
            Do While pos < s.Length
                Dim c = s(pos)
                If c = "]"c OrElse c = ")"c Then
                    pos += 1 : Exit Do
                ElseIf c = ","c OrElse Char.IsWhiteSpace(c) Then
                    pos += 1
                ElseIf c = """"c Then
                    Dim e = s.IndexOf(""""c, pos + 1)
                    n.Values.Add(s.Substring(pos + 1, e - pos - 1)) : pos = e + 1
                Else
                    Dim e = pos
                    While e < s.Length AndAlso Not ",[]()".Contains(s(e))
                        e += 1
                    End While
                    If e < s.Length AndAlso (s(e) = "["c OrElse s(e) = "("c) Then
                        n.Children.Add(ParseNode(s, pos))
                    Else
                        n.Values.Add(s.Substring(pos, e - pos).Trim()) : pos = e
                    End If
                End If
            Loop
            Return n
        End Function
        Public Function Child(keyword As String) As WktNode
            Return Children.FirstOrDefault(Function(c) c.Keyword = keyword)
        End Function
        Public ReadOnly Property Name As String
            Get
                Return If(Values.Count > 0, Values(0), String.Empty)
            End Get
        End Property
        Public ReadOnly Property Number As Double
            Get
                Return If(Values.Count > 1, Double.Parse(Values(1), Globalization.CultureInfo.InvariantCulture), 0)
            End Get
        End Property
        Public ReadOnly Property Code As Integer
            Get
                Dim a = Child("AUTHORITY")
                Dim v As Integer
                Return If(a IsNot Nothing AndAlso a.Values.Count > 1 AndAlso Integer.TryParse(a.Values(1), v), v, 0)
            End Get
        End Property
        Public Overrides Function ToString() As String
            Dim items = Values.Select(Function(v) If(Double.TryParse(v, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing), v, """" & v & """")).Concat(Children.Select(Function(c) c.ToString()))
            Return Keyword & "[" & String.Join(",", items) & "]"
        End Function
    End Class

    Public MustInherit Class SpatialReferenceBase : Implements ISpatialReference2, IClone
        Friend ReadOnly Wkt As String
        Friend ReadOnly Root As WktNode
        Friend ZMin As Double = Double.NaN, ZMax As Double = Double.NaN
        Protected Sub New(wkt As String)
            Me.Wkt = If(wkt, String.Empty)
            Root = WktNode.Parse(Me.Wkt)
        End Sub
        Friend Shared Function FromWkt(wkt As String) As ISpatialReference
            Dim root = WktNode.Parse(wkt)
            Select Case root.Keyword
                Case "PROJCS" : Return New ProjectedCoordinateSystemClass(wkt)
                Case "GEOGCS" : Return New GeographicCoordinateSystemClass(wkt)
            End Select
            Return New UnknownCoordinateSystemClass
        End Function
        Friend Shared Function SameAs(a As ISpatialReference, b As ISpatialReference) As Boolean
            Dim x = TryCast(a, SpatialReferenceBase), y = TryCast(b, SpatialReferenceBase)
            Return x Is Nothing OrElse y Is Nothing OrElse TypeOf x Is UnknownCoordinateSystemClass OrElse TypeOf y Is UnknownCoordinateSystemClass OrElse x.Wkt = y.Wkt
        End Function
        Public Overridable ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return Root.Name
            End Get
        End Property
        Public ReadOnly Property FactoryCode As Integer Implements ISpatialReference.FactoryCode
            Get
                Return Root.Code
            End Get
        End Property
        Public Sub SetZDomain(inZMin As Double, inZMax As Double) Implements ISpatialReference.SetZDomain
            ZMin = inZMin : ZMax = inZMax
        End Sub
        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
    End Class

    Public Class ProjectedCoordinateSystemClass : Inherits SpatialReferenceBase : Implements IProjectedCoordinateSystem
        Public Sub New(wkt As String)
            MyBase.New(wkt)
        End Sub
        Public ReadOnly Property CoordinateUnit As ILinearUnit Implements IProjectedCoordinateSystem.CoordinateUnit
            Get
                Return New LinearUnitClass(Root.Child("UNIT"))
            End Get
        End Property
        Public ReadOnly Property GeographicCoordinateSystem As IGeographicCoordinateSystem Implements IProjectedCoordinateSystem.GeographicCoordinateSystem
            Get
                Return New GeographicCoordinateSystemClass(Root.Child("GEOGCS")?.ToString())
            End Get
        End Property
        Public ReadOnly Property Projection As IProjection Implements IProjectedCoordinateSystem.Projection
            Get
                Return New ProjectionClass(Root.Child("PROJECTION"))
            End Get
        End Property
    End Class
    Public Class GeographicCoordinateSystemClass : Inherits SpatialReferenceBase : Implements IGeographicCoordinateSystem2
        Public Sub New(wkt As String)
            MyBase.New(wkt)
        End Sub
        Public ReadOnly Property CoordinateUnit As IAngularUnit Implements IGeographicCoordinateSystem.CoordinateUnit
            Get
                Return New LinearUnitClass(Root.Child("UNIT"))
            End Get
        End Property
        Public ReadOnly Property Datum As IDatum Implements IGeographicCoordinateSystem.Datum
            Get
                Return New DatumClass(Root.Child("DATUM"))
            End Get
        End Property
        Public ReadOnly Property PrimeMeridian As IPrimeMeridian Implements IGeographicCoordinateSystem2.PrimeMeridian
            Get
                Return New DatumClass(Root.Child("PRIMEM"))
            End Get
        End Property
    End Class
    Public Class UnknownCoordinateSystemClass : Inherits SpatialReferenceBase : Implements IUnknownCoordinateSystem, UnknownCoordinateSystem
        Public Sub New()
            MyBase.New(String.Empty)
        End Sub
        Public Overrides ReadOnly Property Name As String
            Get
                Return "Unknown"
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(UnknownCoordinateSystemClass))> Public Interface UnknownCoordinateSystem : Inherits IUnknownCoordinateSystem, ISpatialReference2, IClone : End Interface

    ' A UNIT node: linear units carry meters per unit, angular units radians per unit.
    Public Class LinearUnitClass : Implements ILinearUnit, IAngularUnit
        Private ReadOnly m_node As WktNode
        Friend Sub New(node As WktNode)
            m_node = If(node, New WktNode)
        End Sub
        Public ReadOnly Property Name As String Implements IUnit.Name
            Get
                Return m_node.Name
            End Get
        End Property
        Public ReadOnly Property FactoryCode As Integer Implements IUnit.FactoryCode
            Get
                Return m_node.Code
            End Get
        End Property
        Public ReadOnly Property MetersPerUnit As Double Implements ILinearUnit.MetersPerUnit
            Get
                Return m_node.Number
            End Get
        End Property
    End Class
    ' DATUM and PRIMEM nodes.
    Public Class DatumClass : Implements IDatum, IPrimeMeridian
        Private ReadOnly m_node As WktNode
        Friend Sub New(node As WktNode)
            m_node = If(node, New WktNode)
        End Sub
        Public ReadOnly Property Name As String Implements IDatum.Name
            Get
                Return m_node.Name
            End Get
        End Property
        Public ReadOnly Property FactoryCode As Integer Implements IDatum.FactoryCode
            Get
                Return m_node.Code
            End Get
        End Property
        Public ReadOnly Property Longitude As Double Implements IPrimeMeridian.Longitude
            Get
                Return m_node.Number
            End Get
        End Property
    End Class
    Public Class ProjectionClass : Implements IProjection
        Private ReadOnly m_node As WktNode
        Friend Sub New(node As WktNode)
            m_node = If(node, New WktNode)
        End Sub
        Public ReadOnly Property Name As String Implements IProjection.Name
            Get
                Return m_node.Name
            End Get
        End Property
        Public ReadOnly Property FactoryCode As Integer Implements IProjection.FactoryCode
            Get
                Return m_node.Code
            End Get
        End Property
    End Class

    ' Moving a geometry between two different coordinate systems.
    Friend Module GeometryProjector
        Public Sub Project(g As GeometryBase, target As ISpatialReference)
            If target Is Nothing Then Return
            If Not SpatialReferenceBase.SameAs(g.SpatialReference, target) Then Transform(g, target)
            g.SpatialReference = target
        End Sub
        ' Through GDAL's coordinate transformation (x/y order as in GIS data); an envelope becomes the box of its
        ' transformed outline.
        Private Sub Transform(g As GeometryBase, target As ISpatialReference)
            Dim src = TryCast(g.SpatialReference, SpatialReferenceBase), dst = TryCast(target, SpatialReferenceBase)
            If src Is Nothing OrElse dst Is Nothing Then Throw New ArgumentException("IGeometry.Project: not a stand-in spatial reference")
            If g.IsEmpty Then Return
            Dim env = TryCast(g, EnvelopeClass)
            Dim pts As List(Of PointClass)
            If env Is Nothing Then
                pts = g.Vertices().ToList()
            Else
                pts = New List(Of PointClass)
                For i = 0 To 8
                    Dim t = i / 8
                    pts.Add(New PointClass With {.X = env.XMin + t * env.Width, .Y = env.YMin})
                    pts.Add(New PointClass With {.X = env.XMin + t * env.Width, .Y = env.YMax})
                    pts.Add(New PointClass With {.X = env.XMin, .Y = env.YMin + t * env.Height})
                    pts.Add(New PointClass With {.X = env.XMax, .Y = env.YMin + t * env.Height})
                Next
            End If
            If pts.Count = 0 Then Return
            Dim x = pts.Select(Function(p) p.X).ToArray(), y = pts.Select(Function(p) p.Y).ToArray()
            Using s As New OSGeo.OSR.SpatialReference(src.Wkt), d As New OSGeo.OSR.SpatialReference(dst.Wkt)
                s.SetAxisMappingStrategy(OSGeo.OSR.AxisMappingStrategy.OAMS_TRADITIONAL_GIS_ORDER)
                d.SetAxisMappingStrategy(OSGeo.OSR.AxisMappingStrategy.OAMS_TRADITIONAL_GIS_ORDER)
                Using ct As New OSGeo.OSR.CoordinateTransformation(s, d)
                    ct.TransformPoints(pts.Count, x, y, Nothing)
                End Using
            End Using
            If env IsNot Nothing Then
                env.PutCoords(x.Min(), y.Min(), x.Max(), y.Max())
            Else
                For i = 0 To pts.Count - 1
                    pts(i).X = x(i) : pts(i).Y = y(i)
                Next
            End If
        End Sub
    End Module
End Namespace
