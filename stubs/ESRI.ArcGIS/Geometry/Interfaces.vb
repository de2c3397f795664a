' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geometry interfaces and enums.
Imports ESRI.ArcGIS.esriSystem
Namespace ESRI.ArcGIS.Geometry
    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property IsEmpty As Boolean
        Property SpatialReference As ISpatialReference
        ReadOnly Property Envelope As IEnvelope
        Sub Project(newReferenceSystem As ISpatialReference)
    End Interface
    Public Interface IPoint : Inherits IGeometry
        Property X As Double
        Property Y As Double
        Property Z As Double
        Property M As Double
        Sub PutCoords(X As Double, Y As Double)
    End Interface
    Public Interface ICurve : Inherits IGeometry
        ReadOnly Property Length As Double
        Property FromPoint As IPoint
        Property ToPoint As IPoint
        Sub QueryPoint(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, outPoint As IPoint)
        Sub QueryPointAndDistance(extension As esriSegmentExtension, inPoint As IPoint, asRatio As Boolean, outPoint As IPoint, ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean)
        Sub ReverseOrientation()
    End Interface
    Public Interface IPolycurve : Inherits ICurve
        Sub Densify(maxSegmentLength As Double, maxDeviation As Double)
    End Interface
    Public Interface IPolycurve2 : Inherits IPolycurve
        Sub DensifyByAngle(maxSegmentLength As Double, maxAngle As Double)
    End Interface
    Public Interface IPolyline : Inherits IPolycurve : End Interface
    Public Interface IPolygon : Inherits IPolycurve
        Sub Close()
        ReadOnly Property ExteriorRingCount As Integer
        ReadOnly Property InteriorRingCount(exteriorRing As IRing) As Integer
    End Interface
    Public Interface IPolygon2 : Inherits IPolygon
        Sub QueryExteriorRingsEx(numRingsRequested As Integer, ByRef exteriorRings As IRing)
        Sub QueryInteriorRingsEx(exteriorRing As IRing, numRingsRequested As Integer, ByRef interiorRings As IRing)
    End Interface
    Public Interface IPolygon4 : Inherits IPolygon2
        ReadOnly Property ExteriorRingBag As IGeometryBag
        ReadOnly Property InteriorRingBag(exteriorRing As IRing) As IGeometryBag
        Sub SimplifyEx(allowNonPlanarRings As Boolean, allowSliverRings As Boolean, unused As Boolean)
    End Interface
    Public Interface IPath : Inherits ICurve : End Interface
    Public Interface IRing : Inherits ICurve
        ReadOnly Property IsExterior As Boolean
        Sub Close()
    End Interface
    Public Interface ISegment : Inherits ICurve : End Interface
    Public Interface ILine : Inherits ISegment
        Shadows Property Length As Double
        ReadOnly Property Angle As Double
        Sub PutCoords(from As IPoint, [to] As IPoint)
    End Interface
    Public Interface ICircularArc : Inherits ISegment
        ReadOnly Property CentralAngle As Double
        ReadOnly Property Radius As Double
        ReadOnly Property IsCounterClockwise As Boolean
    End Interface
    Public Interface IConstructCircularArc
        Sub ConstructCircle(centerPoint As IPoint, Radius As Double, IsCounterClockwise As Boolean)
    End Interface
    Public Interface IEnvelope : Inherits IGeometry
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
        ReadOnly Property Width As Double
        ReadOnly Property Height As Double
        ReadOnly Property LowerLeft As IPoint
        ReadOnly Property LowerRight As IPoint
        ReadOnly Property UpperLeft As IPoint
        ReadOnly Property UpperRight As IPoint
        Sub PutCoords(XMin As Double, YMin As Double, XMax As Double, YMax As Double)
        Sub Expand(dx As Double, dy As Double, asRatio As Boolean)
        Sub Union(inEnvelope As IEnvelope)
        Sub Intersect(inEnvelope As IEnvelope)
    End Interface
    Public Interface IMultipoint : Inherits IGeometry : End Interface
    Public Interface IGeometryBag : Inherits IGeometry : End Interface
    Public Interface IMultiPatch : Inherits IGeometry : End Interface
    Public Interface IMultiPatch2 : Inherits IMultiPatch : End Interface
    Public Interface IPointCollection
        ReadOnly Property PointCount As Integer
        ReadOnly Property Point(i As Integer) As IPoint
        Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddPointCollection(newPoints As IPointCollection)
        Sub RemovePoints(index As Integer, count As Integer)
    End Interface
    Public Interface IPointCollection4 : Inherits IPointCollection : End Interface
    Public Interface ISegmentCollection
        ReadOnly Property SegmentCount As Integer
        ReadOnly Property Segment(i As Integer) As ISegment
        Sub AddSegment(inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
    End Interface
    Public Interface IGeometryCollection
        ReadOnly Property GeometryCount As Integer
        ReadOnly Property Geometry(index As Integer) As IGeometry
        Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry)
    End Interface
    Public Interface ITopologicalOperator
        ReadOnly Property Boundary As IGeometry
        Function Buffer(distance As Double) As IGeometry
        Function Intersect(other As IGeometry, resultDimension As esriGeometryDimension) As IGeometry
    End Interface
    Public Interface ITopologicalOperator2 : Inherits ITopologicalOperator : End Interface
    Public Interface ITopologicalOperator3 : Inherits ITopologicalOperator2 : End Interface
    Public Interface IRelationalOperator
        Function Contains(other As IGeometry) As Boolean
        Function Disjoint(other As IGeometry) As Boolean
        Function Touches(other As IGeometry) As Boolean
    End Interface
    Public Interface IProximityOperator
        Function ReturnDistance(other As IGeometry) As Double
    End Interface
    Public Interface ITransform2D
        Sub Rotate(Origin As IPoint, rotationAngle As Double)
    End Interface
    Public Interface IZAware
        Property ZAware As Boolean
        Sub DropZs()
    End Interface
    Public Interface IMAware
        Property MAware As Boolean
    End Interface
    Public Interface IZ
        Sub SetConstantZ(Z As Double)
    End Interface
    Public Interface IZCollection
        Sub MultiplyZs(factor As Double)
        Sub OffsetZs(Offset As Double)
    End Interface
    Public Interface IArea
        ReadOnly Property Area As Double
        ReadOnly Property Centroid As IPoint
        ReadOnly Property LabelPoint As IPoint
    End Interface
    Public Interface IPnt
        Property X As Double
        Property Y As Double
    End Interface
    Public Interface IVector3D
        ReadOnly Property Magnitude As Double
        ReadOnly Property Inclination As Double
        Sub ConstructDifference(point1 As IPoint, point2 As IPoint)
    End Interface
    Public Interface IGeometryBridge2
        Sub SetWKSPoints(pPointCollection As IPointCollection4, ByRef points() As WKSPoint)
        Sub SetWKSPointZs(pPointCollection As IPointCollection4, ByRef points() As WKSPointZ)
        Sub AddWKSPointZs(pPointCollection As IPointCollection4, ByRef points() As WKSPointZ)
    End Interface
    Public Interface IAngularConverter
        Function SetAngle(angle As Double, directionType As esriDirectionType, directionUnits As esriDirectionUnits) As Boolean
        Function GetString(directionType As esriDirectionType, directionUnits As esriDirectionUnits, precision As Integer) As String
    End Interface
    Public Interface IUnit
        ReadOnly Property Name As String
        ReadOnly Property FactoryCode As Integer
    End Interface
    Public Interface ILinearUnit : Inherits IUnit
        ReadOnly Property MetersPerUnit As Double
    End Interface
    Public Interface IAngularUnit : Inherits IUnit : End Interface
    Public Interface IDatum
        ReadOnly Property Name As String
        ReadOnly Property FactoryCode As Integer
    End Interface
    Public Interface IPrimeMeridian
        ReadOnly Property Longitude As Double
    End Interface
    Public Interface IProjection
        ReadOnly Property Name As String
        ReadOnly Property FactoryCode As Integer
    End Interface
    Public Interface ISpatialReference
        ReadOnly Property Name As String
        ReadOnly Property FactoryCode As Integer
        Sub SetZDomain(inZMin As Double, inZMax As Double)
    End Interface
    Public Interface ISpatialReference2 : Inherits ISpatialReference : End Interface
    Public Interface IProjectedCoordinateSystem : Inherits ISpatialReference
        ReadOnly Property CoordinateUnit As ILinearUnit
        ReadOnly Property GeographicCoordinateSystem As IGeographicCoordinateSystem
        ReadOnly Property Projection As IProjection
    End Interface
    Public Interface IGeographicCoordinateSystem : Inherits ISpatialReference
        ReadOnly Property CoordinateUnit As IAngularUnit
        ReadOnly Property Datum As IDatum
    End Interface
    Public Interface IGeographicCoordinateSystem2 : Inherits IGeographicCoordinateSystem
        ReadOnly Property PrimeMeridian As IPrimeMeridian
    End Interface
    Public Interface IUnknownCoordinateSystem : Inherits ISpatialReference : End Interface

    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryPath = 6
        esriGeometryAny = 7
        esriGeometryMultiPatch = 9
        esriGeometryRing = 11
        esriGeometryLine = 13
        esriGeometryCircularArc = 14
        esriGeometryBag = 17
        esriGeometryTriangleStrip = 18
    End Enum
    Public Enum esriGeometryDimension
        esriGeometryNoDimension = -1
        esriGeometry0Dimension = 0
        esriGeometry1Dimension = 1
        esriGeometry2Dimension = 4
        esriGeometry25Dimension = 5
        esriGeometry3Dimension = 6
    End Enum
    Public Enum esriSegmentExtension
        esriNoExtension = 0
        esriExtendTangentAtFrom = 1
        esriExtendEmbeddedAtFrom = 2
        esriExtendAtFrom = 3
        esriExtendTangentAtTo = 4
        esriExtendEmbeddedAtTo = 8
        esriExtendAtTo = 12
        esriExtendTangents = 5
        esriExtendEmbedded = 10
    End Enum
    Public Enum esriDirectionType
        esriDTNorthAzimuth = 1
        esriDTSouthAzimuth = 2
        esriDTPolar = 3
        esriDTQuadrantBearing = 4
    End Enum
    Public Enum esriDirectionUnits
        esriDURadians = 9101
        esriDUDecimalDegrees = 9102
        esriDUGradians = 9105
        esriDUGons = 9106
        esriDUDegreesMinutesSeconds = 9110
    End Enum
End Namespace
