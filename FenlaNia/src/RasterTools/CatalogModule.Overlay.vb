' Overlay of two feature classes: meeting points and selection by location.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools

    Partial Module CatalogModule

        ' Features of pFC whose shape meets pGeom grown by dTol (when above 0).
        Private Function ET_SearchMeeting(ByVal pFC As IFeatureClass, ByVal pGeom As IGeometry, ByVal dTol As Double) As IFeatureCursor
            Dim pFilter As ISpatialFilter = New SpatialFilter
            If dTol > 0 Then
                pFilter.Geometry = CType(pGeom, ITopologicalOperator).Buffer(dTol)
            Else
                pFilter.Geometry = pGeom
            End If
            pFilter.GeometryField = pFC.ShapeFieldName
            pFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
            Return pFC.Search(pFilter, False)
        End Function

        ' Point class sOutFName with the points where features of pFC1 meet features of pFC2
        ' (sRelation "INTERSECT"); each point carries the attributes of its pFC1 feature. sLabel
        ' names the result in the log.
        Public Function ET_IntersectFeatureClasses(ByVal pFC1 As IFeatureClass, ByVal pFC2 As IFeatureClass, ByVal sOutFName As String,
                                                   ByVal sRelation As String, ByVal dTol As Double, ByVal sLabel As String) As IFeatureClass
            Dim pCursor As IFeatureCursor = Nothing
            Dim pInsert As IFeatureCursor = Nothing
            Try
                Dim fieldDic As New Dictionary(Of String, String)
                Dim pOutFC As IFeatureClass = FieldConverter.ET_CreateFeatureClassByTemplate(pFC1, sOutFName, "Point", "", fieldDic,
                                                  CType(pFC1, IGeoDataset).SpatialReference, ArcGisHelpers.ET_FCHasZ(pFC1), False)
                If pOutFC Is Nothing Then Return Nothing
                pInsert = pOutFC.Insert(True)
                Dim pBuffer As IFeatureBuffer = pOutFC.CreateFeatureBuffer
                pCursor = pFC1.Search(Nothing, False)
                Dim pFeature As IFeature = pCursor.NextFeature
                Do Until pFeature Is Nothing
                    Dim pGeom As IGeometry = pFeature.ShapeCopy
                    Dim pOthers As IFeatureCursor = ET_SearchMeeting(pFC2, pGeom, dTol)
                    Dim pOther As IFeature = pOthers.NextFeature
                    Do Until pOther Is Nothing
                        Dim pMeet As IPointCollection = TryCast(CType(pGeom, ITopologicalOperator).Intersect(pOther.Shape,
                                                            esriGeometryDimension.esriGeometry0Dimension), IPointCollection)
                        If pMeet IsNot Nothing Then
                            For i As Integer = 0 To pMeet.PointCount - 1
                                FieldConverter.ET_InsertAsNewFeature(pInsert, pBuffer, pFeature, pMeet.Point(i), -1, fieldDic, "", Nothing)
                            Next
                        End If
                        pOther = pOthers.NextFeature
                    Loop
                    ArcGisHelpers.ET_ReleaseObject(pOthers)
                    pFeature = pCursor.NextFeature
                Loop
                pInsert.Flush()
                Return pOutFC
            Catch ex As Exception
                LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_IntersectFeatureClasses " & sLabel, False)
                Return Nothing
            Finally
                ArcGisHelpers.ET_ReleaseObject(pCursor)
                ArcGisHelpers.ET_ReleaseObject(pInsert)
            End Try
        End Function

        ' Multipoint class sOutFName with one feature for each point where a line of pFC1 meets
        ' (within dTol) a feature of pFC2, with the Z of that line there; where a line runs along
        ' the feature, the ends of the shared part. sStatus and sLabel only name it in the log.
        Public Function ET_SelectByLocationWithinFCs(ByVal pFC1 As IFeatureClass, ByVal pFC2 As IFeatureClass, ByVal sOutFName As String,
                                                     ByVal sStatus As String, ByVal dTol As Double, ByVal sLabel As String) As IFeatureClass
            Dim pCursor As IFeatureCursor = Nothing
            Dim pInsert As IFeatureCursor = Nothing
            Try
                Dim fieldDic As New Dictionary(Of String, String)
                Dim pOutFC As IFeatureClass = FieldConverter.ET_CreateFeatureClassByTemplate(pFC1, sOutFName, "Multipoint", "", fieldDic,
                                                  CType(pFC1, IGeoDataset).SpatialReference, ArcGisHelpers.ET_FCHasZ(pFC1), False)
                If pOutFC Is Nothing Then Return Nothing
                pInsert = pOutFC.Insert(True)
                Dim pBuffer As IFeatureBuffer = pOutFC.CreateFeatureBuffer
                Dim dAlong As Double, dFrom As Double, bRight As Boolean
                pCursor = pFC2.Search(Nothing, False)
                Dim pFeature As IFeature = pCursor.NextFeature
                Do Until pFeature Is Nothing
                    Dim pMatches As IFeatureCursor = ET_SearchMeeting(pFC1, pFeature.ShapeCopy, dTol)
                    Dim pMatch As IFeature = pMatches.NextFeature
                    Do Until pMatch Is Nothing
                        Dim pLine As IPolyline = CType(pMatch.ShapeCopy, IPolyline)
                        Dim pMeet As IPointCollection = CType(CType(pLine, ITopologicalOperator).Intersect(pFeature.Shape, esriGeometryDimension.esriGeometry0Dimension), IPointCollection)
                        For i As Integer = 0 To pMeet.PointCount - 1
                            Dim pOnLine As IPoint = New PointClass
                            pLine.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pMeet.Point(i), False, pOnLine, dAlong, dFrom, bRight)
                            Dim pOnePoint As IPointCollection = New Multipoint
                            pOnePoint.AddPoint(pOnLine)
                            FieldConverter.ET_InsertAsNewFeature(pInsert, pBuffer, pMatch, CType(pOnePoint, IGeometry), -1, fieldDic, "", Nothing)
                        Next
                        pMatch = pMatches.NextFeature
                    Loop
                    ArcGisHelpers.ET_ReleaseObject(pMatches)
                    pFeature = pCursor.NextFeature
                Loop
                pInsert.Flush()
                Return pOutFC
            Catch ex As Exception
                LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_SelectByLocationWithinFCs " & sStatus & " " & sLabel, False)
                Return Nothing
            Finally
                ArcGisHelpers.ET_ReleaseObject(pCursor)
                ArcGisHelpers.ET_ReleaseObject(pInsert)
            End Try
        End Function

    End Module

End Namespace
