' ConversionFlags: TIN conversions. A surface is read as its triangles, from a TIN (ITinAdvanced) or from a PolygonZ TIN
' (a feature class of triangles with Z); its triangles, nodes, edges, peaks and sinks, features draped on it and new
' TINs (triangulated by ITinEdit) are written through ArcObjects. Each worker returns Nothing with the reason in its
' message argument on failure.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools
Partial Module ConversionFlags

#Region "Surfaces"
    Private Function PointZ(ByVal x As Double, ByVal y As Double, ByVal z As Double, Optional ByVal bZ As Boolean = True) As IPoint
        Dim p As IPoint = New Point
        p.PutCoords(x, y)
        If bZ Then p.Z = z
        CType(p, IZAware).ZAware = bZ
        Return p
    End Function

    ' The triangles of a TIN's data area, each as its three nodes.
    Private Function Triangles(ByVal pTin As ITin) As List(Of IPoint())
        Dim pAdv As ITinAdvanced = CType(pTin, ITinAdvanced), lst As New List(Of IPoint())
        For i As Integer = 1 To pAdv.TriangleCount
            Dim t As ITinTriangle = pAdv.GetTriangle(i)
            If t.IsInsideDataArea AndAlso Not t.IsEmpty Then lst.Add({0, 1, 2}.Select(Function(k) PointZ(t.Node(k).X, t.Node(k).Y, t.Node(k).Z)).ToArray())
        Next
        Return lst
    End Function

    ' The triangles of a PolygonZ TIN: the first three vertices of each shape.
    Private Function Triangles(ByVal pFC As IFeatureClass) As List(Of IPoint())
        Dim lst As New List(Of IPoint()), pCursor As IFeatureCursor = pFC.Search(Nothing, False)
        Dim pFeature As IFeature = pCursor.NextFeature
        Do Until pFeature Is Nothing
            Dim pc As IPointCollection = TryCast(pFeature.Shape, IPointCollection)
            If pc IsNot Nothing AndAlso pc.PointCount >= 3 Then lst.Add({pc.Point(0), pc.Point(1), pc.Point(2)})
            pFeature = pCursor.NextFeature
        Loop
        Return lst
    End Function

    Private Function SRefOf(ByVal pDataset As Object) As ISpatialReference
        Return CType(pDataset, IGeoDataset).SpatialReference
    End Function

    Private Function NodeKey(ByVal p As IPoint) As String
        Return p.X.ToString("R") & " " & p.Y.ToString("R")
    End Function

    ' Each node once, by its key.
    Private Function Nodes(ByVal tris As List(Of IPoint())) As Dictionary(Of String, IPoint)
        Dim d As New Dictionary(Of String, IPoint)
        For Each p As IPoint In tris.SelectMany(Function(t) t)
            d(NodeKey(p)) = p
        Next
        Return d
    End Function

    ' Each edge once, by its key, with the number of triangles that hold it (1 on the hull).
    Private Function Edges(ByVal tris As List(Of IPoint()), ByVal counts As Dictionary(Of String, Integer)) As Dictionary(Of String, IPoint())
        Dim d As New Dictionary(Of String, IPoint())
        For Each t As IPoint() In tris
            For k As Integer = 0 To 2
                Dim a As IPoint = t(k), b As IPoint = t((k + 1) Mod 3)
                Dim sA As String = NodeKey(a), sB As String = NodeKey(b)
                Dim sKey As String = If(String.CompareOrdinal(sA, sB) < 0, sA & "|" & sB, sB & "|" & sA)
                d(sKey) = {a, b}
                counts(sKey) = If(counts.ContainsKey(sKey), counts(sKey), 0) + 1
            Next
        Next
        Return d
    End Function

    ' Z at (x, y) on the plane of the triangle holding it; NaN off the surface.
    Private Function SurfaceZ(ByVal tris As List(Of IPoint()), ByVal x As Double, ByVal y As Double) As Double
        For Each t As IPoint() In tris
            Dim p As IPoint = t(0), q As IPoint = t(1), r As IPoint = t(2)
            Dim d As Double = (q.Y - r.Y) * (p.X - r.X) + (r.X - q.X) * (p.Y - r.Y)
            If d = 0 Then Continue For
            Dim a As Double = ((q.Y - r.Y) * (x - r.X) + (r.X - q.X) * (y - r.Y)) / d, b As Double = ((r.Y - p.Y) * (x - r.X) + (p.X - r.X) * (y - r.Y)) / d
            If a >= -0.000000001 AndAlso b >= -0.000000001 AndAlso a + b <= 1.000000001 Then Return a * p.Z + b * q.Z + (1 - a - b) * r.Z
        Next
        Return Double.NaN
    End Function

    ' Where segment a-b crosses segment c-d, as a fraction of a-b; -1 when they don't cross.
    Private Function Crossing(ByVal a As IPoint, ByVal b As IPoint, ByVal c As IPoint, ByVal d As IPoint) As Double
        Dim den As Double = (b.X - a.X) * (d.Y - c.Y) - (b.Y - a.Y) * (d.X - c.X)
        If den = 0 Then Return -1
        Dim t As Double = ((c.X - a.X) * (d.Y - c.Y) - (c.Y - a.Y) * (d.X - c.X)) / den
        Dim u As Double = ((c.X - a.X) * (b.Y - a.Y) - (c.Y - a.Y) * (b.X - a.X)) / den
        Return If(u >= 0 AndAlso u <= 1 AndAlso t >= 0 AndAlso t <= 1, t, -1)
    End Function

    ' The TIN of the map's TIN layer named sName.
    Private Function TinByName(ByVal sName As String) As ITin
        Dim pLayer As ESRI.ArcGIS.Carto.ITinLayer = LayerQueries.ET_GetTinLayer(sName)
        If pLayer Is Nothing Then Throw New ArgumentException("No TIN layer named " & sName)
        Return pLayer.Dataset
    End Function

    ' Runs work, giving Nothing and its error in sMsg when it throws.
    Private Function Run(Of T As Class)(ByVal work As Func(Of T), ByRef sMsg As String) As T
        Try
            Return work()
        Catch ex As Exception
            sMsg = ex.Message
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ConversionFlags", False)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Writing"
    ' A new feature class sOut of sShape ("Point", "Polyline", "Polygon"), with Z when bZ and the fields named (TYPE is
    ' text, the others Double).
    Private Function NewClass(ByVal sOut As String, ByVal sShape As String, ByVal pSRef As ISpatialReference, ByVal bZ As Boolean, _
                              ByVal ParamArray sFields() As String) As IFeatureClass
        Dim pFC As IFeatureClass = FieldConverter.CreateFeatureClass(sOut, String.Empty, sShape, pSRef, String.Empty, bZ, False)
        If pFC Is Nothing Then Throw New IO.IOException("Cannot create " & sOut)
        For Each s As String In sFields
            WorkspaceTypeResolver.ET_AddField(pFC, s, If(s = "TYPE", "Text", "Double"), 16, If(s = "TYPE", 0, 5), String.Empty, 0)
        Next
        Return pFC
    End Function

    ' Adds one feature: its shape, then pairs of field name and value.
    Private Sub AddFeature(ByVal pFC As IFeatureClass, ByVal pShape As IGeometry, ByVal ParamArray nv() As Object)
        Dim pBuffer As IFeatureBuffer = pFC.CreateFeatureBuffer
        pBuffer.Shape = pShape
        For i As Integer = 0 To nv.Length - 2 Step 2
            pBuffer.Value(pFC.FindField(CStr(nv(i)))) = nv(i + 1)
        Next
        pFC.Insert(True).InsertFeature(pBuffer)
    End Sub

    Private Function MakeLine(ByVal pts As IEnumerable(Of IPoint), ByVal bZ As Boolean) As IPolyline
        Dim pLine As IPointCollection = New Polyline
        For Each p As IPoint In pts
            pLine.AddPoint(PointZ(p.X, p.Y, p.Z, bZ))
        Next
        CType(pLine, IZAware).ZAware = bZ
        Return CType(pLine, IPolyline)
    End Function

    ' The triangles as PolygonZ features of sOut; with bAnalyse also their Z range, slope, aspect, hillshade for the
    ' sun at dAz/dAlt and areas (ClassBreakTools).
    Private Function WriteTriangles(ByVal tris As List(Of IPoint()), ByVal pSRef As ISpatialReference, ByVal sOut As String, _
                                    ByVal dAz As Double, ByVal dAlt As Double, ByVal bAnalyse As Boolean) As IFeatureClass
        Dim sFile As String = If(bAnalyse, FieldConverter.ET_GetTempLayerFilename("tmpFC", sOut), sOut)
        Dim pFC As IFeatureClass = NewClass(sFile, "Polygon", pSRef, True)
        For Each t As IPoint() In tris
            Dim pRing As IPointCollection = New Polygon
            For Each k As Integer In {0, 1, 2, 0}
                pRing.AddPoint(PointZ(t(k).X, t(k).Y, t(k).Z))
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
    Private Function WriteNodes(ByVal tris As List(Of IPoint()), ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal bZ As Boolean) As IFeatureClass
        Dim pFC As IFeatureClass = NewClass(sOut, "Point", pSRef, bZ, "Z")
        For Each p As IPoint In Nodes(tris).Values
            AddFeature(pFC, PointZ(p.X, p.Y, p.Z, bZ), "Z", p.Z)
        Next
        Return pFC
    End Function

    ' Each edge as a line (3D when bZ): all of them (iHull 0), only those on the hull (1) or only the inner ones (-1).
    Private Function WriteEdges(ByVal tris As List(Of IPoint()), ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal bZ As Boolean, _
                                ByVal iHull As Integer) As IFeatureClass
        Dim pFC As IFeatureClass = NewClass(sOut, "Polyline", pSRef, bZ)
        Dim counts As New Dictionary(Of String, Integer)
        For Each e As KeyValuePair(Of String, IPoint()) In Edges(tris, counts)
            If iHull = 0 OrElse (iHull = 1) = (counts(e.Key) = 1) Then AddFeature(pFC, MakeLine(e.Value, bZ))
        Next
        Return pFC
    End Function

    ' The inner nodes above (PEAK) or below (SINK) all their neighbours, with TYPE and Z; level neighbours are allowed
    ' unless bNoFlat (one must differ); nodes at height 0 are left out with bSkipZero.
    Private Function WritePeaksAndSinks(ByVal tris As List(Of IPoint()), ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal bZ As Boolean, _
                                        ByVal bPeaks As Boolean, ByVal bSinks As Boolean, ByVal bNoFlat As Boolean, ByVal bSkipZero As Boolean) As IFeatureClass
        Dim counts As New Dictionary(Of String, Integer), allNodes As Dictionary(Of String, IPoint) = Nodes(tris)
        Dim around As New Dictionary(Of String, List(Of Double)), hull As New HashSet(Of String)
        For Each e As KeyValuePair(Of String, IPoint()) In Edges(tris, counts)
            For k As Integer = 0 To 1
                Dim sKey As String = NodeKey(e.Value(k))
                If Not around.ContainsKey(sKey) Then around(sKey) = New List(Of Double)
                around(sKey).Add(e.Value(1 - k).Z)
                If counts(e.Key) = 1 Then hull.Add(sKey)
            Next
        Next
        Dim pFC As IFeatureClass = NewClass(sOut, "Point", pSRef, bZ, "TYPE", "Z")
        For Each n As KeyValuePair(Of String, IPoint) In allNodes
            Dim z As Double = n.Value.Z, zs As List(Of Double) = around(n.Key)
            If hull.Contains(n.Key) OrElse (bSkipZero AndAlso z = 0) Then Continue For
            Dim sType As String = Nothing
            If bPeaks AndAlso zs.All(Function(v) If(bNoFlat, v < z, v <= z)) AndAlso zs.Any(Function(v) v < z) Then sType = "PEAK"
            If bSinks AndAlso zs.All(Function(v) If(bNoFlat, v > z, v >= z)) AndAlso zs.Any(Function(v) v > z) Then sType = "SINK"
            If sType IsNot Nothing Then AddFeature(pFC, PointZ(n.Value.X, n.Value.Y, z, bZ), "TYPE", sType, "Z", z)
        Next
        Return pFC
    End Function

    ' The vertices of a part with their surface Z and, unless bVertexOnly, a vertex where a segment crosses an edge.
    Private Function DrapePart(ByVal pc As IPointCollection, ByVal tris As List(Of IPoint()), ByVal edgeList As List(Of IPoint()), ByVal bVertexOnly As Boolean) As List(Of IPoint)
        Dim pts As New List(Of IPoint)
        For i As Integer = 0 To pc.PointCount - 1
            Dim a As IPoint = pc.Point(i)
            pts.Add(PointZ(a.X, a.Y, SurfaceZ(tris, a.X, a.Y)))
            If bVertexOnly OrElse i = pc.PointCount - 1 Then Continue For
            Dim b As IPoint = pc.Point(i + 1)
            For Each t As Double In edgeList.Select(Function(e) Crossing(a, b, e(0), e(1))).Where(Function(v) v > 0 AndAlso v < 1).Distinct().OrderBy(Function(v) v)
                Dim x As Double = a.X + t * (b.X - a.X), y As Double = a.Y + t * (b.Y - a.Y)
                pts.Add(PointZ(x, y, SurfaceZ(tris, x, y)))
            Next
        Next
        Return pts
    End Function

    ' Copies of the features of pFC (points, lines, polygons) in sOut with Z from the surface (DrapePart).
    Private Function DrapeClass(ByVal pFC As IFeatureClass, ByVal tris As List(Of IPoint()), ByVal sOut As String, ByVal bVertexOnly As Boolean) As IFeatureClass
        Dim edgeList As List(Of IPoint()) = Edges(tris, New Dictionary(Of String, Integer)).Values.ToList()
        Dim fieldDic As New Dictionary(Of String, String)
        Dim pOut As IFeatureClass = FieldConverter.ET_CreateFeatureClassByTemplate(pFC, sOut, String.Empty, String.Empty, fieldDic, SRefOf(pFC), True, False)
        If pOut Is Nothing Then Throw New IO.IOException("Cannot create " & sOut)
        Dim pInsert As IFeatureCursor = pOut.Insert(True), pBuffer As IFeatureBuffer = pOut.CreateFeatureBuffer
        Dim pCursor As IFeatureCursor = pFC.Search(Nothing, False), pFeature As IFeature = pCursor.NextFeature
        Do Until pFeature Is Nothing
            Dim pShape As IGeometry = pFeature.ShapeCopy, pNew As IGeometry = Nothing
            If TypeOf pShape Is IPoint Then
                Dim p As IPoint = CType(pShape, IPoint)
                pNew = PointZ(p.X, p.Y, SurfaceZ(tris, p.X, p.Y))
            ElseIf TypeOf pShape Is IPolyline OrElse TypeOf pShape Is IPolygon Then
                Dim bPolygon As Boolean = TypeOf pShape Is IPolygon, pIn As IGeometryCollection = CType(pShape, IGeometryCollection)
                Dim pParts As IGeometryCollection = If(bPolygon, CType(New Polygon, IGeometryCollection), CType(New Polyline, IGeometryCollection))
                For i As Integer = 0 To pIn.GeometryCount - 1
                    Dim pPart As IPointCollection = If(bPolygon, CType(New Ring, IPointCollection), CType(New Path, IPointCollection))
                    For Each p As IPoint In DrapePart(CType(pIn.Geometry(i), IPointCollection), tris, edgeList, bVertexOnly)
                        pPart.AddPoint(p)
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
        Dim s As String = LCase(sMode)
        Return If(s.Contains("hard"), esriTinSurfaceType.esriTinHardLine, If(s.Contains("soft"), esriTinSurfaceType.esriTinSoftLine, esriTinSurfaceType.esriTinMassPoint))
    End Function

    ' A TIN at sOutTin triangulated from the points and the shapes of pFC as eType (heights from sHeightField, or the
    ' shapes' Z when it isn't a field of pFC).
    Private Function BuildTin(ByVal sOutTin As String, ByVal pSRef As ISpatialReference, ByVal points As IEnumerable(Of IPoint), ByVal pFC As IFeatureClass, _
                              ByVal sHeightField As String, ByVal eType As esriTinSurfaceType) As ITin
        Dim pEdit As ITinEdit = New Tin, pEnv As IEnvelope = New Envelope
        pEnv.SpatialReference = pSRef
        pEdit.InitNew(pEnv)
        For Each p As IPoint In points
            pEdit.AddPointZ(p, 0)
        Next
        If pFC IsNot Nothing Then
            Dim i As Integer = If(String.IsNullOrEmpty(sHeightField), -1, pFC.FindField(sHeightField))
            pEdit.AddFromFeatureClass(pFC, Nothing, If(i < 0, Nothing, pFC.Fields.Field(i)), Nothing, eType)
        End If
        pEdit.SaveAs(sOutTin, True)
        Return CType(pEdit, ITin)
    End Function

    ' The triangles of a TIN built in a temporary folder from the points and pFC, written by WriteTriangles.
    Private Function TinClassFrom(ByVal points As IEnumerable(Of IPoint), ByVal pFC As IFeatureClass, ByVal sHeightField As String, ByVal pSRef As ISpatialReference, _
                                  ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, ByVal bAnalyse As Boolean) As IFeatureClass
        Dim sTin As String = FieldConverter.ET_GetTempLayerFilename("tmpTin", IO.Path.ChangeExtension(sOut, Nothing))
        Try
            Return WriteTriangles(Triangles(BuildTin(sTin, pSRef, points, pFC, sHeightField, esriTinSurfaceType.esriTinMassPoint)), pSRef, sOut, dAz, dAlt, bAnalyse)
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
        Return Run(Function() WriteTriangles(Triangles(TinByName(sTinName)), pSRef, sOut, dAz, dAlt, False), sMsg)
    End Function

    Friend Function ET_Tin2PFC(ByVal sTinName As String, ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, _
                               ByRef sMsg As String) As IFeatureClass
        Return ET_TinToFC(sTinName, pSRef, sOut, dAz, dAlt, sMsg)
    End Function

    ' As ET_TinToFC, with each triangle's slope, aspect, areas and hillshade for the sun at dAz and altitude dAlt.
    Friend Function EsriTINToPolygon(ByVal sTinName As String, ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, _
                                     ByRef sMsg As String) As IFeatureClass
        Return Run(Function() WriteTriangles(Triangles(TinByName(sTinName)), pSRef, sOut, dAz, dAlt, True), sMsg)
    End Function

    Friend Function CreateTinToPolygon(ByVal sTinName As String, ByVal pSRef As ISpatialReference, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, _
                                       ByRef sMsg As String) As IFeatureClass
        Return EsriTINToPolygon(sTinName, pSRef, sOut, dAz, dAlt, sMsg)
    End Function
