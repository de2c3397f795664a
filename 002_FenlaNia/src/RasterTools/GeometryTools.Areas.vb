' Triangle areas, distances along a line and the polygon helpers the TIN tools ask for.
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools

    Partial Module GeometryTools

        ' Area of the triangle p1-p2-p3: in space (with Z) when bZ, else in plan.
        Public Function ET_area(ByVal p1 As IPoint, ByVal p2 As IPoint, ByVal p3 As IPoint, ByVal bZ As Boolean) As Double
            Dim ux As Double = p2.X - p1.X, uy As Double = p2.Y - p1.Y
            Dim vx As Double = p3.X - p1.X, vy As Double = p3.Y - p1.Y
            If Not bZ Then Return Math.Abs(ux * vy - uy * vx) / 2
            Dim uz As Double = p2.Z - p1.Z, vz As Double = p3.Z - p1.Z
            Dim nx As Double = uy * vz - uz * vy
            Dim ny As Double = uz * vx - ux * vz
            Dim nz As Double = ux * vy - uy * vx
            Return Math.Sqrt(nx * nx + ny * ny + nz * nz) / 2
        End Function

        ' A point inside the polygon (ET_GetLabelPoint2).
        Public Function ET_GetAreaOfPolygonMID(ByVal pPolygon As IPolygon4) As IPoint
            Return ET_GetLabelPoint2(pPolygon)
        End Function

        Public Function ET_PolylineFromPolygon(ByVal pPolygon As IPolygon) As IPolyline
            Return ET_PolylineFromPolygonKeepZ(pPolygon)
        End Function

        ' Distance along pPl from its start to the point of pPl nearest to pPt (a ratio of the
        ' length when bAsRatio). sWhat only names the caller's use.
        Public Function ET_SegmntInX(ByVal pPl As IPolyline, ByVal pPt As IPoint, ByVal eExtension As esriSegmentExtension,
                                     ByVal bAsRatio As Boolean, ByVal sWhat As String) As Double
            Dim pOut As IPoint = New PointClass
            Dim dAlong As Double, dFrom As Double, bRight As Boolean
            pPl.QueryPointAndDistance(eExtension, pPt, bAsRatio, pOut, dAlong, dFrom, bRight)
            Return dAlong
        End Function

        ' The line parts of the intersection of pTopoOp with pGeom; Nothing when they do not meet.
        Private Function ET_GetIntersection_Polyline(ByVal pTopoOp As ITopologicalOperator2, ByVal pGeom As IGeometry) As IPolyline
            Dim pResult As IGeometry = pTopoOp.Intersect(pGeom, esriGeometryDimension.esriGeometry1Dimension)
            If pResult Is Nothing OrElse pResult.IsEmpty Then Return Nothing
            Return CType(pResult, IPolyline)
        End Function

    End Module

End Namespace
