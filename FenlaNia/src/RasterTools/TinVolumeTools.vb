Imports System.Math
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DataSourcesFile
Imports ETClasses.ModDeclarations
Imports ETClasses.TOC_Layer


Namespace RasterTools
Partial Module TinVolumeTools
    '{Read features from polygon feature class into polygon collection}
    Public Function ET_GetPolygonCollection(ByVal pQueryFeatureClass As IFeatureClass) As IGeometryCollection
        ' The cursor is declared outside the Try so the Finally block can release it on every
        ' exit, including the early Return Nothing for an unsupported shape type.
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Try
            Dim nGeom As Integer
            Dim pFeature As IFeature
            ' A Nothing filter returns every feature of the class, and the non-recycling cursor
            ' hands out a separate feature object per row.
            pFeatureCursor = pQueryFeatureClass.Search(Nothing, False)
            pFeature = pFeatureCursor.NextFeature

            Dim pGeomColl As IGeometryCollection
            Dim pOutGeomColl As IGeometryCollection
            ' The output is one Polygon whose ring list grows with every input feature. All inputs
            ' therefore end up as rings of a single multi-ring geometry rather than as separate
            ' polygons.
            pOutGeomColl = New PolygonClass

            Dim pOutPoly As IPolygon
            Dim pPoint As IPoint
            Do Until pFeature Is Nothing
                ' Null and empty shapes jump to NextShape, which only advances the cursor, so they
                ' add no ring.
                If pFeature.Shape Is Nothing Then GoTo NextShape
                Dim pClonedFeature As IGeometry
                pClonedFeature = pFeature.Shape
                If pClonedFeature.IsEmpty Then GoTo NextShape
                If pClonedFeature.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    pOutPoly = pClonedFeature
                ElseIf pClonedFeature.GeometryType = esriGeometryType.esriGeometryPolyline Then
                    Dim pPolyline As IPolyline
                    pPolyline = pClonedFeature
                    ' Lines and points become polygons through ET_PolygonFromLineZBuffer, called
                    ' with the same two numeric arguments for both shape types. The returned
                    ' polygon's rings are then copied below like those of a real polygon.
                    pOutPoly = ET_PolygonFromLineZBuffer(pPolyline, 0.001, 5)
                ElseIf pClonedFeature.GeometryType = esriGeometryType.esriGeometryPoint Then
                    pPoint = pClonedFeature
                    pOutPoly = ET_PolygonFromLineZBuffer(pPoint, 0.001, 5)
                Else
                    ' Any other geometry type ends the whole call with Nothing, so the rings
                    ' already gathered from earlier features are discarded.
                    Return Nothing
                End If
                pGeomColl = pOutPoly
                ' Every part of the converted polygon is cast to IRing and appended, so a feature
                ' with several rings contributes all of them in their stored order.
                For nGeom = 0 To pGeomColl.GeometryCount - 1
                    Dim pRing As IRing
                    pRing = pGeomColl.Geometry(nGeom)
                    pOutGeomColl.AddGeometry(pRing)
                Next nGeom

