' Validity of a point's Z (bZ) or M value, for the geometry helpers.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Namespace RasterTools

    Partial Module PointStructs

        ' False for Nothing and for a missing (NaN) or infinite value.
        Public Function IsValidZM(ByVal pPoint As IPoint, ByVal bZ As Boolean) As Boolean
            If pPoint Is Nothing Then Return False
            Dim dValue As Double
            If bZ Then
                dValue = pPoint.Z
            Else
                dValue = pPoint.M
            End If
            Return Not Double.IsNaN(dValue) AndAlso Not Double.IsInfinity(dValue)
        End Function

        ' True when the point carries a usable Z (bZ) or M value; the geometry's own awareness is not asked.
        Public Function ET_PointHasZ(ByVal pPoint As IPoint, ByVal bZ As Boolean) As Boolean
            Return IsValidZM(pPoint, bZ)
        End Function
        Public Function ET_IsZAware(ByVal pPoint As IPoint, ByVal bZ As Boolean) As Boolean
            Return IsValidZM(pPoint, bZ)
        End Function

        ' A path without repeated consecutive vertices; sMsg is the progress text of the caller.
        Public Function ET_CheckForPathErrors(ByVal pPointColl As IPointCollection, ByVal sMsg As String) As IPointCollection
            Dim pPath As IPointCollection = New Path
            For i As Integer = 0 To pPointColl.PointCount - 1
                Dim pPoint As IPoint = pPointColl.Point(i)
                If pPath.PointCount = 0 OrElse pPoint.X <> pPath.Point(pPath.PointCount - 1).X OrElse pPoint.Y <> pPath.Point(pPath.PointCount - 1).Y Then pPath.AddPoint(pPoint)
            Next
            Return pPath
        End Function

        ' One polyline holding every path of the collection, or Nothing when it has none.
        Public Function ET_PolylineFromGeomColl(ByVal pGeomColl As IGeometryCollection) As IPolyline
            If pGeomColl Is Nothing OrElse pGeomColl.GeometryCount = 0 Then Return Nothing
            Dim pPolyline As IGeometryCollection = New Polyline
            CType(pPolyline, IZAware).ZAware = True
            For i As Integer = 0 To pGeomColl.GeometryCount - 1
                pPolyline.AddGeometry(pGeomColl.Geometry(i))
            Next
            Return CType(pPolyline, IPolyline)
        End Function

        ' True when pPoint lies in or on one of the clip polygons.
        Private Function ET_PointInClipPolygons(ByVal pClipList As List(Of IRelationalOperator), ByVal pPoint As IPoint) As Boolean
            For Each pClip As IRelationalOperator In pClipList
                If pClip.Contains(pPoint) OrElse pClip.Touches(pPoint) Then Return True
            Next
            Return False
        End Function

        ' The vertices of the triangle polygons in pSurfaceFC that lie in the polygons of pClipFC, each once, as a
        ' point class with Z named after sOutFName.
        Public Function ET_TINVerticesFromPolygonFC(ByVal pSurfaceFC As IFeatureClass, ByVal pClipFC As IFeatureClass, ByVal sOutFName As String, _
                ByVal dTolerance As Double, ByVal sStatus As String, ByVal sMsg As String, ByVal sDesc As String) As IFeatureClass
            Dim pOutFC As IFeatureClass = FieldConverter.ET_FCExists(sOutFName, ETClasses.ModDeclarations.c_sDef_Temp_Point_Feat, "Point", CType(pSurfaceFC, IGeoDataset).SpatialReference, sStatus, True, False)
            If pOutFC Is Nothing Then Return Nothing
            Dim pClipList As New List(Of IRelationalOperator)
            Dim pCur As IFeatureCursor = pClipFC.Search(Nothing, False)
            Dim pF As IFeature = pCur.NextFeature()
            Do Until pF Is Nothing
                pClipList.Add(CType(pF.ShapeCopy, IRelationalOperator))
                pF = pCur.NextFeature()
            Loop
            Dim pSeenKeys As New HashSet(Of String)
            pCur = pSurfaceFC.Search(Nothing, False)
            pF = pCur.NextFeature()
            Do Until pF Is Nothing
                Dim pPoints As IPointCollection = CType(pF.Shape, IPointCollection)
                For i As Integer = 0 To pPoints.PointCount - 1
                    Dim pPoint As IPoint = pPoints.Point(i)
                    Dim sKey As String = Math.Round(pPoint.X / dTolerance) & "|" & Math.Round(pPoint.Y / dTolerance)
                    If ET_PointInClipPolygons(pClipList, pPoint) AndAlso pSeenKeys.Add(sKey) Then
                        Dim pNew As IFeature = pOutFC.CreateFeature()
                        pNew.Shape = pPoint
                        pNew.Store()
                    End If
                Next
                pF = pCur.NextFeature()
            Loop
            Return pOutFC
        End Function

    End Module

End Namespace
