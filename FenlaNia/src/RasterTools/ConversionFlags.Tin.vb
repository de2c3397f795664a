' ConversionFlags: TIN conversions. A surface is read as its triangles, from a TIN (ITinAdvanced) or from a PolygonZ TIN
' (a feature class of triangles with Z); its triangles, nodes, edges, peaks and sinks, features draped on it and new
' TINs (triangulated by ITinEdit) are written through ArcObjects. Each worker returns Nothing with the reason in its
' message argument on failure.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Partial Module ConversionFlags

#Region "Surfaces"
    Private Function PointZ(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, Optional ByVal bZ As Boolean = True) As IPoint
        Dim pPoint As IPoint = New Point
        pPoint.PutCoords(dX, dY)
        If bZ Then pPoint.Z = dZ
        CType(pPoint, IZAware).ZAware = bZ
        Return pPoint
    End Function

    ' The triangles of a TIN's data area, each as its three nodes.
    Private Function Triangles(ByVal pTin As ITin) As List(Of IPoint())
        Dim pAdv As ITinAdvanced = CType(pTin, ITinAdvanced), pTris As New List(Of IPoint())
        For i As Integer = 1 To pAdv.TriangleCount
            Dim pTri As ITinTriangle = pAdv.GetTriangle(i)
            If pTri.IsInsideDataArea AndAlso Not pTri.IsEmpty Then
                Dim pNodes(2) As IPoint
                For k As Integer = 0 To 2
                    pNodes(k) = PointZ(pTri.Node(k).X, pTri.Node(k).Y, pTri.Node(k).Z)
                Next
                pTris.Add(pNodes)
            End If
        Next
        Return pTris
    End Function

    ' The triangles of a PolygonZ TIN: the first three vertices of each shape.
    Private Function Triangles(ByVal pFC As IFeatureClass) As List(Of IPoint())
        Dim pTris As New List(Of IPoint()), pCursor As IFeatureCursor = pFC.Search(Nothing, False)
        Dim pFeature As IFeature = pCursor.NextFeature
        Do Until pFeature Is Nothing
            Dim pPoints As IPointCollection = TryCast(pFeature.Shape, IPointCollection)
            If pPoints IsNot Nothing AndAlso pPoints.PointCount >= 3 Then pTris.Add({pPoints.Point(0), pPoints.Point(1), pPoints.Point(2)})
            pFeature = pCursor.NextFeature
        Loop
        Return pTris
    End Function

    Private Function SRefOf(ByVal pDataset As Object) As ISpatialReference
        Return CType(pDataset, IGeoDataset).SpatialReference
    End Function

    Private Function NodeKey(ByVal pPoint As IPoint) As String
        Return pPoint.X.ToString("R") & " " & pPoint.Y.ToString("R")
    End Function

    ' Each node once, by its key.
    Private Function Nodes(ByVal pTris As List(Of IPoint())) As Dictionary(Of String, IPoint)
        Dim pNodes As New Dictionary(Of String, IPoint)
        For Each pTri As IPoint() In pTris
            For Each pPoint As IPoint In pTri
                pNodes(NodeKey(pPoint)) = pPoint
            Next
        Next
        Return pNodes
    End Function

    ' Each edge once, by its key, with the number of triangles that hold it (1 on the hull).
    Private Function Edges(ByVal pTris As List(Of IPoint()), ByVal pCounts As Dictionary(Of String, Integer)) As Dictionary(Of String, IPoint())
        Dim pEdges As New Dictionary(Of String, IPoint())
        For Each pTri As IPoint() In pTris
            For k As Integer = 0 To 2
                Dim pA As IPoint = pTri(k), pB As IPoint = pTri((k + 1) Mod 3)
                Dim sA As String = NodeKey(pA), sB As String = NodeKey(pB)
                Dim sKey As String
                If String.CompareOrdinal(sA, sB) < 0 Then
                    sKey = sA & "|" & sB
                Else
                    sKey = sB & "|" & sA
                End If
                pEdges(sKey) = {pA, pB}
                If pCounts.ContainsKey(sKey) Then
                    pCounts(sKey) = pCounts(sKey) + 1
                Else
                    pCounts(sKey) = 1
                End If
            Next
        Next
        Return pEdges
    End Function

    ' Z at (dX, dY) on the plane of the triangle holding it; NaN off the surface.
    Private Function SurfaceZ(ByVal pTris As List(Of IPoint()), ByVal dX As Double, ByVal dY As Double) As Double
        For Each pTri As IPoint() In pTris
            Dim pP As IPoint = pTri(0), pQ As IPoint = pTri(1), pR As IPoint = pTri(2)
            Dim dDen As Double = (pQ.Y - pR.Y) * (pP.X - pR.X) + (pR.X - pQ.X) * (pP.Y - pR.Y)
            If dDen = 0 Then Continue For
            Dim dA As Double = ((pQ.Y - pR.Y) * (dX - pR.X) + (pR.X - pQ.X) * (dY - pR.Y)) / dDen, dB As Double = ((pR.Y - pP.Y) * (dX - pR.X) + (pP.X - pR.X) * (dY - pR.Y)) / dDen
            If dA >= -0.000000001 AndAlso dB >= -0.000000001 AndAlso dA + dB <= 1.000000001 Then Return dA * pP.Z + dB * pQ.Z + (1 - dA - dB) * pR.Z
        Next
        Return Double.NaN
    End Function

    ' Where segment pA-pB crosses segment pC-pD, as a fraction of pA-pB; -1 when they don't cross.
    Private Function Crossing(ByVal pA As IPoint, ByVal pB As IPoint, ByVal pC As IPoint, ByVal pD As IPoint) As Double
        Dim dDen As Double = (pB.X - pA.X) * (pD.Y - pC.Y) - (pB.Y - pA.Y) * (pD.X - pC.X)
        If dDen = 0 Then Return -1
        Dim dT As Double = ((pC.X - pA.X) * (pD.Y - pC.Y) - (pC.Y - pA.Y) * (pD.X - pC.X)) / dDen
        Dim dU As Double = ((pC.X - pA.X) * (pB.Y - pA.Y) - (pC.Y - pA.Y) * (pB.X - pA.X)) / dDen
        If dU >= 0 AndAlso dU <= 1 AndAlso dT >= 0 AndAlso dT <= 1 Then Return dT
        Return -1
    End Function

    ' The fractions of pA-pB, strictly between its ends, where it crosses the segments, each once and in order.
    Private Function Crossings(ByVal pA As IPoint, ByVal pB As IPoint, ByVal pSegments As List(Of IPoint())) As List(Of Double)
        Dim pFractions As New List(Of Double)
        For Each pSegment As IPoint() In pSegments
            Dim dT As Double = Crossing(pA, pB, pSegment(0), pSegment(1))
            If dT > 0 AndAlso dT < 1 AndAlso Not pFractions.Contains(dT) Then pFractions.Add(dT)
        Next
        pFractions.Sort()
        Return pFractions
    End Function

    ' The TIN of the map's TIN layer named sName.
    Private Function TinByName(ByVal sName As String) As ITin
        Dim pLayer As ESRI.ArcGIS.Carto.ITinLayer = LayerQueries.ET_GetTinLayer(sName)
        If pLayer Is Nothing Then Throw New ArgumentException("No TIN layer named " & sName)
        Return pLayer.Dataset
    End Function

    ' A worker that threw: its error goes to sMsg and to the log.
    Private Sub ReportTinError(ByVal ex As Exception, ByRef sMsg As String)
        sMsg = ex.Message
        LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ConversionFlags", False)
    End Sub
