' Contour lines from the triangles of an Esri TIN or of a polygon-Z TIN feature class, and the
' output writer of the slope and aspect lines.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Partial Module TerrainAnalysis

    ' Adds the segments where levels dBase + k * dInterval cross the triangle (x, y, z) to levels;
    ' levels that are multiples of dSkip (when above 0) are left out. An edge is crossed when one
    ' end lies below the level and the other not.
    Private Sub ContourTriangle(ByVal x() As Double, ByVal y() As Double, ByVal z() As Double, ByVal dBase As Double, ByVal dInterval As Double, _
                                ByVal dSkip As Double, ByVal levels As SortedDictionary(Of Double, List(Of Double())))
        If z.Any(Function(v) Double.IsNaN(v)) Then Exit Sub
        Dim k0 As Long = CLng(Math.Ceiling((z.Min() - dBase) / dInterval)), k1 As Long = CLng(Math.Floor((z.Max() - dBase) / dInterval))
        For k As Long = k0 To k1
            Dim dL As Double = dBase + k * dInterval
            If dSkip > 0 AndAlso Math.Abs(Math.IEEERemainder(dL, dSkip)) < 0.000001 Then Continue For
            Dim pts As New List(Of Double)
            For i As Integer = 0 To 2
                Dim j As Integer = (i + 1) Mod 3
                If (z(i) < dL) = (z(j) < dL) Then Continue For
                Dim t As Double = (dL - z(i)) / (z(j) - z(i))
                pts.Add(x(i) + t * (x(j) - x(i))) : pts.Add(y(i) + t * (y(j) - y(i)))
            Next
            If pts.Count <> 4 OrElse (pts(0) = pts(2) AndAlso pts(1) = pts(3)) Then Continue For
            If Not levels.ContainsKey(dL) Then levels(dL) = New List(Of Double())
            levels(dL).Add(pts.ToArray())
        Next
    End Sub

    ' Joins segments {x1, y1, x2, y2} that share end points into paths of {x, y} points.
    Private Function ChainSegments(ByVal segs As List(Of Double())) As List(Of LinkedList(Of Double()))
        Dim ends As New Dictionary(Of String, List(Of Integer))
        Dim keyOf As Func(Of Double, Double, String) = Function(a, b) Math.Round(a, 6).ToString("R") & "|" & Math.Round(b, 6).ToString("R")
        For i As Integer = 0 To segs.Count - 1
            For Each sKey As String In {keyOf(segs(i)(0), segs(i)(1)), keyOf(segs(i)(2), segs(i)(3))}
                If Not ends.ContainsKey(sKey) Then ends(sKey) = New List(Of Integer)
                ends(sKey).Add(i)
            Next
        Next
        Dim used(segs.Count - 1) As Boolean
        Dim paths As New List(Of LinkedList(Of Double()))
        For i As Integer = 0 To segs.Count - 1
            If used(i) Then Continue For
            used(i) = True
            Dim pPath As New LinkedList(Of Double())
            pPath.AddLast({segs(i)(0), segs(i)(1)})
            pPath.AddLast({segs(i)(2), segs(i)(3)})
            For Each bTail As Boolean In {True, False}
                Do
                    Dim pEnd As Double() = If(bTail, pPath.Last.Value, pPath.First.Value)
                    Dim j As Integer = ends(keyOf(pEnd(0), pEnd(1))).Where(Function(n) Not used(n)).DefaultIfEmpty(-1).First()
                    If j < 0 Then Exit Do
                    used(j) = True
                    Dim bFromStart As Boolean = keyOf(segs(j)(0), segs(j)(1)) = keyOf(pEnd(0), pEnd(1))
                    Dim pNext As Double() = If(bFromStart, {segs(j)(2), segs(j)(3)}, {segs(j)(0), segs(j)(1)})
                    If bTail Then pPath.AddLast(pNext) Else pPath.AddFirst(pNext)
                Loop
            Next
            paths.Add(pPath)
        Next
        Return paths
    End Function

    ' Writes one polyline feature per level, with the level in field "Contour" (and as Z with bZ).
    Private Function WriteContours(ByVal levels As SortedDictionary(Of Double, List(Of Double())), ByVal sOutFName As String, _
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
            For Each kv As KeyValuePair(Of Double, List(Of Double())) In levels
                Dim pLines As IGeometryCollection = New Polyline
                CType(pLines, IZAware).ZAware = bZ
                For Each chain As LinkedList(Of Double()) In ChainSegments(kv.Value)
                    Dim pPath As IPointCollection = New Path
                    CType(pPath, IZAware).ZAware = bZ
                    For Each xy As Double() In chain
                        Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
                        p.PutCoords(xy(0), xy(1))
                        If bZ Then CType(p, IZAware).ZAware = True : p.Z = kv.Key
                        pPath.AddPoint(p)
                    Next
                    pLines.AddGeometry(CType(pPath, IGeometry))
                Next
                CType(pLines, IGeometry).SpatialReference = pSRef
                pBuf.Shape = CType(pLines, IGeometry)
                If iFld >= 0 Then pBuf.Value(iFld) = kv.Key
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
            If pFC Is Nothing OrElse dInterval <= 0 Then sMsg = "No surface or no positive contour interval." : Return Nothing
            Dim levels As New SortedDictionary(Of Double, List(Of Double()))
            pCur = pFC.Search(Nothing, False)
            Dim pF As IFeature = pCur.NextFeature
            Do While pF IsNot Nothing
                Dim pPts As IPointCollection = TryCast(pF.Shape, IPointCollection)
                If pPts IsNot Nothing Then
                    For i As Integer = 1 To pPts.PointCount - 2
                        Dim a As IPoint = pPts.Point(0), b As IPoint = pPts.Point(i), c As IPoint = pPts.Point(i + 1)
                        If i + 1 = pPts.PointCount - 1 AndAlso c.X = a.X AndAlso c.Y = a.Y Then Exit For
                        ContourTriangle({a.X, b.X, c.X}, {a.Y, b.Y, c.Y}, {a.Z, b.Z, c.Z}, dBase, dInterval, dSkip, levels)
                    Next
                End If
                pF = pCur.NextFeature
            Loop
            Return WriteContours(levels, sOutFName, CType(pFC, IGeoDataset).SpatialReference, bZ, sMsg)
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
            If pTin Is Nothing OrElse dInterval <= 0 Then sMsg = "No surface or no positive contour interval." : Return Nothing
            Dim pAdv As ITinAdvanced = CType(pTin, ITinAdvanced)
            Dim levels As New SortedDictionary(Of Double, List(Of Double()))
            For t As Integer = 1 To pAdv.TriangleCount
                Dim pTri As ITinTriangle = pAdv.GetTriangle(t)
                If pTri.IsEmpty OrElse Not pTri.IsInsideDataArea Then Continue For
                Dim x(2) As Double, y(2) As Double, z(2) As Double
                For k As Integer = 0 To 2
                    x(k) = pTri.Node(k).X : y(k) = pTri.Node(k).Y : z(k) = pTri.Node(k).Z
                Next
                ContourTriangle(x, y, z, dBase, dInterval, 0, levels)
            Next
            Return WriteContours(levels, sOutFName, CType(pTin, IGeoDataset).SpatialReference, bZ, sMsg)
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
            Dim iFld As Integer = If(String.IsNullOrEmpty(sField), -1, pLinesFC.FindField(sField))
            Dim merged As New Dictionary(Of String, IFeature)
            Dim shapes As New Dictionary(Of String, IGeometryCollection)
            pIns = pOut.Insert(True)
            Dim pBuf As IFeatureBuffer = pOut.CreateFeatureBuffer
            pCur = pLinesFC.Search(Nothing, False)
            Dim pF As IFeature = pCur.NextFeature
            Do While pF IsNot Nothing
                If lMode = 1 AndAlso iFld >= 0 Then
                    Dim sKey As String = CStr(pF.Value(iFld))
                    If Not merged.ContainsKey(sKey) Then
                        merged(sKey) = pF
                        shapes(sKey) = CType(pF.ShapeCopy, IGeometryCollection)
                    Else
                        Dim pParts As IGeometryCollection = CType(pF.ShapeCopy, IGeometryCollection)
                        For k As Integer = 0 To pParts.GeometryCount - 1
                            shapes(sKey).AddGeometry(pParts.Geometry(k))
                        Next
                    End If
                Else
                    FieldConverter.ET_InsertAsNewFeature(pIns, pBuf, pF, pF.ShapeCopy, -1, fieldDic, "", Nothing)
                End If
                pF = pCur.NextFeature
            Loop
            For Each sKey As String In merged.Keys
                FieldConverter.ET_InsertAsNewFeature(pIns, pBuf, merged(sKey), CType(shapes(sKey), IGeometry), -1, fieldDic, "", Nothing)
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