#End Region

#Region "Nodes and edges"
    Friend Function ESRITin2Nodes(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return Run(Function() WriteNodes(Triangles(pTin), SRefOf(pTin), sOut, bZ), sMsg)
    End Function

    ' sType, the wizard's node type, chooses nothing: the stand-in's TIN nodes are all mass points.
    Friend Function Tin2Nodes(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByVal sType As String, ByRef sMsg As String) As IFeatureClass
        Return ESRITin2Nodes(pTin, sOut, bZ, sMsg)
    End Function

    Friend Function PolygonZTinNodes2Feature(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return Run(Function() WriteNodes(Triangles(pFC), SRefOf(pFC), sOut, bZ), sMsg)
    End Function

    Friend Function Grid2Nodes(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return PolygonZTinNodes2Feature(pFC, sOut, bZ, sMsg)
    End Function

    Friend Function ET_ConvertPolygonToNodesPolyLine(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return PolygonZTinNodes2Feature(pFC, sOut, bZ, sMsg)
    End Function

    ' sOption "only_hull" or "no_hull" limits the edges to the hull or to the inner ones; any other gives all.
    Friend Function ESRITin2Edges(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByVal sOption As String, ByRef sMsg As String) As IFeatureClass
        Dim iHull As Integer = If(LCase(sOption) = "only_hull", 1, If(LCase(sOption) = "no_hull", -1, 0))
        Return Run(Function() WriteEdges(Triangles(pTin), SRefOf(pTin), sOut, bZ, iHull), sMsg)
    End Function

    Friend Function Tin2Edges(ByVal pTin As ITin, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return ESRITin2Edges(pTin, sOut, bZ, String.Empty, sMsg)
    End Function

    ' The 3D edges; bOverwrite (an existing output was already removed by the tool) and the unit system are not used.
    Friend Function ET_GPCreateEsriTINEdges(ByVal pTin As ITin, ByVal sOut As String, ByVal bOverwrite As Boolean, ByVal sUnits As String, ByRef sMsg As String) As IFeatureClass
        Return ESRITin2Edges(pTin, sOut, True, String.Empty, sMsg)
    End Function

    Friend Function PolygonZTinEdges2Feature(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByRef sMsg As String) As IFeatureClass
        Return Run(Function() WriteEdges(Triangles(pFC), SRefOf(pFC), sOut, bZ, 0), sMsg)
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
        Return Run(Function() WritePeaksAndSinks(Triangles(pTin), SRefOf(pTin), sOut, bZ, True, True, bNoFlat, False), sMsg)
    End Function

    Friend Function PeakAndSinkCentersPolygonZTin(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bZ As Boolean, ByVal bNoFlat As Boolean, ByRef sMsg As String) As IFeatureClass
        Return Run(Function() WritePeaksAndSinks(Triangles(pFC), SRefOf(pFC), sOut, bZ, True, True, bNoFlat, False), sMsg)
    End Function

    ' The sinks (bFindSinks) or the peaks; bFillPit is not used.
    Friend Function ET_TinSinksAndPeaks(ByVal pTin As ITin, ByVal sOut As String, ByVal bFindSinks As Boolean, ByVal bFillPit As Boolean, ByRef sMsg As String) As IFeatureClass
        Return Run(Function() WritePeaksAndSinks(Triangles(pTin), SRefOf(pTin), sOut, True, Not bFindSinks, bFindSinks, True, False), sMsg)
    End Function

    ' Peaks and sinks of a PolygonZ TIN; bIgnoreNoData leaves out nodes at height 0 (nulls disguised as zeroes). Nodes
    ' without height never qualify, so bRemoveNull needs no step of its own.
    Friend Function CreatePeaksAndSinksFromZTIN(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal bIgnoreNoData As Boolean, ByVal bRemoveNull As Boolean, _
                                                ByRef sMsg As String) As IFeatureClass
        Return Run(Function() WritePeaksAndSinks(Triangles(pFC), SRefOf(pFC), sOut, True, True, True, True, bIgnoreNoData), sMsg)
    End Function
#End Region

#Region "New TINs"
    ' A TIN from the shapes of pFC added as sType (mass points, hard or soft lines), heights from sZField.
    Friend Function ET_BuildTin(ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByVal sZField As String, ByVal sType As String, ByRef sMsg As String) As ITin
        Return Run(Function() BuildTin(sOutTin, SRefOf(pFC), {}, pFC, sZField, SurfaceType(sType)), sMsg)
    End Function

    ' A TIN on the nodes of a PolygonZ TIN.
    Friend Function PolygonFCToTIN(ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByRef sMsg As String) As ITin
        Return Run(Function() BuildTin(sOutTin, SRefOf(pFC), Nodes(Triangles(pFC)).Values, Nothing, String.Empty, esriTinSurfaceType.esriTinMassPoint), sMsg)
    End Function

    Friend Function PolygonZ2ESRITin(ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByRef sMsg As String) As ITin
        Return PolygonFCToTIN(pFC, sOutTin, sMsg)
    End Function

    ' A TIN sOutTin on the nodes of the TIN pTinDs with the shapes of pFC added as sMode.
    Friend Function ET_ModifyESRITIN(ByVal sTinName As String, ByVal pFC As IFeatureClass, ByVal sOutTin As String, ByVal pTinDs As IGeoDataset, _
                                     ByVal sHeightField As String, ByVal sMode As String, ByRef sMsg As String) As ITin
        Return Run(Function() BuildTin(sOutTin, pTinDs.SpatialReference, Nodes(Triangles(CType(pTinDs, ITin))).Values, pFC, sHeightField, SurfaceType(sMode)), sMsg)
    End Function

    ' A PolygonZ TIN triangulated from the shapes of pFC, with slope, aspect, areas and hillshade for the sun at dAz/dAlt.
    Friend Function ET_CreatePolygonTIN(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sHeightField As String, ByVal dAz As Double, ByVal dAlt As Double, _
                                        ByRef sMsg As String) As IFeatureClass
        Return Run(Function() TinClassFrom({}, pFC, sHeightField, SRefOf(pFC), sOut, dAz, dAlt, True), sMsg)
    End Function

    ' As ET_CreatePolygonTIN, on the nodes of the PolygonZ TIN pZTin with the shapes of pFC added.
    Friend Function ET_ModifyPolygonWithZTIN(ByVal pFC As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOut As String, ByVal sHeightField As String, _
                                             ByVal dAz As Double, ByVal dAlt As Double, ByRef sMsg As String) As IFeatureClass
        Return Run(Function() TinClassFrom(Nodes(Triangles(pZTin)).Values, pFC, sHeightField, SRefOf(pZTin), sOut, dAz, dAlt, True), sMsg)
    End Function

    ' A PolygonZ TIN of the shapes (with Z) of pFC; sKey and the two numbers are not used.
    Friend Function TIN_ET_GenTIN(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sKey As String, ByVal d1 As Double, ByVal d2 As Double, _
                                  ByRef sStatus As String) As IFeatureClass
        Return Run(Function() TinClassFrom({}, pFC, String.Empty, SRefOf(pFC), sOut, 0, 0, False), sStatus)
    End Function
#End Region

#Region "Features on surfaces"
    ' The features with heights from a TIN, at their vertices only (bVertex) or also where they cross its edges.
    Friend Function ETG_AddFeaturesTo3DTin(ByVal pFC As IFeatureClass, ByVal pTin As ITin, ByVal sOut As String, ByVal bVertex As Boolean, ByRef sMsg As String) As IFeatureClass
        Return Run(Function() DrapeClass(pFC, Triangles(pTin), sOut, bVertex), sMsg)
    End Function

    Friend Function ETG_AddFeaturesToPolygonZTin(ByVal pFC As IFeatureClass, ByVal pZTin As IFeatureClass, ByVal sOut As String, ByVal bVertex As Boolean, ByRef sMsg As String) As IFeatureClass
        Return Run(Function() DrapeClass(pFC, Triangles(pZTin), sOut, bVertex), sMsg)
    End Function

    ' bBreaklines: heights also where the features cross the TIN's edges.
    Friend Function fq(ByVal pFC As IFeatureClass, ByVal pTin As ITin, ByVal sOut As String, ByVal bBreaklines As Boolean, ByRef sMsg As String) As IFeatureClass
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
            Dim paths As New List(Of List(Of IPoint))
            Dim pCursor As IFeatureCursor = pFC.Search(Nothing, False), pFeature As IFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                Dim pc As IGeometryCollection = TryCast(pFeature.Shape, IGeometryCollection)
                For i As Integer = 0 To If(pc Is Nothing, 0, pc.GeometryCount) - 1
                    Dim pts As IPointCollection = CType(pc.Geometry(i), IPointCollection)
                    paths.Add(Enumerable.Range(0, pts.PointCount).Select(Function(k) pts.Point(k)).ToList())
                Next
                pFeature = pCursor.NextFeature
            Loop
            Dim segs As List(Of IPoint()) = paths.SelectMany(Function(p) Enumerable.Range(0, p.Count - 1).Select(Function(k) New IPoint() {p(k), p(k + 1)})).ToList()
            Dim pNew As IFeatureClass = NewClass(sOut, "Polyline", SRefOf(pFC), False)
            For Each p As List(Of IPoint) In paths
                Dim piece As New List(Of IPoint) From {p(0)}
                For k As Integer = 0 To p.Count - 2
                    Dim a As IPoint = p(k), b As IPoint = p(k + 1)
                    For Each t As Double In segs.Select(Function(sg) Crossing(a, b, sg(0), sg(1))).Where(Function(v) v > 0 AndAlso v < 1).Distinct().OrderBy(Function(v) v)
                        piece.Add(PointZ(a.X + t * (b.X - a.X), a.Y + t * (b.Y - a.Y), 0, False))
                        AddFeature(pNew, MakeLine(piece, False))
                        nStartUID += 1
                        piece = New List(Of IPoint) From {piece.Last()}
                    Next
                    piece.Add(b)
                Next
                AddFeature(pNew, MakeLine(piece, False))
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
