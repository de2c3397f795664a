' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geometry helpers (3D vectors, WKS point bridge, angle conversion).
Imports ESRI.ArcGIS.esriSystem
Namespace ESRI.ArcGIS.Geometry
    Public Class DblPntClass : Implements IPnt, DblPnt
        Public Property X As Double Implements IPnt.X
        Public Property Y As Double Implements IPnt.Y
    End Class
    <Runtime.InteropServices.CoClass(GetType(DblPntClass))> Public Interface DblPnt : Inherits IPnt : End Interface

    Public Class Vector3DClass : Implements IVector3D, Vector3D
        Private m_x, m_y, m_z As Double
        Public Sub ConstructDifference(point1 As IPoint, point2 As IPoint) Implements IVector3D.ConstructDifference
            m_x = point1.X - point2.X : m_y = point1.Y - point2.Y : m_z = point1.Z - point2.Z
        End Sub
        Public ReadOnly Property Magnitude As Double Implements IVector3D.Magnitude
            Get
                Return Math.Sqrt(m_x * m_x + m_y * m_y + m_z * m_z)
            End Get
        End Property
        ' Angle above the XY plane, in radians.
        Public ReadOnly Property Inclination As Double Implements IVector3D.Inclination
            Get
                Return Math.Atan2(m_z, Math.Sqrt(m_x * m_x + m_y * m_y))
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(Vector3DClass))> Public Interface Vector3D : Inherits IVector3D : End Interface

    Public Class GeometryEnvironmentClass : Implements IGeometryBridge2, GeometryEnvironment
        Public Sub SetWKSPoints(pPointCollection As IPointCollection4, ByRef points() As WKSPoint) Implements IGeometryBridge2.SetWKSPoints
            Dim part = Replace(pPointCollection)
            part.AddRange(points.Select(Function(p) New PointClass With {.X = p.X, .Y = p.Y}))
        End Sub
        Public Sub SetWKSPointZs(pPointCollection As IPointCollection4, ByRef points() As WKSPointZ) Implements IGeometryBridge2.SetWKSPointZs
            Dim part = Replace(pPointCollection)
            part.AddRange(points.Select(Function(p) New PointClass With {.X = p.X, .Y = p.Y, .Z = p.Z}))
        End Sub
        Public Sub AddWKSPointZs(pPointCollection As IPointCollection4, ByRef points() As WKSPointZ) Implements IGeometryBridge2.AddWKSPointZs
            For Each p In points
                pPointCollection.AddPoint(New PointClass With {.X = p.X, .Y = p.Y, .Z = p.Z})
            Next
        End Sub
        Private Shared Function Replace(pc As IPointCollection4) As List(Of PointClass)
            Dim g = CType(pc, PointListBase)
            g.Parts.Clear()
            g.Parts.Add(New List(Of PointClass))
            Return g.Parts(0)
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(GeometryEnvironmentClass))> Public Interface GeometryEnvironment : Inherits IGeometryBridge2 : End Interface

    ' Keeps one direction as a polar angle in radians and writes it in any direction type and unit.
    Public Class AngularConverterClass : Implements IAngularConverter, AngularConverter
        Private m_polar As Double
        Private Shared Function PerRadian(units As esriDirectionUnits) As Double
            Select Case units
                Case esriDirectionUnits.esriDURadians : Return 1
                Case esriDirectionUnits.esriDUDecimalDegrees, esriDirectionUnits.esriDUDegreesMinutesSeconds : Return 180 / Math.PI
                Case esriDirectionUnits.esriDUGradians, esriDirectionUnits.esriDUGons : Return 200 / Math.PI
            End Select
            Return 0
        End Function
        Private Shared Function Norm(a As Double) As Double
            a = a Mod (2 * Math.PI)
            Return If(a < 0, a + 2 * Math.PI, a)
        End Function
        Public Function SetAngle(angle As Double, directionType As esriDirectionType, directionUnits As esriDirectionUnits) As Boolean Implements IAngularConverter.SetAngle
            Dim f = PerRadian(directionUnits)
            If f = 0 Then Return False
            If directionUnits = esriDirectionUnits.esriDUDegreesMinutesSeconds Then
                Dim d = Math.Truncate(angle), mm = Math.Truncate((Math.Abs(angle - d)) * 100), ss = ((Math.Abs(angle - d)) * 100 - mm) * 100
                angle = Math.Sign(angle) * (Math.Abs(d) + mm / 60 + ss / 3600)
            End If
            Dim r = angle / f
            Select Case directionType
                Case esriDirectionType.esriDTNorthAzimuth : m_polar = Norm(Math.PI / 2 - r)
                Case esriDirectionType.esriDTSouthAzimuth : m_polar = Norm(-Math.PI / 2 - r)
                Case esriDirectionType.esriDTPolar : m_polar = Norm(r)
                Case Else : Return False
            End Select
            Return True
        End Function
        Public Function GetString(directionType As esriDirectionType, directionUnits As esriDirectionUnits, precision As Integer) As String Implements IAngularConverter.GetString
            Dim f = PerRadian(directionUnits)
            If f = 0 Then Return String.Empty
            Dim az = Norm(Math.PI / 2 - m_polar), r As Double, prefix = "", suffix = ""
            Select Case directionType
                Case esriDirectionType.esriDTNorthAzimuth : r = az
                Case esriDirectionType.esriDTSouthAzimuth : r = Norm(az + Math.PI)
                Case esriDirectionType.esriDTPolar : r = m_polar
                Case esriDirectionType.esriDTQuadrantBearing
                    prefix = If(az <= Math.PI / 2 OrElse az >= 3 * Math.PI / 2, "N ", "S ")
                    suffix = If(az <= Math.PI, " E", " W")
                    r = If(az <= Math.PI / 2, az, If(az <= Math.PI, Math.PI - az, If(az <= 3 * Math.PI / 2, az - Math.PI, 2 * Math.PI - az)))
                Case Else : Return String.Empty
            End Select
            Dim v = r * f, text As String
            If directionUnits = esriDirectionUnits.esriDUDegreesMinutesSeconds Then
                Dim d = Math.Floor(v), mm = Math.Floor((v - d) * 60), ss = ((v - d) * 60 - mm) * 60
                text = d & "-" & mm.ToString("00") & "-" & Math.Round(ss, precision).ToString("00." & New String("0"c, Math.Max(0, precision))).TrimEnd("."c)
            Else
                text = Math.Round(v, precision).ToString("F" & Math.Max(0, precision))
            End If
            Return prefix & text & suffix
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(AngularConverterClass))> Public Interface AngularConverter : Inherits IAngularConverter : End Interface
End Namespace