NextShape:
                pFeature = pFeatureCursor.NextFeature
            Loop
            Return pOutGeomColl
        Catch ex As Exception
            ' Errors are logged via Err.Description to m_ErrorLogFile and reach the caller only as
            ' Nothing.
            LogFile.ET_WriteLogEntry(Err.Description, m_ErrorLogFile, False)
            Return Nothing
        Finally
            ArcGisHelpers.ET_ReleaseObject(pFeatureCursor)
        End Try
    End Function
    ''' <summary>
    ''' Copies every feature of pInFC whose shape intersects pSelGeom into the class returned by
    ''' FieldConverter.ET_FCExists and returns that class. It returns Nothing when the input is
    ''' empty, the output cannot be created, the user cancels or anything throws.
    ''' </summary>
    Public Function ET_SelectWithGeomExport(ByVal pInFC As IFeatureClass, ByVal sOutFName As String, _
                                            ByVal pSelGeom As IGeometry, ByVal sStatus As String, _
                                            ByVal sTit As String, Optional ByVal bSilent As Boolean = False) As IFeatureClass
        '{Export elements (in, outside or crossing polygon) to be cut}
        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pStepPro As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim pOutFC As IFeatureClass, sOutWS As String
        Dim pSpatialRel As ISpatialFilter
        Dim pInFeatCur As IFeatureCursor = Nothing
        Dim pFeature As IFeature
        Dim nStep As Integer
        Dim pFields As IFields
        Dim pField As IField
        Dim pDictSource As Dictionary(Of String, String)
        Dim pDictTarget As Dictionary(Of String, String)
        Dim pGeo As IGeometry
        Dim pTargetFeatBuf As IFeatureBuffer = Nothing
        Dim pTargetFeatCur As IFeatureCursor = Nothing

        Dim nCount As Integer
        Dim bCont As Boolean

        Try
            Dim pGeoDS As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pGeoDS = pInFC
            pSpatRef = pGeoDS.SpatialReference

            pSpatialRel = New SpatialFilter
            Dim pSpatRefPoly As ISpatialReference
            pSpatRefPoly = pSelGeom.SpatialReference
            ' Project changes pSelGeom in place, so after this call the caller's geometry is left
            ' in the input class's spatial reference.
            pSelGeom.Project(pSpatRef)
            With pSpatialRel
                .Geometry = pSelGeom
                ' Intersects selects features that lie inside, cross or touch the selection
                ' geometry, so all three cases are copied.
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pInFC.ShapeFieldName
            End With
            ' When appending, rows are written with the temporary geodatabase as workspace;
            ' otherwise the workspace is derived from sOutFName. ET_InsertAsNewFeature receives
            ' this path.
            If sStatus = c_sP_AppendToLayer Then sOutWS = c_sP_TempGDB Else sOutWS = WorkspaceTypeResolver.ET_GetWorkspacePath(sOutFName)
            pDictSource = New Dictionary(Of String, String) 'common fields
            pDictTarget = New Dictionary(Of String, String)
            pFields = pInFC.Fields
            For nStep = 0 To pFields.FieldCount - 1
                pField = pFields.Field(nStep)
                ' Dictionary.Add throws on a repeated key. Field names are unique within one
                ' class, so each field gets exactly one entry mapped to c_sL_Str.
                pDictTarget.Add(pField.Name, c_sL_Str)
            Next nStep

            ' The count covers the whole class, not the spatial selection. The progress range is
            ' therefore the total feature count even when fewer features intersect.
            nCount = pInFC.FeatureCount(Nothing)
            If nCount = 0 Then
                LogFile.ET_WriteLogEntry(c_sMsgNoFeatures, m_ErrorLogFile, False)
                Return Nothing
            End If
            ' With bSilent the progress objects stay Nothing, which is why every later use of them
            ' is guarded by Not bSilent.
            If Not bSilent Then bCont = ArcGisHelpers.ET_setProgDlg(pProgDlg, pStepPro, pTrackCancel, nCount, 1, sTit, c_sMsgInProg & nCount & c_sMsgFeats, True)
            Dim shpTypeField As String 'holds shapeType of FC
            shpTypeField = ArcGisHelpers.ET_GetShapeType(pInFC)
            Dim hasZ, hasM As Boolean
            hasZ = ArcGisHelpers.ET_FCHasZ(pInFC)
            hasM = ArcGisHelpers.ET_FCHasM(pInFC)
            ' Shape type, Z and M flags and the input spatial reference are handed over so the
            ' output class matches the input geometry. pDictSource is passed in here and again to
            ' each insert.
            pOutFC = FieldConverter.ET_FCExists(pInFC, sOutFName, shpTypeField, sStatus, pDictSource, pSpatRef, hasZ, hasM)
            If pOutFC Is Nothing Then Return Nothing

            Dim nStatusField As Integer
            ' FindField yields -1 when the output has no status field, and the index is passed on
            ' unchanged to ET_InsertAsNewFeature.
            nStatusField = pOutFC.FindField(c_sF_Status)

            pInFeatCur = pInFC.Search(pSpatialRel, False)
            pFeature = pInFeatCur.NextFeature
            ' The insert cursor is buffered, and all rows go through the one reusable feature
            ' buffer. Both are released in Finally.
            pTargetFeatCur = pOutFC.Insert(True)
            pTargetFeatBuf = pOutFC.CreateFeatureBuffer
            'Insert feature from input feature class to target feature class
            Dim n As Integer
            n = 0
            Do While Not pFeature Is Nothing
                If Not bSilent Then
                    ' n counts every feature reached, including those skipped for a null or empty
                    ' shape, so the message shows cursor progress rather than copied rows.
                    pStepPro.Message = CStr(n) & c_sMsgProcessingStatement & nCount & c_sMsgFeats
                    bCont = pTrackCancel.Continue
                    pStepPro.Step()
                    ' Cancelling leaves the loop with bCont False. The check after the loop turns
                    ' that into a log entry and Nothing, although some rows were already inserted.
                    If Not bCont Then Exit Do
                End If
                ' Features without a shape or with an empty shape are skipped and get no row in
                ' the output.
                If pFeature.Shape IsNot Nothing Then
                    pGeo = pFeature.Shape
                    If Not pGeo.IsEmpty Then
                        FieldConverter.ET_InsertAsNewFeature(pTargetFeatCur, pTargetFeatBuf, pFeature, _
                        pGeo, nStatusField, pDictSource, sOutWS, Nothing)
                    End If
                End If
                pFeature = pInFeatCur.NextFeature
                n += 1
            Loop
            If Not bSilent Then
                If Not bCont Then
                    LogFile.ET_WriteLogEntry(c_sMsgUserBreak, m_ErrorLogFile, False)
                    Return Nothing
                End If
            End If
            Return pOutFC
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, m_ErrorLogFile, False)
            Return Nothing
        Finally
            ' Cleanup runs on every path. The progress dialog is cleared only when it was opened,
            ' matching the bSilent guard used when it was set up.
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatBuf)
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatCur)
            ArcGisHelpers.ET_ReleaseObject(pInFeatCur)
            If Not bSilent Then
                bCont = ArcGisHelpers.ET_clrProgDlg(pProgDlg, pStepPro, pTrackCancel)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Builds the contour line where the surface crosses dContLev and writes it, together with the
    ''' rings of pBoundPg, as lines into a temporary class. It returns the class that
    ''' ConversionFlags.ET_FCLineCut produces from them, and the temporary class is deleted in
    ''' Finally, so only the cut result outlives the call.
    ''' </summary>
    Public Function ET_CutFillPolygons(ByVal pSurfaceFC As IFeatureClass, ByVal pBoundPg As IPolygon, _
                                       ByVal sOutFName As String, ByVal dContLev As Double, _
                                       ByVal sTit As String, ByVal sDesc As String) As IFeatureClass
        '{Create TIN boundary lines}
        Dim pOutFC As IFeatureClass = Nothing
        Dim pCutFC As IFeatureClass
        Dim pPoint1 As IPoint, pPoint2 As IPoint
        Dim pTargetFeatBuf As IFeatureBuffer = Nothing
        Dim pTargetFeatCur As IFeatureCursor = Nothing
        Dim pFeatureCur As IFeatureCursor = Nothing
        Try
            Dim pGeoDS As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pGeoDS = pSurfaceFC
            pSpatRef = pGeoDS.SpatialReference

            Dim nCount As Integer
            nCount = pSurfaceFC.FeatureCount(Nothing)
            If nCount = 0 Then
                LogFile.ET_WriteLogEntry(c_sMsgNoFeatures, m_ErrorLogFile, False)
                Return Nothing
            End If

            Dim dFuzz As Double
            ' The fuzzy tolerance of the surface class is used twice: to accept crossing points
            ' that lie on a triangle, and as the tolerance for cutting the lines.
            dFuzz = ArcGisHelpers.ET_CalcFuzzyToleranceFC2(pSurfaceFC)

            Dim nZFieldInd As Integer
            ' The c_sF_BND_Z field is required. Without it the call logs and returns Nothing
            ' before any output is created.
            nZFieldInd = pSurfaceFC.FindField(c_sF_BND_Z)
            If nZFieldInd = -1 Then
                LogFile.ET_WriteLogEntry(c_sMsgNoFIDField, m_ErrorLogFile, False)
                Return Nothing
            End If

            Dim pBoundPgExtent As IEnvelope
            pBoundPgExtent = pGeoDS.Extent

            ' The temporary line class is created before the query runs, which is why each later
            ' early exit deletes it again.
            pOutFC = FieldConverter.ET_FCExists(sOutFName, c_sDef_Temp_Line, c_sF_Polyline, pSpatRef, c_sP_AppendToLayer, False, False)
            If pOutFC Is Nothing Then
                Return Nothing
            End If
            pTargetFeatCur = pOutFC.Insert(True)
            pTargetFeatBuf = pOutFC.CreateFeatureBuffer
            'now, find triangles with z-Value == dZ
            Dim pFeature As IFeature
            Dim nStep As Integer
            Dim dZ As Double
            nStep = 1
            dZ = dContLev

            Dim sZ As String
            ' CStr formats with the current culture's decimal sign. Replacing that sign with
            ' c_sQ_Dec keeps the number readable in the where clause on machines whose decimal
            ' sign differs.
            sZ = CStr(dZ)
            Dim sDS As String
            sDS = ArcGisHelpers.ET_GetDecimalSign()
            If InStr(sZ, sDS) > 0 Then
                sZ = Replace(sZ, sDS, c_sQ_Dec, , , CompareMethod.Binary)
            End If
            Dim pQueryFilter As IQueryFilter
            pQueryFilter = New QueryFilter

            'add sZ to query filter
            pQueryFilter.WhereClause = c_sF_BND_Z & c_sQ_Gr_Eq & sZ & c_sQ_AND & c_sF_BND_Z & c_sQ_Le_Eq & sZ

            ' The filter bounds c_sF_BND_Z by sZ from both sides. If no feature matches, the
            ' temporary class is deleted and Nothing is returned.
            If pSurfaceFC.FeatureCount(pQueryFilter) = 0 Then
                WorkspaceTypeResolver.ET_DelFC(pOutFC) : Return Nothing
            End If
            pFeatureCur = pSurfaceFC.Search(pQueryFilter, False)

            pFeature = pFeatureCur.NextFeature()
            Dim nCounter As Integer
            nCounter = 0

            Dim dArea As Double
            Dim pInPG As IPolygon
            Dim pPointColl As IPointCollection
            Dim pPointColl2 As IPointCollection
            Dim pPathNew As IPath
            Dim pRelOp As IRelationalOperator
            Dim pProxOp As IProximityOperator
            Dim pPt3 As IPoint
            Dim pPointMid1, pPointMid2, pPointMid3 As IPoint

            Dim pPolyColl As IGeometryCollection
            Dim pPolyCollCopy As IGeometryCollection
            Dim pPolyline As IPolyline

            pPolyColl = New PolylineClass
            pPolyCollCopy = New PolylineClass

            'For each triangle intersecting the given z value, collect the intersection points
            'on its edges as a path
            Do While Not (pFeature Is Nothing)
                If pFeature Is Nothing Then GoTo NextKeyGeop
                ' ShapeCopy gives an independent geometry, so the triangle can be used through
                ' several interfaces without touching the stored feature.
                pInPG = pFeature.ShapeCopy
                If pInPG.IsEmpty Then GoTo NextKeyGeop
                ' The value read from the c_sF_BND_Z field is held in dArea, and features where it
                ' is zero or negative are skipped.
                dArea = pFeature.Value(nZFieldInd)
                If dArea <= 0 Then
                    GoTo NextKeyGeop
                End If
                pPointColl2 = New PathClass
                pRelOp = pInPG
                pPointColl = pInPG
                ' The first three ring points are taken as the triangle's corners; the ring's
                ' closing point is not read.
                pPoint1 = pPointColl.Point(0)
                pPoint2 = pPointColl.Point(1)
                pPt3 = pPointColl.Point(2)
                ' ET_GetIP returns Nothing for an edge whose end z values are equal, and otherwise
                ' a point on the infinite line through the edge, so a crossing can lie beyond the
                ' edge. Example: z 10 and 20 with level 25 give t = 1.5, a point outside the
                ' triangle, which the distance test against dFuzz rejects.
                pPointMid1 = ET_GetIP(pPoint1, pPoint2, dZ)
                pProxOp = pInPG
                If Not pPointMid1 Is Nothing Then
                    If pProxOp.ReturnDistance(pPointMid1) < dFuzz Then
                        pPointColl2.AddPoint(pPointMid1)
                    End If
                End If

                pPointMid2 = ET_GetIP(pPoint2, pPt3, dZ)
                If Not pPointMid2 Is Nothing Then
                    If pProxOp.ReturnDistance(pPointMid2) < dFuzz Then
                        pPointColl2.AddPoint(pPointMid2)
                    End If
                End If

                pPointMid3 = ET_GetIP(pPt3, pPoint1, dZ)
                If Not pPointMid3 Is Nothing Then
                    If pProxOp.ReturnDistance(pPointMid3) < dFuzz Then
                        pPointColl2.AddPoint(pPointMid3)
                    End If
                End If

                ' Two accepted points form one contour segment. More than two, as when the level
                ' runs through a vertex shared by two edges, go through ET_CheckForPathErrors
                ' first. Fewer than two add nothing.
                If pPointColl2.PointCount = 2 Then
                    pPathNew = pPointColl2
                    ' A zero-length path, for example two crossings at the same spot, is not
                    ' added.
                    If pPathNew.Length > 0 Then
                        pPolyColl.AddGeometry(pPathNew)
                        pPolyCollCopy.AddGeometry(pPathNew)
                    End If
                ElseIf pPointColl2.PointCount > 2 Then
                    pPointColl2 = PointStructs.ET_CheckForPathErrors(pPointColl2, c_sMsgPathErrors)
                    pPathNew = pPointColl2
                    If pPathNew.Length > 0 Then
                        pPolyColl.AddGeometry(pPathNew)
                        pPolyCollCopy.AddGeometry(pPathNew)
                    End If
                End If

NextKeyGeop:
                pFeature = pFeatureCur.NextFeature()
                nCounter += 1
            Loop
            ' All collected segments are merged into one polyline. If that fails, the temporary
            ' class is deleted and Nothing is returned.
            pPolyline = PointStructs.ET_PolylineFromGeomColl(pPolyColl)
            If pPolyline Is Nothing Then WorkspaceTypeResolver.ET_DelFC(pOutFC) : Return Nothing
            ' The whole contour is stored as a single feature through the reused buffer.
            pTargetFeatBuf.Shape = pPolyline
            Dim vOID As Object
            vOID = pTargetFeatCur.InsertFeature(pTargetFeatBuf)

            'add the boundary lines of the polygon
            Dim pPolylineBoundColl As IGeometryCollection
            ' Each ring of the boundary polygon is inserted as its own line feature, so the cut
            ' step sees the contour and every ring as separate lines.
            pPolylineBoundColl = ET_PolylineCollectionFromPolygon(pBoundPg)
            For nCounter = 0 To pPolylineBoundColl.GeometryCount - 1
                pPolyline = pPolylineBoundColl.Geometry(nCounter)
                pTargetFeatBuf.Shape = pPolyline
                vOID = pTargetFeatCur.InsertFeature(pTargetFeatBuf)
            Next nCounter

            Dim sName As String
            Dim nStartUID As Integer
            sName = ""
            nStartUID = 0
            ' Flush writes the buffered inserts before ET_FCLineCut reads pOutFC. Without it, rows
            ' still held by the insert cursor could be absent from the cut.
            pTargetFeatCur.Flush()
            'now cut lines
            pCutFC = ConversionFlags.ET_FCLineCut(pOutFC, sOutFName, True, dFuzz, 1000, sName, nStartUID)
            Return pCutFC
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, m_ErrorLogFile, False)
            Return Nothing
        Finally
            ' ET_DelFC also runs after a successful cut, so pOutFC is only ever a scratch class.
            ' When its creation failed, ET_DelFC is called with Nothing.
            WorkspaceTypeResolver.ET_DelFC(pOutFC)
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatBuf)
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatCur)
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur)
        End Try
    End Function
    '{Look for intersection point at point elevation}
    Public Function ET_GetIP(ByVal p1 As IPoint, ByVal p2 As IPoint, ByVal lev As Double, Optional ByVal bZ As Boolean = False) As IPoint
        ' Finds where the line through p1 and p2 reaches z = lev by solving t = (lev - z1) / (z2 -
        ' z1) and moving t along the plan vector. Example: p1 (0, 0, 10), p2 (10, 0, 20) and lev
        ' 15 give t = 0.5 and the point (5, 0). t is not limited to 0..1, so a level outside the
        ' edge's z range gives a point beyond the edge.
        Try

            Dim x1, x2 As Double
            Dim y1, y2 As Double
            Dim z1, z2 As Double

            x1 = p1.X
            y1 = p1.Y
            z1 = p1.Z
            x2 = p2.X
            y2 = p2.Y
            z2 = p2.Z
            Dim a As Double
            a = x2 - x1
            Dim b As Double
            b = y2 - y1
            Dim c As Double
            c = z2 - z1

            Dim t As Double

            ' A horizontal edge has no single crossing, so Nothing is returned. Callers test for
            ' Nothing before using the point.
            If c = 0 Then
                Return Nothing
            End If
            t = (lev - z1) / c

            Dim x3, y3 As Double

            x3 = x1 + t * a
            y3 = y1 + t * b
            Dim pIP As IPoint
            pIP = New PointClass
            pIP.PutCoords(x3, y3)
            ' Only with bZ is the point made Z-aware and given z = lev. ET_GetVolume and
            ' ET_VolSmallPyr ask for this so their crossing points carry the level's height.
            If bZ Then
                Dim pz As IZAware
                pz = pIP : pz.ZAware = True
                pIP.Z = lev
            End If
            Return pIP

        Catch ex As Exception
            ' Any exception, such as a point without z, also yields Nothing, which callers cannot
            ' tell apart from a horizontal edge.
            Return Nothing
        End Try
    End Function
    '{Calculate volume of triangle or tetrahedron below lev}
    Public Function ET_TINVolume(ByVal pSurfaceFC As IFeatureClass, ByVal dLevel As Double, _
                                 ByRef dVolBelow As Double, ByRef dVolAbove As Double, _
                                  ByRef dABelow As Double, ByRef dAAbove As Double, _
                                 ByVal sTit As String) As Boolean
        ' Sums ET_GetVolume's results over the triangles of pSurfaceFC into the four ByRef totals.
        ' It returns True only when the loop finished without a cancel or an error.
        Dim pPointColl As IPointCollection, dVolAb As Double, dVolBel As Double
        Dim dAArea As Double, dBArea As Double, pArea As IArea
        Dim bRes As Boolean

        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pStepPro As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim pFeature As IFeature
        Dim pFeatureCur As IFeatureCursor = Nothing
        Dim pPoly As IPolygon
        Dim nCounter As Integer
        Dim i As Long
        Dim bCont As Boolean
        Try

            ' i is a step marker. The Catch block logs its last value so a failure can be placed
            ' in the loop or before it.
            i = 1
            Dim pGeoDS As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pGeoDS = pSurfaceFC
            pSpatRef = pGeoDS.SpatialReference

            Dim nCount As Integer
            nCount = pSurfaceFC.FeatureCount(Nothing)
            If nCount = 0 Then
                LogFile.ET_WriteLogEntry(c_sMsgNoFeatures, m_ErrorLogFile, False)
                Return False
            End If
            ' Unlike the export functions, this one opens a progress dialog with no silent option
            ' once features exist; the dialog is cleared in Finally.
            bCont = ArcGisHelpers.ET_setProgDlg(pProgDlg, pStepPro, pTrackCancel, nCount, 1, sTit, c_sMsgCalcVol, True)
            i = 12
            Dim nZFieldIndex As Integer
            nZFieldIndex = 0
            pFeatureCur = pSurfaceFC.Search(Nothing, False)
            pFeature = pFeatureCur.NextFeature
            nCounter = 0
            i = 14
            ' The totals are zeroed before the loop, so after a cancel or an error they hold the
            ' partial sums of the triangles processed so far.
            dVolAbove = 0
            dVolBelow = 0
            dABelow = 0
            dAAbove = 0
            Do Until pFeature Is Nothing
                If pFeature Is Nothing Then GoTo next_feature
                pPoly = pFeature.ShapeCopy
                ' pArea is taken before the empty check. Its Area is the triangle's planar area
                ' and is passed to ET_GetVolume as dTriArea.
                pArea = pPoly
                If pPoly.IsEmpty Then GoTo next_feature
                i = 2

                pStepPro.Message = nCounter & c_sMsgProcessingStatement & nCount & c_sMsgFeats
                bCont = pTrackCancel.Continue
                pStepPro.Step()
                If Not bCont Then Exit Do
                ' The area outputs are reset for each triangle because ET_GetVolume leaves them
                ' untouched for a triangle lying flat in the level and only adds dFlatArea to one
                ' of them.
                dBArea = 0 : dAArea = 0
                pPointColl = pPoly
                bRes = ET_GetVolume(pPointColl, pArea.Area, dLevel, dVolBel, dVolAb, dBArea, dAArea)
                If bRes = True Then
                    ' Each triangle's volumes are rounded to six decimals before they are added,
                    ' while areas are added unrounded. A triangle for which ET_GetVolume fails
                    ' adds nothing.
                    dVolAbove = dVolAbove + Round(dVolAb, 6)
                    dVolBelow = dVolBelow + Round(dVolBel, 6)
                    dABelow = dABelow + dBArea
                    dAAbove = dAAbove + dAArea
                End If
                i = 29
next_feature:
                pFeature = pFeatureCur.NextFeature
                nCounter += 1
            Loop
            i = 3
            ' A cancel is logged and reported as False, but the ByRef totals keep the partial
            ' sums.
            If Not bCont Then
                LogFile.ET_WriteLogEntry(c_sMsgUserBreak, m_ErrorLogFile, False)
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Here the second argument to ET_WriteLogEntry is c_sL_Code followed by the step
            ' marker, not m_ErrorLogFile.
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, c_sL_Code & CStr(i), False)
            Return False
        Finally
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur)
            bCont = ArcGisHelpers.ET_clrProgDlg(pProgDlg, pStepPro, pTrackCancel)
        End Try
    End Function
    '{Check for TIN above cut level}
    Public Function ET_IsVolAbove(ByVal pSurfaceFC As IFeatureClass, ByVal pInPolygon As IPolygon, ByVal dLevel As Double) As Boolean
        ' Decides whether the surface lies above dLevel at one point inside pInPolygon by
        ' interpolating the z of a triangle under that point.
        Dim nStep As Integer
        Dim pFeatureCur As IFeatureCursor = Nothing
        Dim pFeature As IFeature, pPoly As IPolygon, pPointColl As IPointCollection, pPtM As IPoint
        Dim sTin As String, nCounter As Integer, nCount As Integer, dMidZ As Double
        Try
            'check if TIN is above level dLevel for given polygon
            Dim pInPolygon4 As IPolygon4
            pInPolygon4 = pInPolygon
            ' ET_GetPointInPolygon gives a single point inside the polygon, and only the triangles
            ' intersecting that point are searched.
            pPtM = GeometryTools.ET_GetPointInPolygon(pInPolygon4)
            Dim pSpsRel As ISpatialFilter
            pSpsRel = New SpatialFilter
            With pSpsRel
                .Geometry = pPtM
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pSurfaceFC.ShapeFieldName
            End With
            nStep = 1
            nCount = pSurfaceFC.FeatureCount(pSpsRel)
            ' When no triangle lies under the point, this is logged and treated as not above.
            If nCount = 0 Then
                LogFile.ET_WriteLogEntry(c_sMsgNoFeatures, m_ErrorLogFile, False)
                Return False
            End If
            Dim nMCount As Integer
            nCounter = 0
            pFeatureCur = pSurfaceFC.Search(pSpsRel, False)
            pFeature = pFeatureCur.NextFeature
            nMCount = 0
            nStep = 14
            Do Until pFeature Is Nothing
                If pFeature Is Nothing Then GoTo next_feature
                pPoly = pFeature.ShapeCopy

                If pPoly.IsEmpty Then GoTo next_feature
                pPointColl = pPoly
                ' The triangle is passed to ET_PointGetZ as a T-string, so both functions must use
                ' the same separators, c_sQ_T_Des1 and c_sQ_T_Des2.
                sTin = ET_GetTString(pPointColl)
                dMidZ = ET_PointGetZ(pPtM, sTin)
                ' The first non-empty triangle decides, and a point exactly at dLevel counts as
                ' not above. When the point lies on a shared edge, the triangle the cursor returns
                ' first is used.
                If dMidZ > dLevel Then
                    Return True
                Else
                    Return False
                End If
next_feature:
                pFeature = pFeatureCur.NextFeature
                nMCount += 1
            Loop
            ' Reached only when every matching feature had an empty shape.
            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, c_sL_Code & CStr(nStep), False)
            Return False
        Finally
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur)
        End Try
    End Function
    '{Calculate volume of part of tetrahedron above or below lev}
    Public Function ET_GetVolume(ByVal pColl As IPointCollection, ByVal dTriArea As Double, ByVal dLevel As Double, _
                                 ByRef dVolBelow As Double, ByRef dVolAbove As Double, _
                                 ByRef dABelow As Double, ByRef dAAbove As Double) As Boolean

        '{Get the volume of the object above or below the z level (for whole envelopes or triangles)}
        Try

            ' dFlatArea is set only when the whole triangle lies in the level, and it is added to
            ' one side's area at the end.
            Dim dFlatArea As Double = 0
            Dim pPoint1 As IPoint
            Dim pPoint2 As IPoint
            Dim pPoint3 As IPoint

            Dim V As Double
            Dim hi As Double
            Dim dx, dy, dz1, dz2 As Double
            Dim Ra, Rb, Rc, x4 As Double
            Dim dSurfVol, dPrismVol As Double
            Dim dArea2, dArea1 As Double
            Dim dP1Z, dP2Z, dP3Z As Double

            ' Only the first three ring points are read, so pColl must be a triangle; the closing
            ' point is ignored.
            pPoint1 = pColl.Point(0)
            pPoint2 = pColl.Point(1)
            pPoint3 = pColl.Point(2)
            dP1Z = pPoint1.Z
            dP2Z = pPoint2.Z
            dP3Z = pPoint3.Z
            Ra = dLevel - dP1Z
            Rb = dLevel - dP2Z
            Rc = dLevel - dP3Z
            ' The vertices are sorted by z into pMin, pMid and pMax, so each case below needs only
            ' one layout. On equal z values the earlier point in the If order wins, and each point
            ' takes exactly one role.
            Dim pMin As IPoint, dMinZ As Double, pMax As IPoint, dMaxZ As Double, pMid As IPoint, dMidZ As Double
            Dim pIPm1 As IPoint, pIPm2 As IPoint
            ' Example of the tie rule: z values 5, 3 and 5 take the second branch. Since dP1Z >=
            ' dP3Z there, pPoint1 becomes pMax and pPoint3 becomes pMid.
            If dP1Z <= dP2Z And dP1Z <= dP3Z Then
                dMinZ = dP1Z
                pMin = pPoint1
                If dP2Z >= dP3Z Then
                    dMaxZ = dP2Z
                    dMidZ = dP3Z
                    pMax = pPoint2
                    pMid = pPoint3
                Else
                    dMaxZ = dP3Z
                    dMidZ = dP2Z
                    pMax = pPoint3
                    pMid = pPoint2
                End If
            ElseIf dP2Z <= dP1Z And dP2Z <= dP3Z Then
                dMinZ = dP2Z
                pMin = pPoint2
                If dP1Z >= dP3Z Then
                    dMaxZ = dP1Z
                    dMidZ = dP3Z
                    pMax = pPoint1
                    pMid = pPoint3
                Else
                    dMaxZ = dP3Z
                    dMidZ = dP1Z
                    pMax = pPoint3
                    pMid = pPoint1
                End If
            Else
                dMinZ = dP3Z
                pMin = pPoint3
                If dP1Z >= dP2Z Then
                    dMaxZ = dP1Z
                    dMidZ = dP2Z
                    pMax = pPoint1
                    pMid = pPoint2
                Else
                    dMaxZ = dP2Z
                    dMidZ = dP1Z
                    pMax = pPoint2
                    pMid = pPoint1
                End If
            End If
            ' With all three z values at the level there is no volume on either side, and the
            ' ByRef area outputs are left as passed in.
            If dMinZ = dLevel And dMaxZ = dLevel And dMidZ = dLevel Then
                'triangle lies in the level
                V = 0
                dVolBelow = 0
                dVolAbove = 0
                dFlatArea = dTriArea
            ElseIf dMinZ >= dLevel Then
                'whole triangle above the level
                dx = pMax.X - pMid.X
                dy = pMax.Y - pMid.Y
                If dMaxZ = dLevel And dMidZ = dLevel Then
                    V = (dTriArea * (dMinZ - dLevel)) / 3
                    dVolBelow = 0
                    dVolAbove = V
                Else
                    dz1 = Sqrt(dx * dx + dy * dy)
                    ' With bZ False the distance is measured in plan, which makes dz2 the plan
                    ' height of the triangle over that base.
                    dz2 = ET_PointLineZDistance(pMin, pMax, pMid, False)
                    ' dz1 is the plan length of the pMid-pMax edge and dz2 is the plan distance of
                    ' pMin from that line, so dz1·dz2/2 is the plan area of the triangle. dSurfVol
                    ' is therefore the plan area times the mean rise of the three vertices above
                    ' pMin. Example: plan area 6 with rises 0, 1 and 2 gives 6·3/3 = 6.
                    dSurfVol = dz1 * (Abs(dMinZ - dMaxZ) + Abs(dMinZ - dMidZ)) * dz2 / 6 'calc dSurfVol
                    ' This is the prism between the level and the lowest vertex. Adding dSurfVol
                    ' gives the plan area times (mean vertex z - level). Example: z 11, 12 and 13
                    ' over level 10 on plan area 6 gives 6 + 6 = 12 = 6·(12 - 10).
                    dPrismVol = Abs(dTriArea * (dMinZ - dLevel))
                    V = dPrismVol + dSurfVol
                    dVolBelow = 0
                    dVolAbove = V
                End If
                ' ET_area is called with True on the three vertices, so the area above may differ
                ' from dTriArea, the planar area supplied by the caller.
                dABelow = 0
                dAAbove = GeometryTools.ET_area(pMin, pMax, pMid, True)

            ElseIf dMaxZ <= dLevel Then
                'whole triangle below the level
                dx = pMin.X - pMid.X
                dy = pMin.Y - pMid.Y
                If dMinZ = dLevel And dMidZ = dLevel Then
                    V = (dTriArea * (dMaxZ - dLevel)) / 3
                    dVolBelow = Abs(V)
                    dVolAbove = 0
                Else
                    dz1 = Sqrt(dx * dx + dy * dy)
                    dz2 = ET_PointLineZDistance(pMax, pMin, pMid, False)
                    ' Here the rises become depths below pMax, so dSurfVol is the plan area times
                    ' the mean depth of the vertices below pMax.
                    dSurfVol = dz1 * (Abs(dMaxZ - dMinZ) + Abs(dMaxZ - dMidZ)) * dz2 / 6 'calc dSurfVol
                    ' dPrismVol is the prism from pMax up to the level, and adding dSurfVol gives
                    ' the plan area times (level - mean z). Example: z 7, 8 and 9 below level 10
                    ' on plan area 6 give 6·1 + 6·(2+1)/3 = 12 = 6·(10 - 8).
                    dPrismVol = Abs(dTriArea * (dMaxZ - dLevel))
                    V = dPrismVol + dSurfVol
                    dVolBelow = Abs(V)
                    dVolAbove = 0
                End If

                dABelow = GeometryTools.ET_area(pMin, pMax, pMid, True)
                dAAbove = 0
            Else
                'triangle intersected by level -> boundary lines
                hi = Abs(dLevel - dMinZ)
                dx = pMax.X - pMid.X
                dy = pMax.Y - pMid.Y
                dz1 = Sqrt(dx * dx + dy * dy)
                dz2 = ET_PointLineZDistance(pMin, pMax, pMid, False)
                ' The surface and prism volumes are measured from pMin exactly as in the case
                ' above the level. The sign rules below decide which side each describes.
                dSurfVol = dz1 * (Abs(dMinZ - dMaxZ) + Abs(dMinZ - dMidZ)) * dz2 / 6 'calc dSurfVol
                dPrismVol = Abs(dTriArea * (dMinZ - dLevel))
                ' x4 is the corner pyramid cut off by the level around the single vertex on the
                ' far side of the level. It is pMin when dMidZ is above the level, otherwise pMax.
                x4 = ET_VolSmallPyr(pMin, pMax, pMid, dLevel)
                If dMidZ > dLevel Then
                    ' Only pMin lies below the level here. dSurfVol - dPrismVol is the volume between
                    ' the surface and the level with sign (above minus below). Adding back the
                    ' corner pyramid x4, which is all of the part below, leaves the part above.
                    ' Example: plan area 6, z 9, 12 and 15, level 10 gives dPrismVol = 6·1 = 6 and
                    ' dSurfVol = 6·(6+3)/3 = 18, so the net volume is 12 and above is 12 + x4.
                    V = dSurfVol - dPrismVol + x4
                    dVolBelow = Abs(x4)
                    dVolAbove = Abs(V)

                    ' Both crossing points lie on the edges leaving pMin and carry z = dLevel
                    ' because bZ is True.
                    pIPm1 = ET_GetIP(pMin, pMid, dLevel, True)
                    pIPm2 = ET_GetIP(pMin, pMax, dLevel, True)
                    ' The part on pMin's side is the triangle pMin-pIPm1-pIPm2. The rest is a
                    ' quadrilateral, split into the triangles pMid-pIPm1-pIPm2 and
                    ' pMax-pMid-pIPm2.
                    dABelow = GeometryTools.ET_area(pMin, pIPm1, pIPm2, True)
                    dArea2 = GeometryTools.ET_area(pMid, pIPm1, pIPm2, True)
                    dArea1 = GeometryTools.ET_area(pMax, pMid, pIPm2, True)
                    dAAbove = dArea2 + dArea1
                Else
                    If dMidZ = dLevel Then
                        dVolAbove = Abs(x4)
                        ' Only pMax lies above the level here. dPrismVol - dSurfVol is the prism from
                        ' pMin up to the level minus the surface volume above pMin, which is below
                        ' minus above. Adding the top pyramid x4, which is all of the part above,
                        ' leaves the part below. Both branches of this If compute the same values.
                        dVolBelow = Abs(dPrismVol - dSurfVol + x4)
                    Else
                        dVolAbove = Abs(x4)
                        dVolBelow = Abs(dPrismVol - dSurfVol + x4)
                    End If
                    ' This mirrors the branch above. The cut triangle sits at pMax, and the
                    ' quadrilateral toward pMin is split into two triangles.
                    pIPm1 = ET_GetIP(pMid, pMax, dLevel, True)
                    pIPm2 = ET_GetIP(pMin, pMax, dLevel, True)
                    dAAbove = GeometryTools.ET_area(pMax, pIPm1, pIPm2, True)
                    dArea2 = GeometryTools.ET_area(pMid, pIPm1, pIPm2, True)
                    dArea1 = GeometryTools.ET_area(pMin, pMid, pIPm2, True)
                    dABelow = dArea2 + dArea1
                End If
            End If

            ' For a triangle in the level, both areas start at zero when called from ET_TINVolume,
            ' so the tie sends dFlatArea to dAAbove. Example: a flat triangle of area 4 gives
            ' dABelow 0 and dAAbove 4.
            If dABelow > dAAbove Then
                dABelow = dABelow + dFlatArea
            Else
                dAAbove = dAAbove + dFlatArea
            End If

            Return True
        Catch ex As Exception
            ' The fixed tag F_ET_GetVolume is passed as the second argument. Returning False tells
            ' ET_TINVolume to skip this triangle.
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, "F_ET_GetVolume", False)
            Return False
        End Try
    End Function
    '{Calculate volume of acute tetrahedron}
    Public Function ET_VolSmallPyr(ByVal pMin As IPoint, ByVal pMax As IPoint, ByVal pMid As IPoint, ByVal dLevel As Double) As Double
        'return volume of small pyramid
        Try

            ' Returns the volume of the small pyramid that the level cuts off around the single
            ' vertex on its far side, computed as base area times height over three.
            Dim dZHigh, d1, d2, dZLow, dBaseArea As Double
            Dim pAr1, pAr2 As IPoint
            Dim dZMid As Double

            ' dZLow, dZMid and dZHigh are the z values of the lowest, middle and highest vertex. The caller
            ' must pass the points in that order and with the level strictly between the lowest
            ' and the highest.
            dZLow = pMin.Z
            dZMid = pMid.Z
            dZHigh = pMax.Z
            ' d1 is the height of the level above the lowest vertex and d2 its depth below the
            ' highest; each is the height of one possible pyramid.
            d1 = Abs(dLevel - dZLow)
            d2 = Abs(dLevel - dZHigh)

            ' With the middle vertex above the level, pMin is alone below it, and its pyramid has
            ' as base the triangle of pMin and the two crossings on its edges. Example: a base
            ' area of 0.25 and d1 = 1 give 0.25·1/3 ≈ 0.083.
            If dZMid > dLevel Then
                pAr1 = ET_GetIP(pMin, pMid, dLevel, True)
                pAr2 = ET_GetIP(pMin, pMax, dLevel, True)
                dBaseArea = GeometryTools.ET_area(pMin, pAr1, pAr2, False)

                ET_VolSmallPyr = dBaseArea * d1 / 3
            Else
                ' Otherwise pMax is alone above the level, and the pyramid is taken around pMax
                ' with height d2.
                pAr1 = ET_GetIP(pMax, pMid, dLevel, True)
                pAr2 = ET_GetIP(pMax, pMin, dLevel, True)
                dBaseArea = GeometryTools.ET_area(pMax, pAr1, pAr2, False)

                ET_VolSmallPyr = dBaseArea * d2 / 3
            End If
        Catch ex As Exception
            ' A failure returns 0, which ET_GetVolume uses as an empty pyramid.
            Return 0
        End Try
    End Function
    '{Get T-String of triangle with points representing triangle edges}
    Public Function ET_GetTString(ByVal pCol As IPointCollection) As String
        ' Builds the T-string that ET_IsVolAbove passes to ET_PointGetZ, which parses it back into
        ' coordinates.
        Dim pPoint As IPoint, dX As Double, dY As Double, dZ As Double
        Dim sAux As String = String.Empty
        'Get TString from triangle
        Try

            ' Every point of the collection is written, including a closing point equal to the
            ' first. Each point is x, y and z separated by c_sQ_T_Des1, with c_sQ_T_Des2 between
            ' points. Fewer than three points give an empty string.
            If pCol.PointCount >= 3 Then
                For nn As Integer = 0 To pCol.PointCount - 1
                    pPoint = pCol.Point(nn)
                    dX = pPoint.X : dY = pPoint.Y : dZ = pPoint.Z
                    If nn = 0 Then
                        ' CStr uses the current culture, and ET_PointGetZ reads the values back
                        ' with CDbl under the same culture. The string therefore round-trips only
                        ' within one culture setting.
                        sAux = CStr(dX) & c_sQ_T_Des1 & CStr(dY) & c_sQ_T_Des1 & CStr(dZ)
                    Else
                        sAux = sAux & c_sQ_T_Des2 & CStr(dX) & c_sQ_T_Des1 & CStr(dY) & c_sQ_T_Des1 & CStr(dZ)
                    End If
                Next nn
            Else
                Return String.Empty
            End If
            Return sAux
        Catch ex As Exception
            ' Errors, such as a point without z, give an empty string. ET_PointGetZ then fails to
            ' parse it and falls back to its own default.
            Return String.Empty
        End Try
    End Function
    '{Calculate ZDistance of two point features}
    Public Function ET_PointZDistance(ByVal tp1 As IPoint, ByVal tp2 As IPoint) As Double
        ' Returns the straight 3D distance between the points, treating the z of a point that is
        ' not Z-aware as 0. Example: (0, 0, 0) and (3, 4, 12) give sqrt(9 + 16 + 144) = 13.
        Try

            Dim x1, y1, z1 As Double
            Dim x2, y2, z2 As Double
            Dim dx, dy, dz As Double
            Dim dA, dh As Double
            Dim pz As IZAware

            x1 = tp1.X
            y1 = tp1.Y
            pz = tp1
            If pz.ZAware = True Then
                z1 = tp1.Z
            Else
                z1 = 0
            End If
            x2 = tp2.X
            y2 = tp2.Y
            pz = tp2
            If pz.ZAware = True Then
                z2 = tp2.Z
            Else
                z2 = 0
            End If

            dx = x2 - x1
            dy = y2 - y1
            dz = z2 - z1
            dA = dx * dx + dy * dy + dz * dz
            dh = Sqrt(dA)

            ET_PointZDistance = dh
        Catch ex As Exception
            ' Returning Nothing from a Double function gives 0, so an error looks like a zero
            ' distance.
            Return Nothing
        End Try
    End Function
    '{Calculate distance of pt0 to line determined by pt1 and pt2}
    Public Function ET_PointLineZDistance(ByVal tp0 As IPoint, ByVal tp1 As IPoint, ByVal tp2 As IPoint, Optional ByVal bZ As Boolean = True) As Double
        Dim x0 As Double, y0 As Double, z0 As Double
        Dim x1 As Double, y1 As Double, z1 As Double
        Dim x2 As Double, y2 As Double, z2 As Double, dD As Double, dU As Double
        Dim dp As Double, ut As Double, dUs As Double
        Dim dDX As Double, dDY As Double, dDZ As Double

        Try

            x0 = tp0.X
            y0 = tp0.Y
            z0 = tp0.Z

            x1 = tp1.X
            y1 = tp1.Y
            z1 = tp1.Z

            x2 = tp2.X
            y2 = tp2.Y
            z2 = tp2.Z

            ' With bZ False all z values become 0 and the distance is measured in plan;
            ' ET_GetVolume calls it this way.
            If bZ = False Then z0 = 0 : z1 = 0 : z2 = 0

            'calculate distance betw tp1 and tp2
            dDX = x2 - x1
            dDY = y2 - y1
            dDZ = z2 - z1
            dD = dDX * dDX + dDY * dDY + dDZ * dDZ
            ' Coincident tp1 and tp2 define no line, and the distance is reported as 0.
            If dD = 0 Then ET_PointLineZDistance = 0 : Exit Function

            'calculate distance between pt. of normal and base point
            dp = dDX * (x1 - x0) + dDY * (y1 - y0) + dDZ * (z1 - z0)
            ' ut is minus the projection parameter of tp0 on the line, so (x1 - x0 - dDX·ut, ...)
            ' is the vector from tp0 to its foot point. Example: tp0 (0, 2), tp1 (0, 0) and tp2
            ' (4, 0) give dD = 16, dp = 0, ut = 0 and dU = 4, so the distance is 2.
            ut = dp / dD

            dU = (x1 - x0 - dDX * ut) * (x1 - x0 - dDX * ut) + (y1 - y0 - dDY * ut) * (y1 - y0 - dDY * ut) + (z1 - z0 - dDZ * ut) * (z1 - z0 - dDZ * ut)
            dUs = Sqrt(dU)

            ET_PointLineZDistance = dUs
        Catch ex As Exception
            ' As in ET_PointZDistance, Nothing becomes 0 for a Double.
            Return Nothing
        End Try
    End Function
    '{Get z value of point within a triangle given as T-String}
    Public Function ET_PointGetZ(ByVal pPoint As IPoint, ByVal pString As String) As Double
        ' z1 is declared outside the Try so the Catch can return it. If parsing fails before z1 is
        ' set, the result is 0.
        Dim t As Double, m As Double, z As Double
        Dim sTab() As String
        Dim z1 As Double
        Try

            Dim x1 As Double, y1 As Double
            Dim x2 As Double, y2 As Double, z2 As Double
            Dim x3 As Double, y3 As Double, z3 As Double
            Dim x4 As Double, y4 As Double

            Dim sTempX As String, sTempY As String, sTempZ As String

            x4 = pPoint.X
            y4 = pPoint.Y

            ' Only the first three point strings are used, so a fourth closing point from
            ' ET_GetTString is ignored. Fewer than three points make the indexing throw, and the
            ' Catch returns z1.
            sTab = Split(pString, c_sQ_T_Des2, -1, CompareMethod.Binary)
            sTempX = sTab(0)
            sTempY = sTab(1)
            sTempZ = sTab(2)
            sTab = Split(sTempX, c_sQ_T_Des1, 3, CompareMethod.Binary)
            x1 = CDbl(sTab(0))
            y1 = CDbl(sTab(1))
            z1 = CDbl(sTab(2))
            sTab = Split(sTempY, c_sQ_T_Des1, 3, CompareMethod.Binary)
            x2 = CDbl(sTab(0))
            y2 = CDbl(sTab(1))
            z2 = CDbl(sTab(2))
            sTab = Split(sTempZ, c_sQ_T_Des1, 3, CompareMethod.Binary)
            x3 = CDbl(sTab(0))
            y3 = CDbl(sTab(1))
            z3 = CDbl(sTab(2))

            ' First and second points with the same x would give a zero in the divisor, so the
            ' first and third points are swapped. If the third point has that x too, the check
            ' below falls back to z1.
            If x2 = x1 Then
                sTab = Split(sTempZ, c_sQ_T_Des1, 3, CompareMethod.Binary)
                x1 = CDbl(sTab(0))
                y1 = CDbl(sTab(1))
                z1 = CDbl(sTab(2))
                sTab = Split(sTempX, c_sQ_T_Des1, 3, CompareMethod.Binary)
                x3 = CDbl(sTab(0))
                y3 = CDbl(sTab(1))
                z3 = CDbl(sTab(2))
            End If

            Dim a As Double
            a = x2 - x1
            Dim b As Double
            b = y2 - y1
            Dim c As Double
            c = z2 - z1

            Dim d As Double
            d = x3 - x1
            Dim e As Double
            e = y3 - y1
            Dim f As Double
            f = z3 - z1

            Dim g As Double
            g = x3 - x2
            Dim h As Double
            h = y3 - y2
            Dim k As Double
            k = z3 - z2
            ' The plane z = t·x + m·y + z0 through the three points is solved from c = t·a + m·b
            ' and f = t·d + m·e. b·d - e·a is zero when the three points are collinear in plan;
            ' then there is no unique plane and z1 is returned.
            If (a * (b * d - e * a)) = 0 Or (b * d - e * a) = 0 Then
                Return z1
            End If

            ' Example: points (0, 0, 0), (1, 0, 1) and (0, 1, 2) give b·d - e·a = -1, m = 2, t = 1
            ' and z0 = 0, so the point (0.5, 0.5) gets z = 1.5.
            t = (c * (b * d - e * a) - b * (c * d - f * a)) / (a * (b * d - e * a))

            m = (c * d - f * a) / (b * d - e * a)

            z = z1 - t * x1 - m * y1
            Return t * x4 + m * y4 + z
        Catch ex As Exception
            Return z1
        End Try
    End Function
    '{Create TIN boundary lines}
    Public Function ET_TINNodesFromPolygon(ByVal pSurfaceFC As IFeatureClass, ByVal sOutFName As String, _
                                       ByVal sStatus As String, ByVal pInPolygon As IPolygon, _
                                       ByVal sDesc As String) As IPointCollection
        ' Collects z points for pInPolygon from three sources into one multipoint, draws each on
        ' the map with its z as label and returns the multipoint.
        Dim pSpatialRel As ISpatialFilter
        Dim pFeatureCur0 As IFeatureCursor = Nothing
        Dim pFeatureCur1 As IFeatureCursor = Nothing
        Dim pOutFC As IFeatureClass = Nothing
        Dim pFCPBL As IFeatureClass = Nothing
        Dim pFCVert As IFeatureClass = Nothing
        Dim pFeature As IFeature, pFeature0 As IFeature, pNewFeature As IFeature
        Dim pPoint As IPoint
        Dim pPolygon0 As IPolygon
        Dim pRelOp As IRelationalOperator
        Dim pTP0 As ITopologicalOperator
        Dim pPointIP As IPoint
        Dim dZVal As Double
        Dim pZAware As IZAware
        Dim p2DZ As IPoint
        Dim nStep0 As Integer
        Try
            Dim pGeoDS As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pGeoDS = pSurfaceFC
            pSpatRef = pGeoDS.SpatialReference

            ' Project changes pInPolygon itself, so afterwards the caller's polygon is in the
            ' surface's spatial reference.
            pInPolygon.Project(pSpatRef)
            Dim pEnvelope As IEnvelope
            pEnvelope = pInPolygon.Envelope

            Dim pPointColl0 As IPointCollection
            pPointColl0 = pInPolygon
            Dim pSearchPointColl As IPointCollection
            ' The polygon's vertices are copied into a multipoint that serves both as the search
            ' geometry and as the list of vertices still without a z.
            pSearchPointColl = New Multipoint
            Dim nm As Integer
            For nm = 0 To pPointColl0.PointCount - 1
                pSearchPointColl.AddPoint(pPointColl0.Point(nm))
            Next nm
            Dim nPC0c As Integer
            nPC0c = pPointColl0.PointCount

            pSpatialRel = New SpatialFilter
            With pSpatialRel
                .Geometry = pSearchPointColl
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pSurfaceFC.ShapeFieldName
            End With
            Dim nF As Integer
            pFeatureCur0 = pSurfaceFC.Search(pSpatialRel, False)
            pFeature0 = pFeatureCur0.NextFeature()
            nF = 0 : nStep0 = 1
            Dim pSearchPointColl2 As IPointCollection
            pSearchPointColl2 = New Multipoint

            'polygon vertices with z from the triangles containing them
            Do While Not pFeature0 Is Nothing
                pPolygon0 = pFeature0.Shape
                If pPolygon0.IsEmpty = False Then
                    pRelOp = pPolygon0
                    For nm = 0 To pSearchPointColl.PointCount - 1
                        pPoint = pSearchPointColl.Point(nm)
                        ' The first still-unmatched vertex that this triangle contains gets its z
                        ' interpolated from the triangle and is removed from the search list, so
                        ' no later triangle matches it again. Because of Exit For, one triangle
                        ' supplies z for at most one vertex.
                        If pRelOp.Contains(pPoint) = True Then
                            dZVal = ET_GetZFromTriangle(pPoint, pPolygon0)
                            p2DZ = New PointClass
                            p2DZ.PutCoords(pPoint.X, pPoint.Y)
                            p2DZ.Z = dZVal
                            pSearchPointColl2.AddPoint(p2DZ)
                            nF = nF + 1
                            ' Removing the point shifts later indices down, which is why the loop
                            ' exits right afterwards instead of continuing with nm.
                            pSearchPointColl.RemovePoints(nm, 1)
                            Exit For
                        End If
                    Next
                End If

                pFeature0 = pFeatureCur0.NextFeature()
            Loop

            nStep0 = 11
            nStep0 = 14
            nStep0 = 90
            WorkspaceTypeResolver.ET_DelFC(pOutFC)
            ' A Z-aware temporary line class holds the polygon's boundary and is later passed to
            ' ET_GetPolylineTINPoints as pInFC.
            pOutFC = FieldConverter.ET_FCExists(sOutFName, c_sDef_Temp_Line, c_sF_Polyline, pSpatRef, c_sP_AppendToLayer, True, False)
            If pOutFC Is Nothing Then Return Nothing

            pTP0 = pInPolygon
            Dim pPolylineBoundaryL As IPolyline, pZ2 As IZ
            pPolylineBoundaryL = pTP0.Boundary
            pZAware = pPolylineBoundaryL
            pZAware.ZAware = True
            pZ2 = pPolylineBoundaryL
            ' The boundary gets constant z 0 to match the Z-aware class. The z values of the
            ' crossing points read later come from the returned point features.
            pZ2.SetConstantZ(0)
            'pPolylineBoundaryL has z = 0
            pNewFeature = pOutFC.CreateFeature
            pNewFeature.Shape = pPolylineBoundaryL
            pNewFeature.Store()

            'now export the TIN edges crossing the boundary
            pFCPBL = ET_SelectExportEdgesETTIN(pSurfaceFC, sOutFName, pPolylineBoundaryL, c_sP_AppendToLayer, True, True)
            If pFCPBL Is Nothing Then
                Return Nothing
            End If

            'intersection points of the edges with the boundary
            pFCVert = ET_GetPolylineTINPoints(pOutFC, pFCPBL, sOutFName, c_sP_AppendToLayer, True)
            WorkspaceTypeResolver.ET_DelFC(pOutFC)
            WorkspaceTypeResolver.ET_DelFC(pFCPBL)

            If pFCVert Is Nothing Then
                Return Nothing
            End If

            ArcGisHelpers.ET_ReleaseObject(pFeatureCur0)
            pFeatureCur0 = pFCVert.Search(Nothing, False)
            pFeature = pFeatureCur0.NextFeature
            Do While Not pFeature Is Nothing
                If pFeature Is Nothing Then GoTo next_feature
                pSearchPointColl = pFeature.ShapeCopy
                pPoint = pSearchPointColl.Point(0)

                ' Crossing points without z are dropped, so only points with a usable height join
                ' the result.
                If PointStructs.ET_PointHasZ(pPoint, True) Then
                    dZVal = pPoint.Z
                    p2DZ = New PointClass
                    p2DZ.PutCoords(pPoint.X, pPoint.Y)
                    p2DZ.Z = dZVal
                    pSearchPointColl2.AddPoint(p2DZ)
                End If

next_feature:
                pFeature = pFeatureCur0.NextFeature
            Loop
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur0)
            WorkspaceTypeResolver.ET_DelFC(pFCVert)
            'add the TIN vertices inside the polygon
            pRelOp = pInPolygon

            ' This pass reads every triangle of the surface without a filter and adds each vertex
            ' inside the polygon, so a vertex shared by several triangles is added once per
            ' triangle.
            pFeatureCur0 = pSurfaceFC.Search(Nothing, False)
            pFeature = pFeatureCur0.NextFeature
            Do While Not pFeature Is Nothing
                If pFeature Is Nothing Then GoTo next_feature0
                pPolygon0 = pFeature.ShapeCopy
                If pPolygon0.IsEmpty Then GoTo next_feature0
                pPointColl0 = pPolygon0
                For nm = 0 To pPointColl0.PointCount - 1
                    pPointIP = pPointColl0.Point(nm)
                    If pRelOp.Contains(pPointIP) = True Then
                        dZVal = pPointIP.Z
                        p2DZ = New PointClass
                        p2DZ.PutCoords(pPointIP.X, pPointIP.Y)
                        p2DZ.Z = dZVal
                        pSearchPointColl2.AddPoint(p2DZ)
                    End If
                Next nm
next_feature0:
                pFeature = pFeatureCur0.NextFeature
            Loop

            For nm = 0 To pSearchPointColl2.PointCount - 1
                p2DZ = pSearchPointColl2.Point(nm)
                ' Every collected point is drawn on the map with its z as label before the
                ' multipoint is returned.
                MapDrawingHelpers.ETS_DrawSymbol(p2DZ, p2DZ.Z.ToString())
            Next nm

            nStep0 = 7
            Return pSearchPointColl2
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, c_sL_Code & CStr(nStep0), False)
            Return Nothing
        Finally
            ' Classes already deleted in the body are passed to ET_DelFC again here, as are
            ' classes that were never created.
            WorkspaceTypeResolver.ET_DelFC(pOutFC)
            WorkspaceTypeResolver.ET_DelFC(pFCPBL)
            WorkspaceTypeResolver.ET_DelFC(pFCVert)
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur1)
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur0)
        End Try
    End Function
    '{Get z value of a polygon triangle}
    Public Function ET_GetZFromTriangle(ByVal pPoint As IPoint, ByVal pPolygon As IPolygon) As Double
        ' Works like ET_PointGetZ but reads the triangle's points directly: it fits z = m·x + n·y
        ' + o through the three corners and evaluates that plane at pPoint.
        Dim z0 As Double
        Try

            Dim pPC As IPointCollection
            pPC = pPolygon

            Dim x0 As Double, y0 As Double
            Dim x1 As Double, y1 As Double, z1 As Double
            Dim x2 As Double, y2 As Double, z2 As Double
            Dim x3 As Double, y3 As Double

            x3 = pPoint.X
            y3 = pPoint.Y
            x0 = pPC.Point(0).X
            y0 = pPC.Point(0).Y
            z0 = pPC.Point(0).Z
            x1 = pPC.Point(1).X
            y1 = pPC.Point(1).Y
            z1 = pPC.Point(1).Z
            x2 = pPC.Point(2).X
            y2 = pPC.Point(2).Y
            z2 = pPC.Point(2).Z

            ' If the first two corners share x, the corners are rotated once, and if the new pair
            ' shares x too, once more. This makes a nonzero whenever any pair of corners differs
            ' in x.
            If x1 = x0 Then
                x0 = pPC.Point(1).X
                y0 = pPC.Point(1).Y
                z0 = pPC.Point(1).Z
                x1 = pPC.Point(2).X
                y1 = pPC.Point(2).Y
                z1 = pPC.Point(2).Z
                x2 = pPC.Point(0).X
                y2 = pPC.Point(0).Y
                z2 = pPC.Point(0).Z
                If x1 = x0 Then
                    x0 = pPC.Point(2).X
                    y0 = pPC.Point(2).Y
                    z0 = pPC.Point(2).Z
                    x1 = pPC.Point(0).X
                    y1 = pPC.Point(0).Y
                    z1 = pPC.Point(0).Z
                    x2 = pPC.Point(1).X
                    y2 = pPC.Point(1).Y
                    z2 = pPC.Point(1).Z
                End If
            End If
            Dim a, b As Double
            a = x1 - x0
            b = y1 - y0
            Dim c As Double
            c = z1 - z0

            Dim d As Double
            d = x2 - x0

            Dim e As Double
            e = y2 - y0
            Dim f As Double
            f = z2 - z0

            Dim g As Double
            g = x2 - x1

            Dim h As Double
            h = y2 - y1
            Dim k As Double
            k = z2 - z1

            ' A triangle that is collinear in plan, or whose three x values are all equal, has no
            ' usable plane, and the z of the first corner in the rotated order is returned.
            ' Example: corners (0, 0, 0), (1, 0, 1) and (0, 1, 2) give m = 1, n = 2 and o = 0, so
            ' (0.5, 0.5) gets 1.5.
            If (a * (b * d - e * a)) = 0 Or (b * d - e * a) = 0 Then
                Return z0
            End If

            Dim m, n As Double
            m = (c * (b * d - e * a) - b * (c * d - f * a)) / (a * (b * d - e * a))

            n = (c * d - f * a) / (b * d - e * a)
            Dim o As Double

            o = z0 - m * x0 - n * y0

            ET_GetZFromTriangle = m * x3 + n * y3 + o
        Catch ex As Exception
            ' z0 is declared outside the Try, so an error returns the first corner's z, or 0 if
            ' the error came before that was read.
            Return z0
        End Try
    End Function

    ''' <summary>
    ''' Writes each distinct edge of the triangles intersecting pSelGeom as a one-segment line into
    ''' the class from ET_FCExists and returns that class. It returns Nothing on failure or cancel.
    ''' </summary>
    Public Function ET_SelectExportEdgesETTIN(ByVal pSurfaceFC As IFeatureClass, ByVal sOutFName As String, _
                                            ByVal pSelGeom As IGeometry, ByVal sStatus As String, _
                                            ByVal bZ As Boolean, Optional ByVal bSilent As Boolean = False) As IFeatureClass
        '{Export edges of TIN}
        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pStepPro As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim pOutFC As IFeatureClass
        Dim pSpatialRel As ISpatialFilter
        Dim pInFeatCur As IFeatureCursor = Nothing
        Dim pFeature As IFeature

        Dim nCountEdges As Integer
        Dim pPolyline As IPolyline
        Dim pPolygon As IPolygon

        Dim pTargetFeatBuf As IFeatureBuffer = Nothing
        Dim pTargetFeatCur As IFeatureCursor = Nothing

        Dim pSegColl As ISegmentCollection
        Dim pSegment As ISegment
        Dim pSegCollPath As ISegmentCollection
        Dim pZAware As IZAware
        Dim nCount As Integer
        Dim nProgStep As Integer
        Dim bCont As Boolean
        Try
            Dim pGeoDS As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pSpatialRel = New SpatialFilter
            With pSpatialRel
                .Geometry = pSelGeom
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pSurfaceFC.ShapeFieldName
            End With
            pGeoDS = pSurfaceFC
            pSpatRef = pGeoDS.SpatialReference
            nCount = pSurfaceFC.FeatureCount(pSpatialRel)
            Dim sTit As String, sAux As String
            sTit = c_sMsgCreateFC : sAux = c_sMsgInProg & nCount & c_sMsgFeats
            ' ET_GetStep sets how many features pass between progress updates, so large selections
            ' do not refresh the dialog for every triangle.
            nProgStep = ArcGisHelpers.ET_GetStep(nCount)
            If Not bSilent Then bCont = ArcGisHelpers.ET_setProgDlg(pProgDlg, pStepPro, pTrackCancel, nCount, nProgStep, sTit, sAux, True)
            nCountEdges = 1
            ' bZ decides whether the output class is Z-aware and, further down, whether each
            ' exported line is.
            pOutFC = FieldConverter.ET_FCExists(sOutFName, c_sDef_Temp_Line, c_sF_Polyline, pSpatRef, sStatus, bZ, False)
            If pOutFC Is Nothing Then
                Return Nothing
            End If
            Dim m_sKeyColl As List(Of String)
            ' The key list holds one string per written edge. Contains scans it linearly, so the
            ' cost grows with the square of the edge count.
            m_sKeyColl = New List(Of String)

            Dim nStatusField As Integer

            nStatusField = pOutFC.FindField(c_sF_Status)

            pInFeatCur = pSurfaceFC.Search(pSpatialRel, False)
            pFeature = pInFeatCur.NextFeature
            pTargetFeatCur = pOutFC.Insert(True)
            pTargetFeatBuf = pOutFC.CreateFeatureBuffer

            Dim n As Integer
            n = 0
            Do While Not pFeature Is Nothing
                If Not bSilent Then
                    If (n Mod nProgStep) = 0 Then
                        pStepPro.Message = CStr(n) & c_sMsgProcessingStatement & nCount & c_sMsgFeats
                        bCont = pTrackCancel.Continue
                        pStepPro.Step()
                        If Not bCont Then
                            Exit Do
                        End If
                    End If
                End If
                If pFeature.Shape Is Nothing Then GoTo next_feature2
                pPolygon = pFeature.Shape
                If pPolygon.IsEmpty = True Then GoTo next_feature2
                pSegColl = pPolygon
                ' Only polygons with exactly three segments, that is triangles, are split into
                ' edges; all others are skipped.
                If Not pSegColl.SegmentCount = 3 Then
                    GoTo next_feature2
                End If
                Dim nSeg As Integer
                For nSeg = 0 To pSegColl.SegmentCount - 1
                    pSegment = pSegColl.Segment(nSeg)
                    pSegCollPath = New Polyline
                    pSegCollPath.AddSegment(pSegment)
                    pPolyline = pSegCollPath
                    pZAware = pPolyline
                    pZAware.ZAware = bZ

                    Dim sSeg As String, sSegRev As String

                    ' The key is the from and to coordinates rounded to three decimals in plan,
                    ' and z is not part of it. The reversed key lets an edge stored in the
                    ' opposite direction by a neighbouring triangle match its first copy.
                    sSeg = FormatNumber(pPolyline.FromPoint.X, 3) & c_sQ_T_Des1 & _
                               FormatNumber(pPolyline.FromPoint.Y, 3) & c_sQ_T_Des2 & _
                               FormatNumber(pPolyline.ToPoint.X, 3) & c_sQ_T_Des1 & _
                               FormatNumber(pPolyline.ToPoint.Y, 3)
                    sSegRev = FormatNumber(pPolyline.ToPoint.X, 3) & c_sQ_T_Des1 & _
                   FormatNumber(pPolyline.ToPoint.Y, 3) & c_sQ_T_Des2 & _
                   FormatNumber(pPolyline.FromPoint.X, 3) & c_sQ_T_Des1 & _
                   FormatNumber(pPolyline.FromPoint.Y, 3)

                    'insert each edge only once
                    If Not (m_sKeyColl.Contains(sSeg) Or m_sKeyColl.Contains(sSegRev)) Then
                        ' Only the forward key is stored, and a later edge matches if either of
                        ' its orientations is in the list. Endpoints that agree to three decimals
                        ' count as the same edge.
                        pTargetFeatBuf.Shape = pPolyline
                        pTargetFeatCur.InsertFeature(pTargetFeatBuf)
                        m_sKeyColl.Add(sSeg)
                    End If
                Next nSeg

next_feature2:
                pFeature = pInFeatCur.NextFeature
                n += 1
            Loop
            ' A cancel returns Nothing even though rows were already written to the output class.
            If Not bSilent Then
                If Not bCont Then
                    LogFile.ET_WriteLogEntry(c_sMsgUserBreak, m_ErrorLogFile, False)
                    Return Nothing
                End If
            End If

            Return pOutFC

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, m_ErrorLogFile, False)
            Return Nothing
        Finally
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatCur)
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatBuf)
            ArcGisHelpers.ET_ReleaseObject(pInFeatCur)

            If Not bSilent Then
                bCont = ArcGisHelpers.ET_clrProgDlg(pProgDlg, pStepPro, pTrackCancel)
            End If
        End Try

    End Function
    '{for each feature of pEdgesFC look for beginning/ending point within buffer of feature of pInFC and calculate z value}
    '{New output point fc in gdb with Z values}
    Public Function ET_GetPolylineTINPoints(ByVal pInFC As IFeatureClass, ByVal pEdgesFC As IFeatureClass, _
                                                ByVal sOutFName As String, ByVal sStatus As String, _
                                                Optional ByVal bSilent As Boolean = False) As IFeatureClass

        '{Project TIN edges into points with z value}
        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pStepPro As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim bCont As Boolean
        Try
            ' The function does not loop itself. It sets up the tolerance, output location and
            ' progress text, then passes the edges and pInFC to
            ' CatalogModule.ET_SelectByLocationWithinFCs and returns that function's class.
            Dim nEdgesCount As Integer
            Dim pGeoDS As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pGeoDS = pEdgesFC
            pSpatRef = pGeoDS.SpatialReference

            nEdgesCount = pEdgesFC.FeatureCount(Nothing)
            Dim dFuzz As Double
            Dim sTit As String, sAux As String
            sTit = c_sMsgCreateFC : sAux = c_sMsgInProg & nEdgesCount & c_sMsgFeats

            Dim pFC As IFeatureClass
            Dim pGeoDS1 As IGeoDataset, pSpatRef1 As ISpatialReference
            pGeoDS1 = pInFC
            pSpatRef1 = pGeoDS1.SpatialReference

            ' The tolerance comes from the edges class and is passed on as the search distance.
            dFuzz = ArcGisHelpers.ET_CalcFuzzyToleranceFC2(pEdgesFC)
            If Not bSilent Then
                ' The dialog is set to two steps and advanced once; its message only announces the
                ' expected length of the search.
                bCont = ArcGisHelpers.ET_setProgDlg(pProgDlg, pStepPro, pTrackCancel, 2, 1, sTit, sAux, True)

                pStepPro.Step()
                ' One message is shown for more than 1000 and up to 10000 edges, another for more
                ' than 10000, and a third for 1000 or fewer.
                If (nEdgesCount > 1000) And nEdgesCount <= 10000 Then
                    pStepPro.Message = c_sMsgSearchRadSekundär
                ElseIf nEdgesCount > 10000 Then
                    pStepPro.Message = c_sMsgSearchRadLong
                Else
                    pStepPro.Message = c_sMsgSearchRad
                End If
            End If

            Dim sOutWS As String
            ' When appending, the output is a temporary class name in the temporary geodatabase
            ' derived from sOutFName; otherwise sOutFName is used as given.
            If sStatus = c_sP_AppendToLayer Then sOutWS = FieldConverter.ET_GetTempFC(c_sP_TempGDB, sOutFName) Else sOutWS = sOutFName
            pFC = CatalogModule.ET_SelectByLocationWithinFCs(pEdgesFC, pInFC, sOutWS, c_sF_None, dFuzz, c_sMsgIPTriangleLines)

            Return pFC
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, c_sL_Code & "2", False)
            Return Nothing
        Finally
            If Not bSilent Then
                bCont = ArcGisHelpers.ET_clrProgDlg(pProgDlg, pStepPro, pTrackCancel)
            End If
        End Try
    End Function
    '{Interpolate a TIN from the surface points within the polygon}
    Public Function ET_PolygonToTinInterpolate(ByVal pSurfaceFC As IFeatureClass, ByVal sOutFName As String, _
                                       ByVal sStatus As String, ByVal pInPolygon As IPolygon, _
                                       ByVal sDesc As String) As IFeatureClass
        ' Gathers the same three kinds of z points as ET_TINNodesFromPolygon, writes them into a
        ' Z-aware point class, builds a new TIN from that class and returns the TIN class.
        Dim pOutFC As IFeatureClass = Nothing
        Dim pOutFC2 As IFeatureClass = Nothing
        Dim pFCPBL As IFeatureClass = Nothing
        Dim pFCVert As IFeatureClass = Nothing
        Dim pFeature As IFeature, pFeature0 As IFeature, pNewFeature As IFeature
        Dim pTargetFeatBuf1 As IFeatureBuffer = Nothing
        Dim pTargetFeatCur1 As IFeatureCursor = Nothing
        Dim pPointIP As IPoint, pPointVert As IPoint, pPoint2DZ As IPoint
        Dim pTP0 As ITopologicalOperator, pZAware As IZAware
        Dim pPolylineBound As IPolyline, pZ2 As IZ
        Dim pPolygon0 As IPolygon, pRelOp As IRelationalOperator
        Dim pSpatialRel0 As ISpatialFilter
        Dim pFeatureCur0 As IFeatureCursor = Nothing
        Dim pFeatureCur1 As IFeatureCursor = Nothing
        Dim dZVal As Double
        Dim nStep0 As Integer
        Try
            Dim pGeoDS As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pGeoDS = pSurfaceFC
            pSpatRef = pGeoDS.SpatialReference

            ' As in ET_TINNodesFromPolygon, the caller's polygon is projected in place.
            pInPolygon.Project(pSpatRef)
            Dim pEnvelope As IEnvelope
            pEnvelope = pInPolygon.Envelope

            Dim pPointColl1 As IPointCollection
            pPointColl1 = pInPolygon
            Dim pSearchPointColl1 As IPointCollection
            pSearchPointColl1 = New Multipoint
            Dim nPC1 As Integer, np As Integer
            For np = 0 To pPointColl1.PointCount - 1
                pSearchPointColl1.AddPoint(pPointColl1.Point(np))
            Next np
            nPC1 = pPointColl1.PointCount

            'point feature class for the TIN nodes
            pOutFC2 = FieldConverter.ET_FCExists(sOutFName, c_sDef_Temp_Line, c_sDef_Temp_Point_Feat, pSpatRef, c_sP_AppendToLayer, True, False)
            If pOutFC2 Is Nothing Then
                Return Nothing
            End If
            pTargetFeatCur1 = pOutFC2.Insert(True)
            pTargetFeatBuf1 = pOutFC2.CreateFeatureBuffer

            pSpatialRel0 = New SpatialFilter
            With pSpatialRel0
                .Geometry = pSearchPointColl1
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pSurfaceFC.ShapeFieldName
            End With

            pFeatureCur0 = pSurfaceFC.Search(pSpatialRel0, False)
            pFeature0 = pFeatureCur0.NextFeature()
            Dim nF As Integer
            nF = 0 : nStep0 = 1
            Dim pSearchPointColl0 As IPointCollection
            pSearchPointColl0 = New Multipoint
            Dim vOID As Object
            'polygon vertices with z from the triangles containing them
            Do While Not (pFeature0 Is Nothing)
                pPolygon0 = pFeature0.Shape
                If pPolygon0.IsEmpty = False Then
                    pRelOp = pPolygon0
                    For np = 0 To pSearchPointColl1.PointCount - 1
                        pPointIP = pSearchPointColl1.Point(np)
                        ' As in ET_TINNodesFromPolygon, one vertex per triangle is matched, given
                        ' its interpolated z and removed from the search list.
                        If pRelOp.Contains(pPointIP) = True Then
                            dZVal = ET_GetZFromTriangle(pPointIP, pPolygon0)
                            pPoint2DZ = New PointClass
                            pPoint2DZ.PutCoords(pPointIP.X, pPointIP.Y)
                            pPoint2DZ.Z = dZVal
                            ' Each point is made Z-aware before it is stored so the Z-aware point
                            ' class keeps its height.
                            pZAware = pPoint2DZ
                            pZAware.ZAware = True
                            pTargetFeatBuf1.Shape = pPoint2DZ
                            vOID = pTargetFeatCur1.InsertFeature(pTargetFeatBuf1)
                            nF = nF + 1
                            pSearchPointColl1.RemovePoints(np, 1)
                            Exit For
                        End If
                    Next np
                End If

                pFeature0 = pFeatureCur0.NextFeature()
            Loop

            nStep0 = 90

            ArcGisHelpers.ET_ReleaseObject(pFeatureCur0)

            ' The boundary class is Z-aware with constant z 0 and serves only as the search input
            ' for the crossing points.
            pOutFC = FieldConverter.ET_FCExists(sOutFName, c_sDef_Temp_Line, c_sF_Polyline, pSpatRef, c_sP_AppendToLayer, True, False)
            If pOutFC Is Nothing Then
                Return Nothing
            End If

            pTP0 = pInPolygon
            pPolylineBound = pTP0.Boundary
            pZAware = pPolylineBound
            pZAware.ZAware = True
            pZ2 = pPolylineBound
            pZ2.SetConstantZ(0)

            'pPolylineBound has z = 0
            pNewFeature = pOutFC.CreateFeature
            pNewFeature.Shape = pPolylineBound
            pNewFeature.Store()
            'now export all TIN edges crossing the boundary
            pFCPBL = ET_SelectExportEdgesETTIN(pSurfaceFC, sOutFName, pPolylineBound, c_sP_AppendToLayer, True, True)
            If pFCPBL Is Nothing Then
                Return Nothing
            End If

            'intersection points of the edges with the boundary
            pFCVert = ET_GetPolylineTINPoints(pOutFC, pFCPBL, sOutFName, c_sP_AppendToLayer, True)
            WorkspaceTypeResolver.ET_DelFC(pOutFC)
            WorkspaceTypeResolver.ET_DelFC(pFCPBL)

            If pFCVert Is Nothing Then
                Return Nothing
            End If

            pFeatureCur0 = pFCVert.Search(Nothing, False)
            pFeature = pFeatureCur0.NextFeature
            Do While Not pFeature Is Nothing
                If pFeature Is Nothing Then GoTo next_feature
                pSearchPointColl1 = pFeature.ShapeCopy
                pPointIP = pSearchPointColl1.Point(0)

                ' Only crossing points with z are written. Besides going into the point class,
                ' they are also gathered in pSearchPointColl0.
                If PointStructs.ET_PointHasZ(pPointIP, True) Then
                    dZVal = pPointIP.Z
                    pPoint2DZ = New PointClass
                    pPoint2DZ.PutCoords(pPointIP.X, pPointIP.Y)
                    pPoint2DZ.Z = dZVal
                    pSearchPointColl0.AddPoint(pPoint2DZ)
                    pZAware = pPoint2DZ
                    pZAware.ZAware = True
                    pTargetFeatBuf1.Shape = pPoint2DZ
                    vOID = pTargetFeatCur1.InsertFeature(pTargetFeatBuf1)
                End If

next_feature:
                pFeature = pFeatureCur0.NextFeature
            Loop
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur0)
            WorkspaceTypeResolver.ET_DelFC(pFCVert)

            'add the TIN vertices inside the polygon
            pRelOp = pInPolygon

            ' Every triangle's vertices inside the polygon are written, so a vertex shared by n
            ' triangles enters the point class n times.
            pFeatureCur0 = pSurfaceFC.Search(Nothing, False)
            pFeature = pFeatureCur0.NextFeature
            Do While Not pFeature Is Nothing
                If pFeature Is Nothing Then GoTo next_feature0
                pPolygon0 = pFeature.ShapeCopy
                If Not pPolygon0.IsEmpty Then
                    pPointColl1 = pPolygon0
                    For np = 0 To pPointColl1.PointCount - 1
                        pPointVert = pPointColl1.Point(np)
                        If pRelOp.Contains(pPointVert) = True Then
                            dZVal = pPointVert.Z
                            pPoint2DZ = New PointClass
                            pPoint2DZ.PutCoords(pPointVert.X, pPointVert.Y)
                            pPoint2DZ.Z = dZVal
                            pZAware = pPoint2DZ
                            pZAware.ZAware = True
                            pTargetFeatBuf1.Shape = pPoint2DZ
                            vOID = pTargetFeatCur1.InsertFeature(pTargetFeatBuf1)
                        End If
                    Next np

                End If
next_feature0:
                pFeature = pFeatureCur0.NextFeature
            Loop

            ' The insert cursor and buffer are released before TIN_ET_GenTIN reads the point
            ' class, and the Finally block releases them again.
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatCur1)
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatBuf1)
            WorkspaceTypeResolver.ET_DelFC(pFCVert)

            Dim sStatus0 As String, sOutFNameTIN As String
            sStatus0 = ""

            ' The TIN is written to a temporary class name in the temporary geodatabase derived
            ' from sOutFName.
            sOutFNameTIN = FieldConverter.ET_GetTempFC(c_sP_TempGDB, sOutFName)

            Dim pTinFC As IFeatureClass
            pTinFC = ConversionFlags.TIN_ET_GenTIN(pOutFC2, sOutFNameTIN, c_sDef_Temp_TIN, 0, 0, sStatus0)
            nStep0 = 7
            Return pTinFC
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, c_sL_Code & CStr(nStep0), False)
            Return Nothing
        Finally
            ' The point class is deleted after the TIN is built, on success too, so only the
            ' returned TIN class remains.
            WorkspaceTypeResolver.ET_DelFC(pOutFC2)
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatCur1)
            ArcGisHelpers.ET_ReleaseObject(pTargetFeatBuf1)
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur1)
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur0)
        End Try
    End Function
    '{Create TIN boundary lines}
    Public Function ET_TINNodesFromPolygonOld(ByVal pSurfaceFC As IFeatureClass, ByVal sOutFName As String, _
                                       ByVal sStatus As String, ByVal pInPolygon As IPolygon, _
                                       ByVal sDesc As String) As IPointCollection
        ' Performs the same three-pass collection as ET_TINNodesFromPolygon, with one extra step
        ' that writes the polygon to a temporary polygon class and passes it to
        ' PointStructs.ET_TINVerticesFromPolygonFC.
        Dim pSpatialRel As ISpatialFilter
        Dim pFeatureCur0 As IFeatureCursor = Nothing
        Dim pFeatureCur1 As IFeatureCursor = Nothing
        Dim pOutFC As IFeatureClass = Nothing
        Dim pFCPBL As IFeatureClass = Nothing
        Dim pFCVert As IFeatureClass = Nothing
        Dim pFeature As IFeature, pFeature0 As IFeature, pNewFeature As IFeature
        Dim pPoint As IPoint
        Dim pPolygon0 As IPolygon
        Dim pRelOp As IRelationalOperator
        Dim pTP0 As ITopologicalOperator
        Dim pPointIP As IPoint
        Dim dZVal As Double
        Dim pZAware As IZAware
        Dim p2DZ As IPoint
        Dim nStep0 As Integer
        Try

            Dim pGeoDS As IGeoDataset
            Dim pSpatRef As ISpatialReference
            pGeoDS = pSurfaceFC
            pSpatRef = pGeoDS.SpatialReference

            pInPolygon.Project(pSpatRef)
            Dim pEnvelope As IEnvelope
            pEnvelope = pInPolygon.Envelope

            Dim pPointColl0 As IPointCollection
            pPointColl0 = pInPolygon
            Dim pSearchPointColl As IPointCollection
            pSearchPointColl = New Multipoint
            Dim nm As Integer
            For nm = 0 To pPointColl0.PointCount - 1
                pSearchPointColl.AddPoint(pPointColl0.Point(nm))
            Next nm
            Dim nPC0c As Integer
            nPC0c = pPointColl0.PointCount

            pSpatialRel = New SpatialFilter
            With pSpatialRel
                .Geometry = pSearchPointColl
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                .GeometryField = pSurfaceFC.ShapeFieldName
            End With
            Dim nF As Integer
            pFeatureCur0 = pSurfaceFC.Search(pSpatialRel, False)
            pFeature0 = pFeatureCur0.NextFeature()
            nF = 0 : nStep0 = 1
            Dim pSearchPointColl2 As IPointCollection
            pSearchPointColl2 = New Multipoint

            Do While Not pFeature0 Is Nothing
                pPolygon0 = pFeature0.Shape
                If pPolygon0.IsEmpty = False Then
                    pRelOp = pPolygon0
                    For nm = 0 To pSearchPointColl.PointCount - 1
                        pPoint = pSearchPointColl.Point(nm)
                        If pRelOp.Contains(pPoint) = True Then
                            dZVal = ET_GetZFromTriangle(pPoint, pPolygon0)
                            p2DZ = New PointClass
                            p2DZ.PutCoords(pPoint.X, pPoint.Y)
                            p2DZ.Z = dZVal
                            pSearchPointColl2.AddPoint(p2DZ)
                            nF = nF + 1
                            pSearchPointColl.RemovePoints(nm, 1)
                            Exit For
                        End If
                    Next
                End If

                pFeature0 = pFeatureCur0.NextFeature()
            Loop

            nStep0 = 11

            ' This temporary class is a polygon class without Z.
            pOutFC = FieldConverter.ET_FCExists(sOutFName, c_sDef_Temp_Line, c_sF_Polygon, pSpatRef, c_sP_AppendToLayer, False, False)
            If pOutFC Is Nothing Then
                Return Nothing
            End If
            nStep0 = 12
            pNewFeature = pOutFC.CreateFeature
            nStep0 = 121
            ' Z-awareness is switched off on the caller's polygon itself so the polygon fits that
            ' class.
            pZAware = pInPolygon
            pZAware.ZAware = False
            pNewFeature.Shape = pInPolygon
            nStep0 = 122
            pNewFeature.Store()
            nStep0 = 13
            pFCVert = PointStructs.ET_TINVerticesFromPolygonFC(pSurfaceFC, pOutFC, sOutFName, 0.000001, c_sP_AppendToLayer, c_sMsgNodesPt, sDesc)
            nStep0 = 14
            ' The class returned by ET_TINVerticesFromPolygonFC is dropped without being read, and
            ' the polygon class is deleted right afterwards.
            pFCVert = Nothing

            nStep0 = 90
            WorkspaceTypeResolver.ET_DelFC(pOutFC)
            ' From here on the steps match ET_TINNodesFromPolygon: a Z-aware boundary line with z
            ' 0, the edge export, the crossing points and the inner vertices.
            pOutFC = FieldConverter.ET_FCExists(sOutFName, c_sDef_Temp_Line, c_sF_Polyline, pSpatRef, c_sP_AppendToLayer, True, False)
            If pOutFC Is Nothing Then
                Return Nothing
            End If

            pTP0 = pInPolygon
            Dim pPolylineBoundaryL As IPolyline, pZ2 As IZ
            pPolylineBoundaryL = pTP0.Boundary
            pZAware = pPolylineBoundaryL
            pZAware.ZAware = True
            pZ2 = pPolylineBoundaryL
            pZ2.SetConstantZ(0)
            'pPolylineBoundaryL has z = 0
            pNewFeature = pOutFC.CreateFeature
            pNewFeature.Shape = pPolylineBoundaryL
            pNewFeature.Store()

            'now export the TIN edges crossing the boundary
            pFCPBL = ET_SelectExportEdgesETTIN(pSurfaceFC, sOutFName, pPolylineBoundaryL, c_sP_AppendToLayer, True, True)
            If pFCPBL Is Nothing Then
                Return Nothing
            End If

            'intersection points of the edges with the boundary
            pFCVert = ET_GetPolylineTINPoints(pOutFC, pFCPBL, sOutFName, c_sP_AppendToLayer, True)
            WorkspaceTypeResolver.ET_DelFC(pOutFC)
            WorkspaceTypeResolver.ET_DelFC(pFCPBL)

            If pFCVert Is Nothing Then
                Return Nothing
            End If

            ArcGisHelpers.ET_ReleaseObject(pFeatureCur0)
            pFeatureCur0 = pFCVert.Search(Nothing, False)
            pFeature = pFeatureCur0.NextFeature
            Do While Not pFeature Is Nothing
                If pFeature Is Nothing Then GoTo next_feature
                pSearchPointColl = pFeature.ShapeCopy
                pPoint = pSearchPointColl.Point(0)

                If PointStructs.ET_PointHasZ(pPoint, True) Then
                    dZVal = pPoint.Z
                    p2DZ = New PointClass
                    p2DZ.PutCoords(pPoint.X, pPoint.Y)
                    p2DZ.Z = dZVal
                    pSearchPointColl2.AddPoint(p2DZ)
                End If

next_feature:
                pFeature = pFeatureCur0.NextFeature
            Loop
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur0)
            WorkspaceTypeResolver.ET_DelFC(pFCVert)
            'add the TIN vertices inside the polygon
            pRelOp = pInPolygon

            pFeatureCur0 = pSurfaceFC.Search(Nothing, False)
            pFeature = pFeatureCur0.NextFeature
            Do While Not pFeature Is Nothing
                If pFeature Is Nothing Then GoTo next_feature0
                pPolygon0 = pFeature.ShapeCopy
                If pPolygon0.IsEmpty Then GoTo next_feature0
                pPointColl0 = pPolygon0
                For nm = 0 To pPointColl0.PointCount - 1
                    pPointIP = pPointColl0.Point(nm)
                    If pRelOp.Contains(pPointIP) = True Then
                        dZVal = pPointIP.Z
                        p2DZ = New PointClass
                        p2DZ.PutCoords(pPointIP.X, pPointIP.Y)
                        p2DZ.Z = dZVal
                        pSearchPointColl2.AddPoint(p2DZ)
                    End If
                Next nm
next_feature0:
                pFeature = pFeatureCur0.NextFeature
            Loop

            ' Every collected point is drawn with its z label before the multipoint is returned.
            For nm = 0 To pSearchPointColl2.PointCount - 1
                p2DZ = pSearchPointColl2.Point(nm)
                MapDrawingHelpers.ETS_DrawSymbol(p2DZ, p2DZ.Z.ToString())
            Next nm

            nStep0 = 7
            Return pSearchPointColl2
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, c_sL_Code & CStr(nStep0), False)
            Return Nothing
        Finally
            WorkspaceTypeResolver.ET_DelFC(pOutFC)
            WorkspaceTypeResolver.ET_DelFC(pFCPBL)
            WorkspaceTypeResolver.ET_DelFC(pFCVert)
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur1)
            ArcGisHelpers.ET_ReleaseObject(pFeatureCur0)
        End Try
    End Function
    '{Calculate triangle center point}
    Public Function ET_GetTriangleCenter(ByVal pTri As IPolygon) As IPoint
        ' Returns the plan centroid of the first three corners, without z. Example: (0, 0), (3, 0)
        ' and (0, 3) give (1, 1).
        Try

            Dim pColl As IPointCollection
            pColl = pTri
            Dim pP1 As IPoint, pP2 As IPoint, pP3 As IPoint
            pP1 = pColl.Point(0)
            pP2 = pColl.Point(1)
            pP3 = pColl.Point(2)
            Dim dX As Double, dY As Double
            dX = (pP1.X + pP2.X + pP3.X) / 3
            dY = (pP1.Y + pP2.Y + pP3.Y) / 3
            Dim pPCenter As IPoint
            pPCenter = New PointClass
            pPCenter.PutCoords(dX, dY)
            Return pPCenter
        Catch ex As Exception
            ' Errors, such as fewer than three points, give Nothing.
            Return Nothing
        End Try
    End Function
    '{Convert polygon to point collection}
    Public Function ET_TriangleAsPointColl(ByVal pTri As IPolygon) As IPointCollection
        Dim pC As IPointCollection
        Try

            ' The first three corners are copied into a new multipoint, leaving out the ring's
            ' closing point.
            pC = pTri
            Dim p1 As IPoint, p2 As IPoint, p3 As IPoint
            p1 = pC.Point(0)
            p2 = pC.Point(1)
            p3 = pC.Point(2)
            Dim pM As IPointCollection
            pM = New Multipoint
            pM.AddPoint(p1)
            pM.AddPoint(p2)
            pM.AddPoint(p3)
            Return pM
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    '{Calculate triangle slope, aspects, azimuth}
    Public Function ET_GetTriangleChars(ByVal pTri As IPolygon, ByRef dSlope As Double, ByRef dZMin As Double, _
                                        ByRef dZMax As Double, ByRef dArea As Double, ByRef dAreaZ As Double, _
                                        ByRef dAzimuth As Double, ByRef dHill As Double, ByRef hillSl As Double, _
                                        ByRef hillAz As Double) As Boolean
        Dim pC As IPointCollection, pA As IArea
        'get slope and direction of triangle
        Dim p0 As IPoint, p1 As IPoint, p2 As IPoint
        ' nStep tracks the step reached but is never logged, since the Catch returns False without
        ' a log entry.
        Dim nStep As Long
        Try
            Dim dAlphaZ As Double
            Dim dAlphaXY As Double
            Dim dSlopeT As Double
            Dim dHillT As Double
            Dim pPointnew As IPoint
            Dim dxb, dyb, dzb As Double
            Dim dxh, dyh, dzh As Double
            Dim dxN, dyN As Double
            Dim dNX, dNY, dNZ As Double
            ' dPI is pi. All angles here are degrees, converted with dPI/180.
            Dim dPI As Double = 4 * Atan(1)
            pA = pTri
            ' dArea is set before the z check, so it is the only output written when a corner
            ' lacks z.
            dArea = pA.Area
            pC = pTri
            p0 = pC.Point(0)
            p1 = pC.Point(1)
            p2 = pC.Point(2)
            ' All three corners must have z; otherwise the call returns False.
            If Not PointStructs.ET_PointHasZ(p0, True) Or Not PointStructs.ET_PointHasZ(p1, True) Or Not PointStructs.ET_PointHasZ(p2, True) Then
                Return False
            End If

            dxb = p0.X - p1.X
            dyb = p0.Y - p1.Y
            dzb = p0.Z - p1.Z
            dxh = p0.X - p2.X
            dyh = p0.Y - p2.Y
            dzh = p0.Z - p2.Z

            ' (dNX, dNY, dNZ) is the cross product of p0 - p1 and p0 - p2, a normal of the
            ' triangle's plane. For corners in clockwise order in plan, the order ArcGIS uses for
            ' outer rings, it points downward. Example: p0 (0, 0), p1 (0, 1) and p2 (1, 0) give
            ' dNZ = -1.
            dNX = (dyb * dzh) - (dzb * dyh)
            dNY = (dzb * dxh) - (dxb * dzh)
            dNZ = (dxb * dyh) - (dyb * dxh)

            pPointnew = New PointClass
            pPointnew.PutCoords(p0.X + dNX, p0.Y + dNY)
            pPointnew.Z = p0.Z + dNZ
            nStep = 210
            ' The normal's plan direction, measured by ET_GetAngle as the angle from p0 to p0
            ' shifted by the normal, becomes the triangle's azimuth.
            dAlphaXY = GeometryTools.ET_GetAngle(pPointnew, p0)
            nStep = 211

            dxN = Sqrt(dNX * dNX + dNY * dNY + dNZ * dNZ)
            nStep = 22
            If dxN = 0 Then
                dAlphaZ = 0 'triangle is horizontal
            Else
                ' dAlphaZ is the normal's z share, the cosine of its angle to the vertical. A
                ' degenerate triangle with a zero normal gets 0.
                dAlphaZ = dNZ / dxN
            End If

            nStep = 221
            ' A normal that is exactly vertical means a horizontal triangle. It gets slope 0, and
            ' azimuth -1 marks that there is no direction.
            If Abs(dAlphaZ) = 1 Then
                dSlopeT = 0
                nStep = 222
                dAlphaXY = -1
            Else
                nStep = 223
                ' Atan(x / Sqrt(1 - x²)) is the arcsine of dAlphaZ, so dSlopeT = 90 +
                ' asin(dAlphaZ) in degrees. With a downward normal at tilt θ, dAlphaZ = -cos θ and
                ' the result is θ. Example: dAlphaZ -0.7071 gives 90 - 45 = 45.
                dyN = Atan(dAlphaZ / Sqrt(-dAlphaZ * dAlphaZ + 1))
                nStep = 224
                dSlopeT = 90 + dyN * 180 / dPI
                nStep = 225
                ' A slope that comes out as exactly zero also gets azimuth -1.
                If dSlopeT = 0 Then
                    dAlphaXY = -1
                End If

            End If

            nStep = 24
            Dim dxhill, dyhill As Double

            ' dHill = cos(hillSl)·sin(slope)·cos(azimuth - hillAz) + sin(hillSl)·cos(slope), the
            ' usual hillshade form with hillSl as the light's elevation and hillAz as its azimuth,
            ' all in degrees. hillSl and hillAz are only read, though passed ByRef. Example:
            ' hillSl 90 gives cos(slope), so a flat triangle gets 1.
            dxhill = Cos(hillSl * dPI / 180) * Sin(dSlopeT * dPI / 180) * Cos((dAlphaXY - hillAz) * dPI / 180)
            dyhill = Sin(hillSl * dPI / 180) * Cos(dSlopeT * dPI / 180)
            dHillT = dxhill + dyhill

            Dim dZminT As Double, dZMaxT As Double

            dZminT = p0.Z
            dZMaxT = p0.Z

            ' The minimum and maximum z are found by comparing the three corners in turn, starting
            ' from p0.
            If dZminT > p1.Z Then dZminT = p1.Z
            If dZMaxT < p1.Z Then dZMaxT = p1.Z

            If dZminT > p2.Z Then dZminT = p2.Z
            If dZMaxT < p2.Z Then dZMaxT = p2.Z

            dSlope = dSlopeT
            dZMin = dZminT : dZMax = dZMaxT
            ' dAreaZ comes from ET_area with True on the three corners and is reported next to the
            ' planar dArea from IArea.
            dAreaZ = GeometryTools.ET_area(p0, p1, p2, True)
            dAzimuth = dAlphaXY
            dHill = dHillT

            Return True
        Catch ex As Exception
            ' Any error gives False with no log entry, and outputs set before the error keep their
            ' values.
            Return False
        End Try
    End Function
    '{Convert polygon rings to polylines}
    Public Function ET_PolylineCollectionFromPolygon(ByVal pPolygon As IPolygon) As IGeometryCollection
        Dim pGeomColl As IGeometryCollection, pGeomCollection As IGeometryCollection
        Dim pPolygonErr As IPolygon, pPolyline As IPolyline
        Try
            ' The polygon is split into one polygon per ring, and each non-empty one becomes a
            ' polyline in a GeometryBag, so the rings stay separate geometries.
            pGeomColl = GeometryTools.ET_PolygonsFromPolygonRings(pPolygon, True)
            Dim nGeom As Integer
            pGeomCollection = New GeometryBag
            For nGeom = 0 To pGeomColl.GeometryCount - 1
                pPolygonErr = pGeomColl.Geometry(nGeom)
                If pPolygonErr.IsEmpty = False Then
                    pPolyline = GeometryTools.ET_PolylineFromPolygon(pPolygonErr)
                    pGeomCollection.AddGeometry(pPolyline)
                End If
            Next nGeom
            Return pGeomCollection

        Catch ex As Exception
            ' On error the caller gets Nothing. ET_CutFillPolygons then reads GeometryCount of
            ' Nothing, which throws into its own Catch and is logged there.
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString, c_sL_Code & "", False)
            Return Nothing
        End Try
    End Function

End Module
End Namespace