#End Region

#Region "Writing"
    ' A new feature class sOut of sShape ("Point", "Polyline", "Polygon"), with Z when bZ and the fields named (TYPE is
    ' text, the others Double).
    Private Function NewClass(ByVal sOut As String, ByVal sShape As String, ByVal pSRef As ISpatialReference, ByVal bZ As Boolean, _
                              ByVal ParamArray sFields() As String) As IFeatureClass
        Dim pFC As IFeatureClass = FieldConverter.CreateFeatureClass(sOut, String.Empty, sShape, pSRef, String.Empty, bZ, False)
        If pFC Is Nothing Then Throw New IO.IOException("Cannot create " & sOut)
        For Each sField As String In sFields
            If sField = "TYPE" Then
                WorkspaceTypeResolver.ET_AddField(pFC, sField, "Text", 16, 0, String.Empty, 0)
            Else
                WorkspaceTypeResolver.ET_AddField(pFC, sField, "Double", 16, 5, String.Empty, 0)
            End If
        Next
        Return pFC
    End Function

    ' Adds one feature: its shape, then pairs of field name and value.
    Private Sub AddFeature(ByVal pFC As IFeatureClass, ByVal pShape As IGeometry, ByVal ParamArray oNameValues() As Object)
        Dim pBuffer As IFeatureBuffer = pFC.CreateFeatureBuffer
        pBuffer.Shape = pShape
        For i As Integer = 0 To oNameValues.Length - 2 Step 2
            pBuffer.Value(pFC.FindField(CStr(oNameValues(i)))) = oNameValues(i + 1)
        Next
        pFC.Insert(True).InsertFeature(pBuffer)
    End Sub

    Private Function MakeLine(ByVal pPoints As IEnumerable(Of IPoint), ByVal bZ As Boolean) As IPolyline
        Dim pLine As IPointCollection = New Polyline
        For Each pPoint As IPoint In pPoints
            pLine.AddPoint(PointZ(pPoint.X, pPoint.Y, pPoint.Z, bZ))
        Next
        CType(pLine, IZAware).ZAware = bZ
        Return CType(pLine, IPolyline)
    End Function

    ' The triangles as PolygonZ features of sOut; with bAnalyse also their Z range, slope, aspect, hillshade for the
    ' sun at dAz/dAlt and areas (ClassBreakTools).
    Private Function WriteTriangles(ByVal pTris As List(Of IPoint()), ByVal pSRef As ISpatialReference, ByVal sOut As String, _
                                    ByVal dAz As Double, ByVal dAlt As Double, ByVal bAnalyse As Boolean) As IFeatureClass
        Dim sFile As String
        If bAnalyse Then
            sFile = FieldConverter.ET_GetTempLayerFilename("tmpFC", sOut)
        Else
            sFile = sOut
        End If
        Dim pFC As IFeatureClass = NewClass(sFile, "Polygon", pSRef, True)
        For Each pTri As IPoint() In pTris
            Dim pRing As IPointCollection = New Polygon
            For Each k As Integer In {0, 1, 2, 0}
                pRing.AddPoint(PointZ(pTri(k).X, pTri(k).Y, pTri(k).Z))
            Next
            CType(pRing, IZAware).ZAware = True
            AddFeature(pFC, CType(pRing, IGeometry))
        Next
        If Not bAnalyse Then Return pFC
        Dim pOut As IFeatureClass = ClassBreakTools.ET_CreateTINFromPolygonsZ(pFC, sOut, True, True, True, True, dAz, dAlt, True, Nothing, False)
        WorkspaceTypeResolver.ET_DeleteFC(pFC)
        Return pOut
    End Function

    ' The triangles of a TIN as a PolygonZ TIN sOut.
    Friend Function TinTriangleClass(ByVal pTin As ITin, ByVal sOut As String) As IFeatureClass
        Return WriteTriangles(Triangles(pTin), SRefOf(pTin), sOut, 0, 0, False)
    End Function

    ' Each node as a point (3D when bZ) with its height in Z.
    Private Function WriteNodes(ByVal pTris As List(Of IPoint()), ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal bZ As Boolean) As IFeatureClass
        Dim pFC As IFeatureClass = NewClass(sOut, "Point", pSRef, bZ, "Z")
        For Each pPoint As IPoint In Nodes(pTris).Values
            AddFeature(pFC, PointZ(pPoint.X, pPoint.Y, pPoint.Z, bZ), "Z", pPoint.Z)
        Next
        Return pFC
    End Function

    ' Each edge as a line (3D when bZ): all of them (iHull 0), only those on the hull (1) or only the inner ones (-1).
    Private Function WriteEdges(ByVal pTris As List(Of IPoint()), ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal bZ As Boolean, _
                                ByVal iHull As Integer) As IFeatureClass
        Dim pFC As IFeatureClass = NewClass(sOut, "Polyline", pSRef, bZ)
        Dim pCounts As New Dictionary(Of String, Integer)
        For Each pEdge As KeyValuePair(Of String, IPoint()) In Edges(pTris, pCounts)
            If iHull = 0 OrElse (iHull = 1) = (pCounts(pEdge.Key) = 1) Then AddFeature(pFC, MakeLine(pEdge.Value, bZ))
        Next
        Return pFC
    End Function

    ' True when every neighbour height lies below dZ (or level with it, unless bNoFlat) and one lies below it.
    Private Function IsPeakNode(ByVal pAround As List(Of Double), ByVal dZ As Double, ByVal bNoFlat As Boolean) As Boolean
        Dim bLower As Boolean = False
        For Each dV As Double In pAround
            If bNoFlat Then
                If Not dV < dZ Then Return False
            Else
                If Not dV <= dZ Then Return False
            End If
            If dV < dZ Then bLower = True
        Next
        Return bLower
    End Function

    ' True when every neighbour height lies above dZ (or level with it, unless bNoFlat) and one lies above it.
    Private Function IsSinkNode(ByVal pAround As List(Of Double), ByVal dZ As Double, ByVal bNoFlat As Boolean) As Boolean
        Dim bHigher As Boolean = False
        For Each dV As Double In pAround
            If bNoFlat Then
                If Not dV > dZ Then Return False
            Else
                If Not dV >= dZ Then Return False
            End If
            If dV > dZ Then bHigher = True
        Next
        Return bHigher
    End Function

    ' The inner nodes above (PEAK) or below (SINK) all their neighbours, with TYPE and Z; level neighbours are allowed
    ' unless bNoFlat (one must differ); nodes at height 0 are left out with bSkipZero.
    Private Function WritePeaksAndSinks(ByVal pTris As List(Of IPoint()), ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal bZ As Boolean, _
                                        ByVal bPeaks As Boolean, ByVal bSinks As Boolean, ByVal bNoFlat As Boolean, ByVal bSkipZero As Boolean) As IFeatureClass
        Dim pCounts As New Dictionary(Of String, Integer), pAllNodes As Dictionary(Of String, IPoint) = Nodes(pTris)
        Dim pAround As New Dictionary(Of String, List(Of Double)), pHull As New HashSet(Of String)
        For Each pEdge As KeyValuePair(Of String, IPoint()) In Edges(pTris, pCounts)
            For k As Integer = 0 To 1
                Dim sKey As String = NodeKey(pEdge.Value(k))
                If Not pAround.ContainsKey(sKey) Then pAround(sKey) = New List(Of Double)
                pAround(sKey).Add(pEdge.Value(1 - k).Z)
                If pCounts(pEdge.Key) = 1 Then pHull.Add(sKey)
            Next
        Next
        Dim pFC As IFeatureClass = NewClass(sOut, "Point", pSRef, bZ, "TYPE", "Z")
        For Each pNode As KeyValuePair(Of String, IPoint) In pAllNodes
            Dim dZ As Double = pNode.Value.Z, pHeights As List(Of Double) = pAround(pNode.Key)
            If pHull.Contains(pNode.Key) OrElse (bSkipZero AndAlso dZ = 0) Then Continue For
            Dim sType As String = Nothing
            If bPeaks AndAlso IsPeakNode(pHeights, dZ, bNoFlat) Then sType = "PEAK"
            If bSinks AndAlso IsSinkNode(pHeights, dZ, bNoFlat) Then sType = "SINK"
            If sType IsNot Nothing Then AddFeature(pFC, PointZ(pNode.Value.X, pNode.Value.Y, dZ, bZ), "TYPE", sType, "Z", dZ)
        Next
        Return pFC
    End Function

    ' The vertices of a part with their surface Z and, unless bVertexOnly, a vertex where a segment crosses an edge.
    Private Function DrapePart(ByVal pPart As IPointCollection, ByVal pTris As List(Of IPoint()), ByVal pEdgeList As List(Of IPoint()), ByVal bVertexOnly As Boolean) As List(Of IPoint)
        Dim pPoints As New List(Of IPoint)
        For i As Integer = 0 To pPart.PointCount - 1
            Dim pA As IPoint = pPart.Point(i)
            pPoints.Add(PointZ(pA.X, pA.Y, SurfaceZ(pTris, pA.X, pA.Y)))
            If bVertexOnly OrElse i = pPart.PointCount - 1 Then Continue For
            Dim pB As IPoint = pPart.Point(i + 1)
            For Each dT As Double In Crossings(pA, pB, pEdgeList)
                Dim dX As Double = pA.X + dT * (pB.X - pA.X), dY As Double = pA.Y + dT * (pB.Y - pA.Y)
                pPoints.Add(PointZ(dX, dY, SurfaceZ(pTris, dX, dY)))
            Next
        Next
        Return pPoints
    End Function

    ' Copies of the features of pFC (points, lines, polygons) in sOut with Z from the surface (DrapePart).
    Private Function DrapeClass(ByVal pFC As IFeatureClass, ByVal pTris As List(Of IPoint()), ByVal sOut As String, ByVal bVertexOnly As Boolean) As IFeatureClass
        Dim pEdgeList As New List(Of IPoint())(Edges(pTris, New Dictionary(Of String, Integer)).Values)
        Dim fieldDic As New Dictionary(Of String, String)
        Dim pOut As IFeatureClass = FieldConverter.ET_CreateFeatureClassByTemplate(pFC, sOut, String.Empty, String.Empty, fieldDic, SRefOf(pFC), True, False)
        If pOut Is Nothing Then Throw New IO.IOException("Cannot create " & sOut)
        Dim pInsert As IFeatureCursor = pOut.Insert(True), pBuffer As IFeatureBuffer = pOut.CreateFeatureBuffer
        Dim pCursor As IFeatureCursor = pFC.Search(Nothing, False), pFeature As IFeature = pCursor.NextFeature
        Do Until pFeature Is Nothing
            Dim pShape As IGeometry = pFeature.ShapeCopy, pNew As IGeometry = Nothing
            If TypeOf pShape Is IPoint Then
                Dim pPoint As IPoint = CType(pShape, IPoint)
                pNew = PointZ(pPoint.X, pPoint.Y, SurfaceZ(pTris, pPoint.X, pPoint.Y))
            ElseIf TypeOf pShape Is IPolyline OrElse TypeOf pShape Is IPolygon Then
                Dim bPolygon As Boolean = TypeOf pShape Is IPolygon, pIn As IGeometryCollection = CType(pShape, IGeometryCollection)
                Dim pParts As IGeometryCollection
                If bPolygon Then
                    pParts = CType(New Polygon, IGeometryCollection)
                Else
                    pParts = CType(New Polyline, IGeometryCollection)
                End If
                For i As Integer = 0 To pIn.GeometryCount - 1
                    Dim pPart As IPointCollection
                    If bPolygon Then
                        pPart = CType(New Ring, IPointCollection)
                    Else
                        pPart = CType(New Path, IPointCollection)
                    End If
                    For Each pPoint As IPoint In DrapePart(CType(pIn.Geometry(i), IPointCollection), pTris, pEdgeList, bVertexOnly)
                        pPart.AddPoint(pPoint)
                    Next
                    pParts.AddGeometry(CType(pPart, IGeometry))
                Next
                CType(pParts, IZAware).ZAware = True
                pNew = CType(pParts, IGeometry)
            End If
            If pNew IsNot Nothing Then FieldConverter.ET_InsertAsNewFeature(pInsert, pBuffer, pFeature, pNew, -1, fieldDic, String.Empty, Nothing)
            pFeature = pCursor.NextFeature
        Loop
        pInsert.Flush()
        Return pOut
    End Function

    Private Function SurfaceType(ByVal sMode As String) As esriTinSurfaceType
        Dim sLower As String = LCase(sMode)
        If sLower.Contains("hard") Then
            Return esriTinSurfaceType.esriTinHardLine
        ElseIf sLower.Contains("soft") Then
            Return esriTinSurfaceType.esriTinSoftLine
        End If
        Return esriTinSurfaceType.esriTinMassPoint
    End Function

    ' A TIN at sOutTin triangulated from the points and the shapes of pFC as eType (heights from sHeightField, or the
    ' shapes' Z when it isn't a field of pFC).
    Private Function BuildTin(ByVal sOutTin As String, ByVal pSRef As ISpatialReference, ByVal pPoints As IEnumerable(Of IPoint), ByVal pFC As IFeatureClass, _
                              ByVal sHeightField As String, ByVal eType As esriTinSurfaceType) As ITin
        Dim pEdit As ITinEdit = New Tin, pEnv As IEnvelope = New Envelope
        pEnv.SpatialReference = pSRef
        pEdit.InitNew(pEnv)
        For Each pPoint As IPoint In pPoints
            pEdit.AddPointZ(pPoint, 0)
        Next
        If pFC IsNot Nothing Then
            Dim iField As Integer = -1
            If Not String.IsNullOrEmpty(sHeightField) Then iField = pFC.FindField(sHeightField)
            Dim pHeightField As IField = Nothing
            If iField >= 0 Then pHeightField = pFC.Fields.Field(iField)
            pEdit.AddFromFeatureClass(pFC, Nothing, pHeightField, Nothing, eType)
        End If
        pEdit.SaveAs(sOutTin, True)
        Return CType(pEdit, ITin)
    End Function

    ' The triangles of a TIN built in a temporary folder from the points and pFC, written by WriteTriangles.
    Private Function TinClassFrom(ByVal pPoints As IEnumerable(Of IPoint), ByVal pFC As IFeatureClass, ByVal sHeightField As String, ByVal pSRef As ISpatialReference, _
                                  ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, ByVal bAnalyse As Boolean) As IFeatureClass
        Dim sTin As String = FieldConverter.ET_GetTempLayerFilename("tmpTin", IO.Path.ChangeExtension(sOut, Nothing))
        Try
            Return WriteTriangles(Triangles(BuildTin(sTin, pSRef, pPoints, pFC, sHeightField, esriTinSurfaceType.esriTinMassPoint)), pSRef, sOut, dAz, dAlt, bAnalyse)
        Finally
            If IO.Directory.Exists(sTin) Then IO.Directory.Delete(sTin, True)
        End Try
    End Function

    ' sOut with "_nodes" added to its name.
    Private Function NodesName(ByVal sOut As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(sOut), IO.Path.GetFileNameWithoutExtension(sOut) & "_nodes" & IO.Path.GetExtension(sOut))
    End Function
