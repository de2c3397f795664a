' Contour lines from the triangles of an Esri TIN or of a polygon-Z TIN feature class, and the
' output writer of the slope and aspect lines.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Partial Module TerrainAnalysis

    ' Adds the segments where levels dBase + k * dInterval cross the triangle (dX, dY, dZ) to pLevels;
    ' levels that are multiples of dSkip (when above 0) are left out. An edge is crossed when one
    ' end lies below the level and the other not.
    Private Sub ContourTriangle(ByVal dX() As Double, ByVal dY() As Double, ByVal dZ() As Double, ByVal dBase As Double, ByVal dInterval As Double, _
                                ByVal dSkip As Double, ByVal pLevels As SortedDictionary(Of Double, List(Of Double())))
        For Each dV As Double In dZ
            If Double.IsNaN(dV) Then Exit Sub
        Next
        Dim dMin As Double = dZ(0), dMax As Double = dZ(0)
        For Each dV As Double In dZ
            If dV < dMin Then dMin = dV
            If dV > dMax Then dMax = dV
        Next
        Dim k0 As Long = CLng(Math.Ceiling((dMin - dBase) / dInterval)), k1 As Long = CLng(Math.Floor((dMax - dBase) / dInterval))
        For k As Long = k0 To k1
            Dim dL As Double = dBase + k * dInterval
            If dSkip > 0 AndAlso Math.Abs(Math.IEEERemainder(dL, dSkip)) < 0.000001 Then Continue For
            Dim pCoords As New List(Of Double)
            For i As Integer = 0 To 2
                Dim j As Integer = (i + 1) Mod 3
                If (dZ(i) < dL) = (dZ(j) < dL) Then Continue For
                Dim dT As Double = (dL - dZ(i)) / (dZ(j) - dZ(i))
                pCoords.Add(dX(i) + dT * (dX(j) - dX(i)))
                pCoords.Add(dY(i) + dT * (dY(j) - dY(i)))
            Next
            If pCoords.Count <> 4 OrElse (pCoords(0) = pCoords(2) AndAlso pCoords(1) = pCoords(3)) Then Continue For
            If Not pLevels.ContainsKey(dL) Then pLevels(dL) = New List(Of Double())
            pLevels(dL).Add(pCoords.ToArray())
        Next
    End Sub

    ' The key of an end point, rounded to 6 decimals, by which ChainSegments finds the segments that meet there.
    Private Function EndKey(ByVal dX As Double, ByVal dY As Double) As String
        Return Math.Round(dX, 6).ToString("R") & "|" & Math.Round(dY, 6).ToString("R")
    End Function

    ' Joins segments {x1, y1, x2, y2} that share end points into paths of {x, y} points.
    Private Function ChainSegments(ByVal pSegs As List(Of Double())) As List(Of LinkedList(Of Double()))
        Dim pEnds As New Dictionary(Of String, List(Of Integer))
        For i As Integer = 0 To pSegs.Count - 1
            For Each sKey As String In {EndKey(pSegs(i)(0), pSegs(i)(1)), EndKey(pSegs(i)(2), pSegs(i)(3))}
                If Not pEnds.ContainsKey(sKey) Then pEnds(sKey) = New List(Of Integer)
                pEnds(sKey).Add(i)
            Next
        Next
        Dim bUsed(pSegs.Count - 1) As Boolean
        Dim pPaths As New List(Of LinkedList(Of Double()))
        For i As Integer = 0 To pSegs.Count - 1
            If bUsed(i) Then Continue For
            bUsed(i) = True
            Dim pPath As New LinkedList(Of Double())
            pPath.AddLast({pSegs(i)(0), pSegs(i)(1)})
            pPath.AddLast({pSegs(i)(2), pSegs(i)(3)})
            For Each bTail As Boolean In {True, False}
                Do
                    Dim dEnd As Double()
                    If bTail Then
                        dEnd = pPath.Last.Value
                    Else
                        dEnd = pPath.First.Value
                    End If
                    Dim j As Integer = -1
                    For Each iSeg As Integer In pEnds(EndKey(dEnd(0), dEnd(1)))
                        If Not bUsed(iSeg) Then
                            j = iSeg
                            Exit For
                        End If
                    Next
                    If j < 0 Then Exit Do
                    bUsed(j) = True
                    Dim bFromStart As Boolean = EndKey(pSegs(j)(0), pSegs(j)(1)) = EndKey(dEnd(0), dEnd(1))
                    Dim dNext As Double()
                    If bFromStart Then
                        dNext = {pSegs(j)(2), pSegs(j)(3)}
                    Else
                        dNext = {pSegs(j)(0), pSegs(j)(1)}
                    End If
                    If bTail Then pPath.AddLast(dNext) Else pPath.AddFirst(dNext)
                Loop
            Next
            pPaths.Add(pPath)
        Next
        Return pPaths
    End Function

    ' Writes one polyline feature per level, with the level in field "Contour" (and as Z with bZ).
    Private Function WriteContours(ByVal pLevels As SortedDictionary(Of Double, List(Of Double())), ByVal sOutFName As String, _
                                   ByVal pSRef As ISpatialReference, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Dim pFC As IFeatureClass = FieldConverter.CreateFeatureClass(sOutFName, "", "Polyline", pSRef, "", bZ, False)
        If pFC Is Nothing Then
            sMsg = "The contour feature class could not be created: " & sOutFName
            Return Nothing
        End If
        WorkspaceTypeResolver.ET_AddField(pFC, "Contour", "Double", 16, 5, "", 0)
        Dim iFld As Integer = pFC.FindField("Contour")
        Dim pCur As IFeatureCursor = pFC.Insert(True)
        Try
            Dim pBuf As IFeatureBuffer = pFC.CreateFeatureBuffer
            For Each pLevel As KeyValuePair(Of Double, List(Of Double())) In pLevels
                Dim pLines As IGeometryCollection = New Polyline
                CType(pLines, IZAware).ZAware = bZ
                For Each pChain As LinkedList(Of Double()) In ChainSegments(pLevel.Value)
                    Dim pPath As IPointCollection = New Path
                    CType(pPath, IZAware).ZAware = bZ
                    For Each dXY As Double() In pChain
                        Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
                        pPoint.PutCoords(dXY(0), dXY(1))
                        If bZ Then
                            CType(pPoint, IZAware).ZAware = True
                            pPoint.Z = pLevel.Key
                        End If
                        pPath.AddPoint(pPoint)
                    Next
                    pLines.AddGeometry(CType(pPath, IGeometry))
                Next
                CType(pLines, IGeometry).SpatialReference = pSRef
                pBuf.Shape = CType(pLines, IGeometry)
                If iFld >= 0 Then pBuf.Value(iFld) = pLevel.Key
                pCur.InsertFeature(pBuf)
            Next
            pCur.Flush()
            Return pFC
        Finally
            ArcGisHelpers.ET_ReleaseObject(pCur)
        End Try
    End Function

    ' Contours of a polygon-Z TIN (one triangle per feature; larger polygons are fanned from their
    ' first vertex).
    Private Function ContoursOfTriangleFC(ByVal pFC As IFeatureClass, ByVal sOutFName As String, ByVal dBase As Double, ByVal dInterval As Double, _
                                          ByVal dSkip As Double, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Dim pCur As IFeatureCursor = Nothing
        Try
            If pFC Is Nothing OrElse dInterval <= 0 Then
                sMsg = "No surface or no positive contour interval."
                Return Nothing
            End If
            Dim pLevels As New SortedDictionary(Of Double, List(Of Double()))
            pCur = pFC.Search(Nothing, False)
            Dim pF As IFeature = pCur.NextFeature
            Do While pF IsNot Nothing
                Dim pPts As IPointCollection = TryCast(pF.Shape, IPointCollection)
                If pPts IsNot Nothing Then
                    For i As Integer = 1 To pPts.PointCount - 2
                        Dim pA As IPoint = pPts.Point(0), pB As IPoint = pPts.Point(i), pC As IPoint = pPts.Point(i + 1)
                        If i + 1 = pPts.PointCount - 1 AndAlso pC.X = pA.X AndAlso pC.Y = pA.Y Then Exit For
                        ContourTriangle({pA.X, pB.X, pC.X}, {pA.Y, pB.Y, pC.Y}, {pA.Z, pB.Z, pC.Z}, dBase, dInterval, dSkip, pLevels)
                    Next
                End If
                pF = pCur.NextFeature
            Loop
            Return WriteContours(pLevels, sOutFName, CType(pFC, IGeoDataset).SpatialReference, bZ, sMsg)
        Catch ex As Exception
            sMsg = ex.Message
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "Contours " & sOutFName, False)
            Return Nothing
        Finally
            ArcGisHelpers.ET_ReleaseObject(pCur)
        End Try
    End Function

    ' Contours of the data-area triangles of an Esri TIN.
    Private Function ContoursOfTin(ByVal pTin As ITin, ByVal sOutFName As String, ByVal dBase As Double, ByVal dInterval As Double, _
                                   ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Try
            If pTin Is Nothing OrElse dInterval <= 0 Then
                sMsg = "No surface or no positive contour interval."
                Return Nothing
            End If
            Dim pAdv As ITinAdvanced = CType(pTin, ITinAdvanced)
            Dim pLevels As New SortedDictionary(Of Double, List(Of Double()))
            For i As Integer = 1 To pAdv.TriangleCount
                Dim pTri As ITinTriangle = pAdv.GetTriangle(i)
                If pTri.IsEmpty OrElse Not pTri.IsInsideDataArea Then Continue For
                Dim dX(2) As Double, dY(2) As Double, dZ(2) As Double
                For k As Integer = 0 To 2
                    dX(k) = pTri.Node(k).X
                    dY(k) = pTri.Node(k).Y
                    dZ(k) = pTri.Node(k).Z
                Next
                ContourTriangle(dX, dY, dZ, dBase, dInterval, 0, pLevels)
            Next
            Return WriteContours(pLevels, sOutFName, CType(pTin, IGeoDataset).SpatialReference, bZ, sMsg)
        Catch ex As Exception
            sMsg = ex.Message
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "Contours " & sOutFName, False)
            Return Nothing
        End Try
    End Function

    ' dSmooth is accepted from the callers; the contours are not smoothed.
    Public Function ETG_ContoursFromEsriTin(ByVal pTin As ITin, ByVal sOutFName As String, ByVal dBase As Double, ByVal dInterval As Double, _
                                            ByVal dSmooth As Double, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ContoursOfTin(pTin, sOutFName, dBase, dInterval, bZ, sMsg)
    End Function
    Public Function ETG_ContoursFromEtTin(ByVal pFC As IFeatureClass, ByVal sOutFName As String, ByVal dBase As Double, ByVal dInterval As Double, _
                                          ByVal dSmooth As Double, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ContoursOfTriangleFC(pFC, sOutFName, dBase, dInterval, 0, bZ, sMsg)
    End Function
    Public Function CreateContoursFromTINSurface(ByVal pTin As ITin, ByVal sOutFName As String, ByVal dBase As Double, ByVal dInterval As Double, _
                                                 ByVal dSmooth As Double, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ContoursOfTin(pTin, sOutFName, dBase, dInterval, bZ, sMsg)
    End Function
    ' Contours every dInterval from dBase, leaving out the levels that are multiples of dSkip.
    Public Function CreateContours(ByVal pFC As IFeatureClass, ByVal sOutFName As String, ByVal dInterval As Double, ByVal dSkip As Double, _
                                   ByVal dBase As Double, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ContoursOfTriangleFC(pFC, sOutFName, dBase, dInterval, dSkip, bZ, sMsg)
    End Function
    ' sNewClass gets the name of the new contour class.
    Public Function ET_GenerateContours(ByVal pTin As ITin, ByVal sOutFName As String, ByVal dBase As Double, ByVal dInterval As Double, _
                                        ByVal dSmooth As Double, ByVal bZ As Boolean, ByRef sNewClass As String) As IFeatureClass
        Dim sMsg As String = ""
        Dim pOut As IFeatureClass = ContoursOfTin(pTin, sOutFName, dBase, dInterval, bZ, sMsg)
        If pOut IsNot Nothing Then sNewClass = CType(pOut, IDataset).Name
        Return pOut
    End Function
    Public Function ET_GenerateContours(ByVal pFC As IFeatureClass, ByVal sOutFName As String, ByVal dBase As Double, ByVal dInterval As Double, _
                                        ByVal dSmooth As Double, ByVal bZ As Boolean, ByRef sNewClass As String) As IFeatureClass
        Dim sMsg As String = ""
        Dim pOut As IFeatureClass = ContoursOfTriangleFC(pFC, sOutFName, dBase, dInterval, 0, bZ, sMsg)
        If pOut IsNot Nothing Then sNewClass = CType(pOut, IDataset).Name
        Return pOut
    End Function

    ' Writes the temporary class lines into the new class sOutFName (same fields). With lMode 1 the
    ' lines that share a value of sField are merged into one multipart feature per value.
    Public Function ET_AddFCfromTrackLines(ByVal pLinesFC As IFeatureClass, ByVal sOutFName As String, ByVal sField As String, ByVal lMode As Integer) As IFeatureClass
        Dim pCur As IFeatureCursor = Nothing
        Dim pIns As IFeatureCursor = Nothing
        Try
            Dim fieldDic As New Dictionary(Of String, String)
            Dim pOut As IFeatureClass = FieldConverter.ET_CreateFeatureClassByTemplate(pLinesFC, sOutFName, "", "", fieldDic, Nothing, _
                                                ArcGisHelpers.ET_FCHasZ(pLinesFC), ArcGisHelpers.ET_FCHasM(pLinesFC))
            If pOut Is Nothing Then Return Nothing
            Dim iFld As Integer = -1
            If Not String.IsNullOrEmpty(sField) Then iFld = pLinesFC.FindField(sField)
            Dim pMerged As New Dictionary(Of String, IFeature)
            Dim pShapes As New Dictionary(Of String, IGeometryCollection)
            pIns = pOut.Insert(True)
            Dim pBuf As IFeatureBuffer = pOut.CreateFeatureBuffer
            pCur = pLinesFC.Search(Nothing, False)
            Dim pF As IFeature = pCur.NextFeature
            Do While pF IsNot Nothing
                If lMode = 1 AndAlso iFld >= 0 Then
                    Dim sKey As String = CStr(pF.Value(iFld))
                    If Not pMerged.ContainsKey(sKey) Then
                        pMerged(sKey) = pF
                        pShapes(sKey) = CType(pF.ShapeCopy, IGeometryCollection)
                    Else
                        Dim pParts As IGeometryCollection = CType(pF.ShapeCopy, IGeometryCollection)
                        For k As Integer = 0 To pParts.GeometryCount - 1
                            pShapes(sKey).AddGeometry(pParts.Geometry(k))
                        Next
                    End If
                Else
                    FieldConverter.ET_InsertAsNewFeature(pIns, pBuf, pF, pF.ShapeCopy, -1, fieldDic, "", Nothing)
                End If
                pF = pCur.NextFeature
            Loop
            For Each sKey As String In pMerged.Keys
                FieldConverter.ET_InsertAsNewFeature(pIns, pBuf, pMerged(sKey), CType(pShapes(sKey), IGeometry), -1, fieldDic, "", Nothing)
            Next
            pIns.Flush()
            Return pOut
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_AddFCfromTrackLines", False)
            Return Nothing
        Finally
            ArcGisHelpers.ET_ReleaseObject(pCur)
            ArcGisHelpers.ET_ReleaseObject(pIns)
        End Try
    End Function

End Module
End Namespace
