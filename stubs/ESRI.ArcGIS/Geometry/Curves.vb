' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geometry vertex-list geometries (paths, rings, polylines, polygons, lines, arcs, multipoints, multipatches).
Imports ESRI.ArcGIS.esriSystem
Namespace ESRI.ArcGIS.Geometry
    ' Vertices kept as parts of points; polylines/polygons have many parts, paths/rings/lines one.
    Public MustInherit Class PointListBase : Inherits GeometryBase
        Implements IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve
        Friend Parts As New List(Of List(Of PointClass))

        Friend Overrides Function Vertices() As IEnumerable(Of PointClass)
            Return Parts.SelectMany(Function(p) p)
        End Function
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Not Parts.Any(Function(p) p.Count > 0)
            End Get
        End Property
        Public Overrides Function Clone() As IClone
            Dim c = CType(MemberwiseClone(), PointListBase)
            c.Parts = Parts.Select(Function(p) p.Select(Function(q) q.Copy()).ToList()).ToList()
            Return c
        End Function
        Friend Shared Function ToPointClass(p As IPoint) As PointClass
            Return New PointClass With {.X = p.X, .Y = p.Y, .Z = p.Z, .M = p.M}
        End Function
        Protected Function LastPart() As List(Of PointClass)
            If Parts.Count = 0 Then Parts.Add(New List(Of PointClass))
            Return Parts(Parts.Count - 1)
        End Function
        Private Function Locate(i As Integer, ByRef part As List(Of PointClass)) As Integer
            For Each part In Parts
                If i < part.Count Then Return i
                i -= part.Count
            Next
            Throw New ArgumentOutOfRangeException(NameOf(i))
        End Function
        Friend Iterator Function SegmentPairs() As IEnumerable(Of PointClass())
            For Each part In Parts
                For j = 0 To part.Count - 2
                    Yield {part(j), part(j + 1)}
                Next
            Next
        End Function
        Friend Shared Function Dist(a As PointClass, b As PointClass) As Double
            Return Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
        End Function

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return Parts.Sum(Function(p) p.Count)
            End Get
        End Property
        Public ReadOnly Property Point(i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Dim part As List(Of PointClass) = Nothing
                Dim j = Locate(i, part)
                Dim c = part(j).Copy()
                c.SpatialReference = SpatialReference
                Return c
            End Get
        End Property
        Public Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            LastPart().Add(ToPointClass(inPoint))
        End Sub
        Public Sub AddPointCollection(newPoints As IPointCollection) Implements IPointCollection.AddPointCollection
            For i = 0 To newPoints.PointCount - 1
                AddPoint(newPoints.Point(i))
            Next
        End Sub
        Public Sub RemovePoints(index As Integer, count As Integer) Implements IPointCollection.RemovePoints
            For k = 1 To count
                Dim part As List(Of PointClass) = Nothing
                Dim j = Locate(index, part)
                part.RemoveAt(j)
            Next
        End Sub

        Public ReadOnly Property SegmentCount As Integer Implements ISegmentCollection.SegmentCount
            Get
                Return Parts.Sum(Function(p) Math.Max(0, p.Count - 1))
            End Get
        End Property
        Public ReadOnly Property Segment(i As Integer) As ISegment Implements ISegmentCollection.Segment
            Get
                Dim s = SegmentPairs().ElementAt(i)
                Dim l As New LineClass With {.SpatialReference = SpatialReference}
                l.PutCoords(s(0).Copy(), s(1).Copy())
                Return l
            End Get
        End Property
        Public Sub AddSegment(inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements ISegmentCollection.AddSegment
            Dim pts = CType(inSegment, PointListBase).Vertices().ToList()
            If pts.Count = 0 Then Return
            Dim part = LastPart()
            Dim start = If(part.Count > 0 AndAlso part(part.Count - 1).X = pts(0).X AndAlso part(part.Count - 1).Y = pts(0).Y, 1, 0)
            For k = start To pts.Count - 1
                part.Add(pts(k).Copy())
            Next
        End Sub

        Public Overridable ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Parts.Count
            End Get
        End Property
        Public Overridable ReadOnly Property Geometry(index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Dim g As PointListBase = If(TypeOf Me Is PolygonClass, New RingClass, CType(New PathClass, PointListBase))
                g.Parts.Add(Parts(index))
                g.SpatialReference = SpatialReference : g.ZAware = ZAware : g.MAware = MAware
                Return g
            End Get
        End Property
        Public Overridable Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            Parts.AddRange(CType(inGeometry, PointListBase).Parts)
        End Sub
        Public Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            AddGeometry(newGeometries)
        End Sub

        Public Sub MultiplyZs(factor As Double) Implements IZCollection.MultiplyZs
            For Each p In Vertices()
                p.Z *= factor
            Next
        End Sub
        Public Sub OffsetZs(Offset As Double) Implements IZCollection.OffsetZs
            For Each p In Vertices()
                p.Z += Offset
            Next
        End Sub
        Public Sub SetConstantZ(Z As Double) Implements IZ.SetConstantZ
            For Each p In Vertices()
                p.Z = Z
            Next
        End Sub

        Public Overridable ReadOnly Property Length As Double Implements ICurve.Length
            Get
                Return SegmentPairs().Sum(Function(s) Dist(s(0), s(1)))
            End Get
        End Property
        Public Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Return If(IsEmpty, New PointClass, Point(0))
            End Get
            Set(value As IPoint)
                Dim part = If(Parts.Count > 0, Parts(0), LastPart())
                If part.Count = 0 Then part.Add(ToPointClass(value)) Else part(0) = ToPointClass(value)
            End Set
        End Property
        Public Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Return If(IsEmpty, New PointClass, Point(PointCount - 1))
            End Get
            Set(value As IPoint)
                Dim part = LastPart()
                If part.Count < 2 Then part.Add(ToPointClass(value)) Else part(part.Count - 1) = ToPointClass(value)
            End Set
        End Property
        Public Sub QueryPoint(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, outPoint As IPoint) Implements ICurve.QueryPoint
            Dim d = If(asRatio, distanceAlongCurve * Length, distanceAlongCurve)
            Dim last As PointClass = Nothing
            For Each s In SegmentPairs()
                Dim len = Dist(s(0), s(1))
                last = s(1)
                If d <= len Then
                    Dim t = If(len > 0, Math.Max(0, d) / len, 0)
                    outPoint.PutCoords(s(0).X + t * (s(1).X - s(0).X), s(0).Y + t * (s(1).Y - s(0).Y))
                    outPoint.Z = s(0).Z + t * (s(1).Z - s(0).Z)
                    outPoint.SpatialReference = SpatialReference
                    Return
                End If
                d -= len
            Next
            If last IsNot Nothing Then outPoint.PutCoords(last.X, last.Y) : outPoint.Z = last.Z : outPoint.SpatialReference = SpatialReference
        End Sub
        Public Sub QueryPointAndDistance(extension As esriSegmentExtension, inPoint As IPoint, asRatio As Boolean, outPoint As IPoint, ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean) Implements ICurve.QueryPointAndDistance
            Dim best = Double.MaxValue, along = 0.0, walked = 0.0
            For Each s In SegmentPairs()
                Dim dx = s(1).X - s(0).X, dy = s(1).Y - s(0).Y, len2 = dx * dx + dy * dy
                Dim t = If(len2 > 0, Math.Max(0, Math.Min(1, ((inPoint.X - s(0).X) * dx + (inPoint.Y - s(0).Y) * dy) / len2)), 0)
                Dim px = s(0).X + t * dx, py = s(0).Y + t * dy
                Dim d = Math.Sqrt((inPoint.X - px) ^ 2 + (inPoint.Y - py) ^ 2)
                If d < best Then
                    best = d : along = walked + t * Math.Sqrt(len2)
                    If outPoint IsNot Nothing Then outPoint.PutCoords(px, py) : outPoint.Z = s(0).Z + t * (s(1).Z - s(0).Z)
                    bRightSide = dx * (inPoint.Y - s(0).Y) - dy * (inPoint.X - s(0).X) < 0
                End If
                walked += Math.Sqrt(len2)
            Next
            If outPoint IsNot Nothing Then outPoint.SpatialReference = SpatialReference
            distanceFromCurve = best
            distanceAlongCurve = If(asRatio AndAlso walked > 0, along / walked, along)
        End Sub
        Public Sub ReverseOrientation() Implements ICurve.ReverseOrientation
            For Each p In Parts
                p.Reverse()
            Next
        End Sub
        Protected Sub DensifyParts(maxSegmentLength As Double)
            If maxSegmentLength <= 0 Then Return
            For Each part In Parts
                Dim res As New List(Of PointClass)
                For j = 0 To part.Count - 1
                    If j > 0 Then
                        Dim a = part(j - 1), b = part(j)
                        Dim n = CInt(Math.Ceiling(Dist(a, b) / maxSegmentLength))
                        For k = 1 To n - 1
                            Dim t = k / n
                            res.Add(New PointClass With {.X = a.X + t * (b.X - a.X), .Y = a.Y + t * (b.Y - a.Y), .Z = a.Z + t * (b.Z - a.Z), .M = a.M + t * (b.M - a.M)})
                        Next
                    End If
                    res.Add(part(j))
                Next
                part.Clear() : part.AddRange(res)
            Next
        End Sub
        ' Twice the signed area of a part (negative = clockwise, i.e. an exterior ring).
        Friend Shared Function SignedArea(part As List(Of PointClass)) As Double
            Dim a = 0.0
            For j = 0 To part.Count - 1
                Dim p = part(j), q = part((j + 1) Mod part.Count)
                a += p.X * q.Y - q.X * p.Y
            Next
            Return a / 2
        End Function
        Friend Shared Function Inside(x As Double, y As Double, ring As List(Of PointClass)) As Boolean
            Dim c = False
            For j = 0 To ring.Count - 1
                Dim a = ring(j), b = ring((j + 1) Mod ring.Count)
                If (a.Y > y) <> (b.Y > y) AndAlso x < (b.X - a.X) * (y - a.Y) / (b.Y - a.Y) + a.X Then c = Not c
            Next
            Return c
        End Function
    End Class

    Public MustInherit Class PolycurveBase : Inherits PointListBase : Implements IPolycurve2
        Public Sub Densify(maxSegmentLength As Double, maxDeviation As Double) Implements IPolycurve.Densify
            DensifyParts(maxSegmentLength)
        End Sub
        ' All segments here are straight, so only the length limit applies.
        Public Sub DensifyByAngle(maxSegmentLength As Double, maxAngle As Double) Implements IPolycurve2.DensifyByAngle
            DensifyParts(maxSegmentLength)
        End Sub
    End Class

    Public Class PolylineClass : Inherits PolycurveBase : Implements IPolyline, Polyline
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(PolylineClass))> Public Interface Polyline : Inherits IPolyline, IPolycurve2, IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    Public Class PolygonClass : Inherits PolycurveBase : Implements IPolygon4, IArea, Polygon
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property
        Private Function Ring(part As List(Of PointClass)) As RingClass
            Dim r As New RingClass With {.SpatialReference = SpatialReference, .ZAware = ZAware}
            r.Parts.Add(part)
            Return r
        End Function
        Public Sub Close() Implements IPolygon.Close
            For Each p In Parts
                RingClass.CloseRing(p)
            Next
        End Sub
        Private Function Exteriors() As IEnumerable(Of List(Of PointClass))
            Return Parts.Where(Function(p) SignedArea(p) < 0)
        End Function
        Private Function Interiors(exteriorRing As IRing) As IEnumerable(Of List(Of PointClass))
            Dim ext = CType(exteriorRing, PointListBase).Parts(0)
            Return Parts.Where(Function(p) SignedArea(p) > 0 AndAlso p.Count > 0 AndAlso Inside(p(0).X, p(0).Y, ext))
        End Function
        Public ReadOnly Property ExteriorRingCount As Integer Implements IPolygon.ExteriorRingCount
            Get
                Return Exteriors().Count()
            End Get
        End Property
        Public ReadOnly Property InteriorRingCount(exteriorRing As IRing) As Integer Implements IPolygon.InteriorRingCount
            Get
                Return Interiors(exteriorRing).Count()
            End Get
        End Property
        ' Only the first ring can be handed back through the single by-reference slot.
        Public Sub QueryExteriorRingsEx(numRingsRequested As Integer, ByRef exteriorRings As IRing) Implements IPolygon2.QueryExteriorRingsEx
            exteriorRings = Exteriors().Select(Function(p) Ring(p)).FirstOrDefault()
        End Sub
        Public Sub QueryInteriorRingsEx(exteriorRing As IRing, numRingsRequested As Integer, ByRef interiorRings As IRing) Implements IPolygon2.QueryInteriorRingsEx
            interiorRings = Interiors(exteriorRing).Select(Function(p) Ring(p)).FirstOrDefault()
        End Sub
        Public ReadOnly Property ExteriorRingBag As IGeometryBag Implements IPolygon4.ExteriorRingBag
            Get
                Dim b As New GeometryBagClass With {.SpatialReference = SpatialReference}
                b.Items.AddRange(Exteriors().Select(Function(p) CType(Ring(p), IGeometry)))
                Return b
            End Get
        End Property
        Public ReadOnly Property InteriorRingBag(exteriorRing As IRing) As IGeometryBag Implements IPolygon4.InteriorRingBag
            Get
                Dim b As New GeometryBagClass With {.SpatialReference = SpatialReference}
                b.Items.AddRange(Interiors(exteriorRing).Select(Function(p) CType(Ring(p), IGeometry)))
                Return b
            End Get
        End Property
        ' Closes the rings and orients them: clockwise outside, counter-clockwise for holes.
        Public Sub SimplifyEx(allowNonPlanarRings As Boolean, allowSliverRings As Boolean, unused As Boolean) Implements IPolygon4.SimplifyEx
            Parts.RemoveAll(Function(p) p.Count < 3)
            For Each p In Parts
                RingClass.CloseRing(p)
            Next
            For Each p In Parts
                Dim depth = Parts.Where(Function(o) o IsNot p AndAlso Inside(p(0).X, p(0).Y, o)).Count()
                If (depth Mod 2 = 0) = (SignedArea(p) > 0) Then p.Reverse()
            Next
        End Sub
        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return -Parts.Sum(Function(p) SignedArea(p))
            End Get
        End Property
        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return CType(NtsBridge.FromNts(NtsBridge.ToNts(Me).Centroid, SpatialReference), IPoint)
            End Get
        End Property
        Public ReadOnly Property LabelPoint As IPoint Implements IArea.LabelPoint
            Get
                Return CType(NtsBridge.FromNts(NtsBridge.ToNts(Me).InteriorPoint, SpatialReference), IPoint)
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(PolygonClass))> Public Interface Polygon : Inherits IPolygon4, IArea, IPolycurve2, IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    Public Class PathClass : Inherits PointListBase : Implements IPath, Path
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPath
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(PathClass))> Public Interface Path : Inherits IPath, IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    Public Class RingClass : Inherits PointListBase : Implements IRing, IArea, Ring
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryRing
            End Get
        End Property
        Public ReadOnly Property IsExterior As Boolean Implements IRing.IsExterior
            Get
                Return SignedArea(LastPart()) < 0
            End Get
        End Property
        Public Sub Close() Implements IRing.Close
            CloseRing(LastPart())
        End Sub
        Friend Shared Sub CloseRing(p As List(Of PointClass))
            If p.Count > 0 AndAlso (p(0).X <> p(p.Count - 1).X OrElse p(0).Y <> p(p.Count - 1).Y) Then p.Add(p(0).Copy())
        End Sub
        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return -SignedArea(LastPart())
            End Get
        End Property
        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return CType(NtsBridge.FromNts(NtsBridge.ToNts(Me).Centroid, SpatialReference), IPoint)
            End Get
        End Property
        Public ReadOnly Property LabelPoint As IPoint Implements IArea.LabelPoint
            Get
                Return CType(NtsBridge.FromNts(NtsBridge.ToNts(Me).InteriorPoint, SpatialReference), IPoint)
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(RingClass))> Public Interface Ring : Inherits IRing, IArea, IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    Public Class MultipointClass : Inherits PointListBase : Implements IMultipoint, Multipoint
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryMultipoint
            End Get
        End Property
        Public Overrides ReadOnly Property GeometryCount As Integer
            Get
                Return PointCount
            End Get
        End Property
        Public Overrides ReadOnly Property Geometry(index As Integer) As IGeometry
            Get
                Return Point(index)
            End Get
        End Property
        Public Overrides Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
            AddPoint(CType(inGeometry, IPoint))
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(MultipointClass))> Public Interface Multipoint : Inherits IMultipoint, IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    Public Class TriangleStripClass : Inherits PointListBase : Implements TriangleStrip
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryTriangleStrip
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(TriangleStripClass))> Public Interface TriangleStrip : Inherits IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    ' Parts are triangle strips or rings; the kind of each part is kept beside it.
    Public Class MultiPatchClass : Inherits PointListBase : Implements IMultiPatch2, MultiPatch
        Friend PartKinds As New List(Of esriGeometryType)
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryMultiPatch
            End Get
        End Property
        Public Overrides Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
            For Each p In CType(inGeometry, PointListBase).Parts
                Parts.Add(p) : PartKinds.Add(inGeometry.GeometryType)
            Next
        End Sub
        Public Overrides ReadOnly Property Geometry(index As Integer) As IGeometry
            Get
                Dim g As PointListBase = If(PartKinds(index) = esriGeometryType.esriGeometryTriangleStrip, New TriangleStripClass, CType(New RingClass, PointListBase))
                g.Parts.Add(Parts(index))
                g.SpatialReference = SpatialReference : g.ZAware = ZAware
                Return g
            End Get
        End Property
        Public Overrides Function Clone() As IClone
            Dim c = CType(MyBase.Clone(), MultiPatchClass)
            c.PartKinds = New List(Of esriGeometryType)(PartKinds)
            Return c
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(MultiPatchClass))> Public Interface MultiPatch : Inherits IMultiPatch2, IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    Public Class LineClass : Inherits PointListBase : Implements ILine, Line
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryLine
            End Get
        End Property
        Public Sub PutCoords(from As IPoint, [to] As IPoint) Implements ILine.PutCoords
            Parts.Clear()
            Parts.Add(New List(Of PointClass) From {ToPointClass(from), ToPointClass([to])})
        End Sub
        Public ReadOnly Property Angle As Double Implements ILine.Angle
            Get
                Return Math.Atan2(ToPoint.Y - FromPoint.Y, ToPoint.X - FromPoint.X)
            End Get
        End Property
        ' Setting the length moves the end point along the line's direction.
        Public Property LineLength As Double Implements ILine.Length
            Get
                Return Length
            End Get
            Set(value As Double)
                Dim a = Parts(0)(0), b = Parts(0)(1), f = value / Length
                b.X = a.X + (b.X - a.X) * f : b.Y = a.Y + (b.Y - a.Y) * f
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(LineClass))> Public Interface Line : Inherits ILine, IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    Public Class CircularArcClass : Inherits PointListBase : Implements ICircularArc, IConstructCircularArc, CircularArc
        Private m_radius As Double, m_ccw As Boolean, m_angle As Double
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryCircularArc
            End Get
        End Property
        ' The circle is kept as its vertices (72 chords) so it can be added to rings and paths.
        Public Sub ConstructCircle(centerPoint As IPoint, Radius As Double, IsCounterClockwise As Boolean) Implements IConstructCircularArc.ConstructCircle
            m_radius = Radius : m_ccw = IsCounterClockwise : m_angle = 2 * Math.PI
            Dim part As New List(Of PointClass)
            For k = 0 To 72
                Dim a = If(IsCounterClockwise, 1, -1) * k * 2 * Math.PI / 72
                part.Add(New PointClass With {.X = centerPoint.X + Radius * Math.Cos(a), .Y = centerPoint.Y + Radius * Math.Sin(a), .Z = centerPoint.Z})
            Next
            Parts.Clear() : Parts.Add(part)
            SpatialReference = centerPoint.SpatialReference
        End Sub
        Public ReadOnly Property CentralAngle As Double Implements ICircularArc.CentralAngle
            Get
                Return m_angle
            End Get
        End Property
        Public ReadOnly Property Radius As Double Implements ICircularArc.Radius
            Get
                Return m_radius
            End Get
        End Property
        Public ReadOnly Property IsCounterClockwise As Boolean Implements ICircularArc.IsCounterClockwise
            Get
                Return m_ccw
            End Get
        End Property
        Public Overrides ReadOnly Property Length As Double
            Get
                Return m_angle * m_radius
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(CircularArcClass))> Public Interface CircularArc : Inherits ICircularArc, IConstructCircularArc, IPointCollection4, ISegmentCollection, IGeometryCollection, IZCollection, IZ, ICurve, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    Public Class GeometryBagClass : Inherits GeometryBase : Implements IGeometryBag, IGeometryCollection, GeometryBag
        Friend Items As New List(Of IGeometry)
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryBag
            End Get
        End Property
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Items.Count = 0
            End Get
        End Property
        Friend Overrides Function Vertices() As IEnumerable(Of PointClass)
            Return Items.SelectMany(Function(g) CType(g, GeometryBase).Vertices())
        End Function
        Public Overrides Function Clone() As IClone
            Dim c = CType(MemberwiseClone(), GeometryBagClass)
            c.Items = Items.Select(Function(g) CType(CType(g, IClone).Clone(), IGeometry)).ToList()
            Return c
        End Function
        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Items.Count
            End Get
        End Property
        Public ReadOnly Property Geometry(index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return Items(index)
            End Get
        End Property
        Public Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            Items.Add(inGeometry)
        End Sub
        Public Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            Items.Add(newGeometries)
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(GeometryBagClass))> Public Interface GeometryBag : Inherits IGeometryBag, IGeometryCollection, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface
End Namespace