#End Region

#Region "TIN to triangles"
    ' The triangles of the map's TIN named sTinName as a PolygonZ TIN (dAz, dAlt unused here).
    Friend Function ET_TinToFC(ByVal sTinName As String, ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, _
                               ByRef sMsg As String) As IFeatureClass
        Try
            Return WriteTriangles(Triangles(TinByName(sTinName)), pSRef, sOut, dAz, dAlt, False)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    Friend Function ET_Tin2PFC(ByVal sTinName As String, ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, _
                               ByRef sMsg As String) As IFeatureClass
        Return ET_TinToFC(sTinName, pSRef, sOut, dAz, dAlt, sMsg)
    End Function

    ' As ET_TinToFC, with each triangle's slope, aspect, areas and hillshade for the sun at dAz and altitude dAlt.
    Friend Function EsriTINToPolygon(ByVal sTinName As String, ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, _
                                     ByRef sMsg As String) As IFeatureClass
        Try
            Return WriteTriangles(Triangles(TinByName(sTinName)), pSRef, sOut, dAz, dAlt, True)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    Friend Function CreateTinToPolygon(ByVal sTinName As String, ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, _
                                       ByRef sMsg As String) As IFeatureClass
        Return EsriTINToPolygon(sTinName, pSRef, sOut, dAz, dAlt, sMsg)
    End Function
