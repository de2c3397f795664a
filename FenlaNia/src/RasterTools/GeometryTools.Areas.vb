' Triangle areas, distances along a line and the polygon helpers the TIN tools ask for.
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools

    Partial Module GeometryTools

        ' Area of the triangle pPoint1-pPoint2-pPoint3: in space (with Z) when bZ, else in plan.
        Public Function ET_area(ByVal pPoint1 As IPoint, ByVal pPoint2 As IPoint, ByVal pPoint3 As IPoint, ByVal bZ As Boolean) As Double
            Dim dUx As Double = pPoint2.X - pPoint1.X, dUy As Double = pPoint2.Y - pPoint1.Y
            Dim dVx As Double = pPoint3.X - pPoint1.X, dVy As Double = pPoint3.Y - pPoint1.Y
            If Not bZ Then Return Math.Abs(dUx * dVy - dUy * dVx) / 2
            Dim dUz As Double = pPoint2.Z - pPoint1.Z, dVz As Double = pPoint3.Z - pPoint1.Z
            Dim dNx As Double = dUy * dVz - dUz * dVy
            Dim dNy As Double = dUz * dVx - dUx * dVz
            Dim dNz As Double = dUx * dVy - dUy * dVx
            Return Math.Sqrt(dNx * dNx + dNy * dNy + dNz * dNz) / 2
        End Function

        ' A point inside the polygon (ET_GetLabelPoint2).
        Public Function ET_GetPointInPolygon(ByVal pPolygon As IPolygon4) As IPoint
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
