' Thin selection polygon along a profile path.
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Partial Module TinVolumeTools

    ' Polygon made of the path's vertices and, walking back, the same vertices shifted to the left by
    ' dConv * dFactor (along the mean normal of the adjoining segments). Nothing for an empty path or
    ' when the polygon has no area.
    Public Function ETS_Create_3SidedPolygon_withApex(ByVal pPl As IPolyline, ByVal dConv As Double, ByVal dFactor As Double) As IPolygon
        Try
            If pPl Is Nothing OrElse pPl.IsEmpty OrElse pPl.Length = 0 Then Return Nothing
            Dim pIn As IPointCollection = CType(pPl, IPointCollection)
            Dim nPoints As Integer = pIn.PointCount
            Dim dShift As Double = dConv * dFactor
            Dim pRing As IPointCollection = New Polygon
            Dim pShifted As New List(Of IPoint)
            For i As Integer = 0 To nPoints - 1
                Dim pPoint As IPoint = pIn.Point(i)
                Dim pA As IPoint = pIn.Point(Math.Max(i - 1, 0)), pB As IPoint = pIn.Point(Math.Min(i + 1, nPoints - 1))
                Dim dDeltaX As Double = pB.X - pA.X, dDeltaY As Double = pB.Y - pA.Y
                Dim dLen As Double = Math.Sqrt(dDeltaX * dDeltaX + dDeltaY * dDeltaY)
                If dLen = 0 Then Continue For
                pRing.AddPoint(pPoint)
                Dim pLeft As IPoint = New ESRI.ArcGIS.Geometry.Point
                pLeft.PutCoords(pPoint.X - dDeltaY / dLen * dShift, pPoint.Y + dDeltaX / dLen * dShift)
                pShifted.Add(pLeft)
            Next
            For i As Integer = pShifted.Count - 1 To 0 Step -1
                pRing.AddPoint(pShifted(i))
            Next
            Dim pPolygon As IPolygon = CType(pRing, IPolygon)
            pPolygon.SpatialReference = pPl.SpatialReference
            pPolygon.Close()
            If Math.Abs(CType(pPolygon, IArea).Area) <= 0 Then Return Nothing
            Return pPolygon
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_Create_3SidedPolygon_withApex", False)
            Return Nothing
        End Try
    End Function

End Module
End Namespace