#End Region

#Region "Nodes and edges"
    Friend Function ESRITin2Nodes(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Try
            Return WriteNodes(Triangles(pTin), SRefOf(pTin), sOut, bZ)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    ' sType, the wizard's node type, chooses nothing: the stand-in's TIN nodes are all mass points.
    Friend Function Tin2Nodes(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByVal sType As String, ByRef sMsg As String) As IFeatureClass
        Return ESRITin2Nodes(pTin, sOut, bZ, sMsg)
    End Function

    Friend Function PolygonZTinNodes2Feature(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Try
            Return WriteNodes(Triangles(pFC), SRefOf(pFC), sOut, bZ)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    Friend Function Grid2Nodes(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return PolygonZTinNodes2Feature(pFC, sOut, bZ, sMsg)
    End Function

    Friend Function ET_ConvertPolygonToNodesPolyLine(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return PolygonZTinNodes2Feature(pFC, sOut, bZ, sMsg)
    End Function

    ' sOption "only_hull" or "no_hull" limits the edges to the hull or to the inner ones; any other gives all.
    Friend Function ESRITin2Edges(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByVal sOption As String, ByRef sMsg As String) As IFeatureClass
        Dim iHull As Integer = 0
        If LCase(sOption) = "only_hull" Then
            iHull = 1
        ElseIf LCase(sOption) = "no_hull" Then
            iHull = -1
        End If
        Try
            Return WriteEdges(Triangles(pTin), SRefOf(pTin), sOut, bZ, iHull)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    Friend Function Tin2Edges(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ESRITin2Edges(pTin, sOut, bZ, String.Empty, sMsg)
    End Function

    ' The 3D edges; bOverwrite (an existing output was already removed by the tool) and the unit system are not used.
    Friend Function ET_GPCreateEsriTINEdges(ByVal pTin As ITin, ByVal sOut As String, ByVal bOverwrite As Boolean, ByVal sUnits As String, ByRef sMsg As String) As IFeatureClass
        Return ESRITin2Edges(pTin, sOut, True, String.Empty, sMsg)
    End Function

    Friend Function PolygonZTinEdges2Feature(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Try
            Return WriteEdges(Triangles(pFC), SRefOf(pFC), sOut, bZ, 0)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    Friend Function Grid2Edges(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return PolygonZTinEdges2Feature(pFC, sOut, bZ, sMsg)
    End Function

    Friend Function ET_EditEdgePolygonZValues(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bOverwrite As Boolean, ByRef sMsg As String) As IFeatureClass
        Return PolygonZTinEdges2Feature(pFC, sOut, True, sMsg)
    End Function

    ' The edges in sOut and, with bNode, the nodes beside it (NodesName).
    Friend Function Tin2Edges_Nodes(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByVal bNode As Boolean, ByRef sMsg As String) As IFeatureClass
        If bNode AndAlso ESRITin2Nodes(pTin, NodesName(sOut), bZ, sMsg) Is Nothing Then Return Nothing
        Return Tin2Edges(pTin, sOut, bZ, sMsg)
    End Function

    Friend Function Grid2Edges_Nodes(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByVal bNode As Boolean, ByRef sMsg As String) As IFeatureClass
        If bNode AndAlso Grid2Nodes(pFC, NodesName(sOut), bZ, sMsg) Is Nothing Then Return Nothing
        Return Grid2Edges(pFC, sOut, bZ, sMsg)
    End Function
#End Region

#Region "Peaks and sinks"
    Friend Function PeakAndSinkCentersTin(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByVal bNoFlat As Boolean, ByRef sMsg As String) As IFeatureClass
        Try
            Return WritePeaksAndSinks(Triangles(pTin), SRefOf(pTin), sOut, bZ, True, True, bNoFlat, False)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    Friend Function PeakAndSinkCentersPolygonZTin(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByVal bNoFlat As Boolean, ByRef sMsg As String) As IFeatureClass
        Try
            Return WritePeaksAndSinks(Triangles(pFC), SRefOf(pFC), sOut, bZ, True, True, bNoFlat, False)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    ' The sinks (bFindSinks) or the peaks; bFillPit is not used.
    Friend Function ET_TinSinksAndPeaks(ByVal pTin As ITin, ByVal sOut As String, ByVal bFindSinks As Boolean, ByVal bFillPit As Boolean, ByRef sMsg As String) As IFeatureClass
        Try
            Return WritePeaksAndSinks(Triangles(pTin), SRefOf(pTin), sOut, True, Not bFindSinks, bFindSinks, True, False)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    ' Peaks and sinks of a PolygonZ TIN; bIgnoreNoData leaves out nodes at height 0 (nulls disguised as zeroes). Nodes
    ' without height never qualify, so bRemoveNull needs no step of its own.
    Friend Function CreatePeaksAndSinksFromZTIN(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bIgnoreNoData As Boolean, ByVal bRemoveNull As Boolean, _
                                                ByRef sMsg As String) As IFeatureClass
        Try
            Return WritePeaksAndSinks(Triangles(pFC), SRefOf(pFC), sOut, True, True, True, True, bIgnoreNoData)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function
#End Region

#Region "New TINs"
    ' A TIN from the shapes of pFC added as sType (mass points, hard or soft lines), heights from sZField.
    Friend Function ET_BuildTin(ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByVal sZField As String, ByVal sType As String, ByRef sMsg As String) As ITin
        Try
            Return BuildTin(sOutTin, SRefOf(pFC), {}, pFC, sZField, SurfaceType(sType))
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    ' A TIN on the nodes of a PolygonZ TIN.
    Friend Function PolygonFCToTIN(ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByRef sMsg As String) As ITin
        Try
            Return BuildTin(sOutTin, SRefOf(pFC), Nodes(Triangles(pFC)).Values, Nothing, String.Empty, esriTinSurfaceType.esriTinMassPoint)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    Friend Function PolygonZ2ESRITin(ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByRef sMsg As String) As ITin
        Return PolygonFCToTIN(pFC, sOutTin, sMsg)
    End Function

    ' A TIN sOutTin on the nodes of the TIN pTinDs with the shapes of pFC added as sMode.
    Friend Function ET_ModifyESRITIN(ByVal sTinName As String, ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByVal pTinDs As IGeoDataset, _
                                     ByVal sHeightField As String, ByVal sMode As String, ByRef sMsg As String) As ITin
        Try
            Return BuildTin(sOutTin, pTinDs.SpatialReference, Nodes(Triangles(CType(pTinDs, ITin))).Values, pFC, sHeightField, SurfaceType(sMode))
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    ' A PolygonZ TIN triangulated from the shapes of pFC, with slope, aspect, areas and hillshade for the sun at dAz/dAlt.
    Friend Function ET_CreatePolygonTIN(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sHeightField As String, ByVal dAz As Double, ByVal dAlt As Double, _
                                        ByRef sMsg As String) As IFeatureClass
        Try
            Return TinClassFrom({}, pFC, sHeightField, SRefOf(pFC), sOut, dAz, dAlt, True)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    ' As ET_CreatePolygonTIN, on the nodes of the PolygonZ TIN pZTin with the shapes of pFC added.
    Friend Function ET_ModifyPolygonWithZTIN(ByVal pFC As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOut As String, ByVal sHeightField As String, _
                                             ByVal dAz As Double, ByVal dAlt As Double, ByRef sMsg As String) As IFeatureClass
        Try
            Return TinClassFrom(Nodes(Triangles(pZTin)).Values, pFC, sHeightField, SRefOf(pZTin), sOut, dAz, dAlt, True)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    ' A PolygonZ TIN of the shapes (with Z) of pFC; sKey and the two numbers are not used.
    Friend Function TIN_ET_GenTIN(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sKey As String, ByVal d1 As Double, ByVal d2 As Double, _
                                  ByRef sStatus As String) As IFeatureClass
        Try
            Return TinClassFrom({}, pFC, String.Empty, SRefOf(pFC), sOut, 0, 0, False)
        Catch ex As Exception
            ReportTinError(ex, sStatus)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Features on surfaces"
    ' The features with heights from a TIN, at their vertices only (bVertex) or also where they cross its edges.
    Friend Function ETG_AddFeaturesTo3DTin(ByVal pFC As IFeatureClass, ByVal pTin As ITin, ByVal sOut As String, ByVal bVertex As Boolean, ByRef sMsg As String) As IFeatureClass
        Try
            Return DrapeClass(pFC, Triangles(pTin), sOut, bVertex)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    Friend Function ETG_AddFeaturesToPolygonZTin(ByVal pFC As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOut As String, ByVal bVertex As Boolean, ByRef sMsg As String) As IFeatureClass
        Try
            Return DrapeClass(pFC, Triangles(pZTin), sOut, bVertex)
        Catch ex As Exception
            ReportTinError(ex, sMsg)
            Return Nothing
        End Try
    End Function

    ' bBreaklines: heights also where the features cross the TIN's edges.
    Friend Function Utils_FeaturesTo3DEsriTIN(ByVal pFC As IFeatureClass, ByVal pTin As ITin, ByVal sOut As String, ByVal bBreaklines As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ETG_AddFeaturesTo3DTin(pFC, pTin, sOut, Not bBreaklines, sMsg)
    End Function

    ' bInfer: heights also where the features cross the triangles' edges.
    Friend Function Utils_FeaturesTo3DPolygonZTIN(ByVal pFC As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOut As String, ByVal bInfer As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ETG_AddFeaturesToPolygonZTin(pFC, pZTin, sOut, Not bInfer, sMsg)
    End Function

    ' The lines with heights at their vertices and (unless bVertex) where they cross the TIN's edges, fields kept.
    Friend Function ET_PolylinesToPoints(ByVal pLines As IFeatureClass, ByVal pTin As ITin, ByVal sOut As String, ByVal bVertex As Boolean, ByVal sTitle As String) As IFeatureClass
        Return ETG_AddFeaturesTo3DTin(pLines, pTin, sOut, bVertex, sTitle)
    End Function

    Friend Function ET_PolylinesToPointsETTin(ByVal pLines As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOut As String, ByVal bVertex As Boolean, ByVal sTitle As String) As IFeatureClass
        Return ETG_AddFeaturesToPolygonZTin(pLines, pZTin, sOut, bVertex, sTitle)
    End Function


    ' The lines of pFC cut where they cross one another, as lines of sOut without Z; sName gets sOut and nStartUID is
    ' raised by the number of pieces. bFlag, dFuzz and nMax are not used.
    Friend Function ET_FCLineCut(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bFlag As Boolean, ByVal dFuzz As Double, ByVal nMax As Integer, _
                                 ByRef sName As String, ByRef nStartUID As Integer) As IFeatureClass
        sName = sOut
        Try
            Dim pPaths As New List(Of List(Of IPoint))
            Dim pCursor As IFeatureCursor = pFC.Search(Nothing, False), pFeature As IFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                Dim pParts As IGeometryCollection = TryCast(pFeature.Shape, IGeometryCollection)
                Dim iParts As Integer = 0
                If pParts IsNot Nothing Then iParts = pParts.GeometryCount
                For i As Integer = 0 To iParts - 1
                    Dim pPoints As IPointCollection = CType(pParts.Geometry(i), IPointCollection)
                    Dim pPath As New List(Of IPoint)
                    For k As Integer = 0 To pPoints.PointCount - 1
                        pPath.Add(pPoints.Point(k))
                    Next
                    pPaths.Add(pPath)
                Next
                pFeature = pCursor.NextFeature
            Loop
            Dim pSegments As New List(Of IPoint())
            For Each pPath As List(Of IPoint) In pPaths
                Dim pPrev As IPoint = pPath(0)
                For k As Integer = 1 To pPath.Count - 1
                    pSegments.Add(New IPoint() {pPrev, pPath(k)})
                    pPrev = pPath(k)
                Next
            Next
            Dim pNew As IFeatureClass = NewClass(sOut, "Polyline", SRefOf(pFC), False)
            For Each pPath As List(Of IPoint) In pPaths
                Dim pPiece As New List(Of IPoint) From {pPath(0)}
                For k As Integer = 0 To pPath.Count - 2
                    Dim pA As IPoint = pPath(k), pB As IPoint = pPath(k + 1)
                    For Each dT As Double In Crossings(pA, pB, pSegments)
                        pPiece.Add(PointZ(pA.X + dT * (pB.X - pA.X), pA.Y + dT * (pB.Y - pA.Y), 0, False))
                        AddFeature(pNew, MakeLine(pPiece, False))
                        nStartUID += 1
                        pPiece = New List(Of IPoint) From {pPiece(pPiece.Count - 1)}
                    Next
                    pPiece.Add(pB)
                Next
                AddFeature(pNew, MakeLine(pPiece, False))
                nStartUID += 1
            Next
            Return pNew
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_FCLineCut", False)
            Return Nothing
        End Try
    End Function
#End Region

End Module
End Namespace
