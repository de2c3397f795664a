' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geometry coclasses (points, envelopes, curves, polygons, bags).
Imports ESRI.ArcGIS.esriSystem
Namespace ESRI.ArcGIS.Geometry
    Public MustInherit Class GeometryBase
        Implements IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D
        Public MustOverride ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public MustOverride ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
        Public Overridable Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
        Public Property ZAware As Boolean Implements IZAware.ZAware
        Public Property MAware As Boolean Implements IMAware.MAware
        ' The stored vertices (live objects), used for extents and in-place transforms.
        Friend MustOverride Function Vertices() As IEnumerable(Of PointClass)

        Public Overridable ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim e As New EnvelopeClass With {.SpatialReference = SpatialReference}
                For Each p In Vertices()
                    e.Include(p)
                Next
                Return e
            End Get
        End Property
        Public Sub Project(newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            GeometryProjector.Project(Me, newReferenceSystem)
        End Sub
        Public Overridable Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
        Public Sub DropZs() Implements IZAware.DropZs
            For Each p In Vertices()
                p.Z = Double.NaN
            Next
        End Sub

        Public ReadOnly Property Boundary As IGeometry Implements ITopologicalOperator.Boundary
            Get
                Return NtsBridge.FromNts(NtsBridge.ToNts(Me).Boundary, SpatialReference)
            End Get
        End Property
        Public Function Buffer(distance As Double) As IGeometry Implements ITopologicalOperator.Buffer
            Return NtsBridge.FromNts(NtsBridge.ToNts(Me).Buffer(distance), SpatialReference)
        End Function
        Public Function Intersect(other As IGeometry, resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Dim r = NtsBridge.ToNts(Me).Intersection(NtsBridge.ToNts(other))
            If resultDimension = esriGeometryDimension.esriGeometry0Dimension Then
                Dim mp As New MultipointClass With {.SpatialReference = SpatialReference}
                If Not r.IsEmpty Then
                    For Each c In r.Coordinates
                        mp.AddPoint(NtsBridge.ToPoint(c))
                    Next
                End If
                Return mp
            End If
            Return NtsBridge.FromNts(r, SpatialReference)
        End Function
        Public Function Contains(other As IGeometry) As Boolean Implements IRelationalOperator.Contains
            Return NtsBridge.ToNts(Me).Contains(NtsBridge.ToNts(other))
        End Function
        Public Function Disjoint(other As IGeometry) As Boolean Implements IRelationalOperator.Disjoint
            Return NtsBridge.ToNts(Me).Disjoint(NtsBridge.ToNts(other))
        End Function
        Public Function Touches(other As IGeometry) As Boolean Implements IRelationalOperator.Touches
            Return NtsBridge.ToNts(Me).Touches(NtsBridge.ToNts(other))
        End Function
        Public Function ReturnDistance(other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Return NtsBridge.ToNts(Me).Distance(NtsBridge.ToNts(other))
        End Function
        Public Sub Rotate(Origin As IPoint, rotationAngle As Double) Implements ITransform2D.Rotate
            Dim c = Math.Cos(rotationAngle), s = Math.Sin(rotationAngle)
            For Each p In Vertices()
                Dim dx = p.X - Origin.X, dy = p.Y - Origin.Y
                p.X = Origin.X + dx * c - dy * s
                p.Y = Origin.Y + dx * s + dy * c
            Next
        End Sub
    End Class

    Public Class PointClass : Inherits GeometryBase : Implements IPoint, Point
        Public Property X As Double = Double.NaN Implements IPoint.X
        Public Property Y As Double = Double.NaN Implements IPoint.Y
        Public Property Z As Double = Double.NaN Implements IPoint.Z
        Public Property M As Double = Double.NaN Implements IPoint.M
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(X) OrElse Double.IsNaN(Y)
            End Get
        End Property
        Public Sub PutCoords(X As Double, Y As Double) Implements IPoint.PutCoords
            Me.X = X : Me.Y = Y
        End Sub
        Friend Overrides Function Vertices() As IEnumerable(Of PointClass)
            Return If(IsEmpty, New PointClass() {}, {Me})
        End Function
        Friend Function Copy() As PointClass
            Return CType(MemberwiseClone(), PointClass)
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(PointClass))> Public Interface Point : Inherits IPoint, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface

    Public Class EnvelopeClass : Inherits GeometryBase : Implements IEnvelope, IArea, Envelope
        Public Property XMin As Double = Double.NaN Implements IEnvelope.XMin
        Public Property YMin As Double = Double.NaN Implements IEnvelope.YMin
        Public Property XMax As Double = Double.NaN Implements IEnvelope.XMax
        Public Property YMax As Double = Double.NaN Implements IEnvelope.YMax
        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property
        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(XMin) OrElse Double.IsNaN(YMin) OrElse Double.IsNaN(XMax) OrElse Double.IsNaN(YMax)
            End Get
        End Property
        Public ReadOnly Property Width As Double Implements IEnvelope.Width
            Get
                Return XMax - XMin
            End Get
        End Property
        Public ReadOnly Property Height As Double Implements IEnvelope.Height
            Get
                Return YMax - YMin
            End Get
        End Property
        Private Function Corner(x As Double, y As Double) As IPoint
            Return New PointClass With {.X = x, .Y = y, .SpatialReference = SpatialReference}
        End Function
        Public ReadOnly Property LowerLeft As IPoint Implements IEnvelope.LowerLeft
            Get
                Return Corner(XMin, YMin)
            End Get
        End Property
        Public ReadOnly Property LowerRight As IPoint Implements IEnvelope.LowerRight
            Get
                Return Corner(XMax, YMin)
            End Get
        End Property
        Public ReadOnly Property UpperLeft As IPoint Implements IEnvelope.UpperLeft
            Get
                Return Corner(XMin, YMax)
            End Get
        End Property
        Public ReadOnly Property UpperRight As IPoint Implements IEnvelope.UpperRight
            Get
                Return Corner(XMax, YMax)
            End Get
        End Property
        Public Sub PutCoords(XMin As Double, YMin As Double, XMax As Double, YMax As Double) Implements IEnvelope.PutCoords
            Me.XMin = Math.Min(XMin, XMax) : Me.XMax = Math.Max(XMin, XMax)
            Me.YMin = Math.Min(YMin, YMax) : Me.YMax = Math.Max(YMin, YMax)
        End Sub
        Public Sub Expand(dx As Double, dy As Double, asRatio As Boolean) Implements IEnvelope.Expand
            If asRatio Then
                dx = Width * (dx - 1) / 2 : dy = Height * (dy - 1) / 2
            End If
            XMin -= dx : XMax += dx : YMin -= dy : YMax += dy
        End Sub
        Public Sub Union(inEnvelope As IEnvelope) Implements IEnvelope.Union
            If inEnvelope Is Nothing OrElse inEnvelope.IsEmpty Then Return
            Include(inEnvelope.LowerLeft) : Include(inEnvelope.UpperRight)
        End Sub
        Public Sub Intersect(inEnvelope As IEnvelope) Implements IEnvelope.Intersect
            If IsEmpty Then Return
            XMin = Math.Max(XMin, inEnvelope.XMin) : YMin = Math.Max(YMin, inEnvelope.YMin)
            XMax = Math.Min(XMax, inEnvelope.XMax) : YMax = Math.Min(YMax, inEnvelope.YMax)
            If XMin > XMax OrElse YMin > YMax Then XMin = Double.NaN : YMin = Double.NaN : XMax = Double.NaN : YMax = Double.NaN
        End Sub
        Friend Sub Include(p As IPoint)
            If p Is Nothing OrElse p.IsEmpty Then Return
            If IsEmpty Then
                XMin = p.X : XMax = p.X : YMin = p.Y : YMax = p.Y
            Else
                XMin = Math.Min(XMin, p.X) : XMax = Math.Max(XMax, p.X)
                YMin = Math.Min(YMin, p.Y) : YMax = Math.Max(YMax, p.Y)
            End If
        End Sub
        Public Overrides ReadOnly Property Envelope As IEnvelope
            Get
                Return CType(Clone(), IEnvelope)
            End Get
        End Property
        Friend Overrides Function Vertices() As IEnumerable(Of PointClass)
            Return If(IsEmpty, New PointClass() {}, {LowerLeft, LowerRight, UpperRight, UpperLeft}.Cast(Of PointClass)())
        End Function
        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return If(IsEmpty, 0, Width * Height)
            End Get
        End Property
        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return Corner((XMin + XMax) / 2, (YMin + YMax) / 2)
            End Get
        End Property
        Public ReadOnly Property LabelPoint As IPoint Implements IArea.LabelPoint
            Get
                Return Centroid
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(EnvelopeClass))> Public Interface Envelope : Inherits IEnvelope, IArea, IGeometry, IClone, IZAware, IMAware, ITopologicalOperator3, IRelationalOperator, IProximityOperator, ITransform2D : End Interface
End Namespace
