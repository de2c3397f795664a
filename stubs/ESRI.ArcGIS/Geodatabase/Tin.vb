' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geodatabase TINs (surface, triangles, edges, nodes).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Geodatabase
    ' A TIN dataset: a folder holding one PolygonZ shapefile of its triangles (as the Hydrology engine reads TINs).
    ' A new TIN collects mass points and break lines; SaveAs triangulates them (TinStore) and writes the folder.
    Public Class TinClass : Implements ITin, ITinAdvanced2, ITinEdit, ITinSelection, IFunctionalSurface, IDataset, IGeoDataset, Tin
        Public Property Path As String
        Friend Triangles As List(Of TinTriangleClass)
        Friend Selection As New List(Of ITinElement)
        Friend EdgeList As List(Of TinEdgeClass), Grid As TinGrid
        Friend ReadOnly MassPoints As New List(Of PointClass), BreakLines As New List(Of List(Of PointClass))
        Public Sub New()
        End Sub
        Public Sub New(path As String)
            Me.Path = path
        End Sub
        Public Sub InitNew(pExtent As IEnvelope) Implements ITinEdit.InitNew
            SpatialReference = pExtent?.SpatialReference
            Path = Nothing : Triangles = New List(Of TinTriangleClass)
        End Sub
        Public Sub AddFromFeatureClass(pFeatureClass As IFeatureClass, pFilter As IQueryFilter, pHeightField As IField, pTagValueField As IField, type As esriTinSurfaceType, Optional ByRef pbUseShapeZ As Object = Nothing) Implements ITinEdit.AddFromFeatureClass
            Dim useZ = pHeightField Is Nothing OrElse (pbUseShapeZ IsNot Nothing AndAlso CBool(pbUseShapeZ))
            Dim hi = If(useZ, -1, pFeatureClass.FindField(pHeightField.Name))
            Dim cur = pFeatureClass.Search(pFilter, False), f = cur.NextFeature()
            Do While f IsNot Nothing
                If f.Shape IsNot Nothing Then TinStore.AddShape(Me, f.Shape, type, If(hi < 0, Double.NaN, CDbl(f.Value(hi))))
                f = cur.NextFeature()
            Loop
        End Sub
        Public Sub AddShapeZ(pShape As IGeometry, type As esriTinSurfaceType, tagValue As Integer, Optional ByRef pbUseShapeZ As Object = Nothing) Implements ITinEdit.AddShapeZ
            TinStore.AddShape(Me, pShape, type, Double.NaN)
        End Sub
        Public Sub AddPointZ(pPoint As IPoint, tagValue As Integer) Implements ITinEdit.AddPointZ
            TinStore.AddShape(Me, pPoint, esriTinSurfaceType.esriTinMassPoint, Double.NaN)
        End Sub
        Public Sub SaveAs(sName As String, Optional ByRef pbOverwrite As Object = Nothing) Implements ITinEdit.SaveAs
            TinStore.Save(Me, sName, pbOverwrite IsNot Nothing AndAlso CBool(pbOverwrite))
        End Sub
        Friend Function Data() As List(Of TinTriangleClass)
            If Triangles Is Nothing Then Triangles = TinStore.Load(Me)
            Return Triangles
        End Function
        Public ReadOnly Property DataTriangleCount As Integer Implements ITin.DataTriangleCount
            Get
                Return Data().Where(Function(t) t.IsInsideDataArea).Count()
            End Get
        End Property
        Public ReadOnly Property TriangleCount As Integer Implements ITinAdvanced.TriangleCount
            Get
                Return Data().Count
            End Get
        End Property
        ' Triangle indices start at 1, as in ArcObjects.
        Public Function GetTriangle(Index As Integer) As ITinTriangle Implements ITinAdvanced.GetTriangle
            Return Data()(Index - 1)
        End Function
        Public ReadOnly Property Z(X As Double, Y As Double) As Double Implements IFunctionalSurface.Z
            Get
                Return TinStore.InterpolateZ(Me, X, Y)
            End Get
        End Property
        Public Sub ClearSelection(elementType As esriTinElementType) Implements ITinSelection.ClearSelection
            Selection.Clear()
        End Sub
        Public Sub SelectByArea(elementType As esriTinElementType, pPolygon As IPolygon, bIncludeBorder As Boolean, bExcludeHidden As Boolean, selectionType As esriTinSelectionType) Implements ITinSelection.SelectByArea
            TinStore.SelectByArea(Me, elementType, pPolygon, bIncludeBorder, selectionType)
        End Sub
        Public Function GetSelection(elementType As esriTinElementType) As Object Implements ITinSelection.GetSelection
            Return New EnumTinEdgeClass(Selection.OfType(Of TinEdgeClass)())
        End Function
        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return IO.Path.GetFileName(Path)
            End Get
        End Property
        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Name
            End Get
        End Property
        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return New WorkspaceClass(IO.Path.GetDirectoryName(Path), esriWorkspaceType.esriFileSystemWorkspace)
            End Get
        End Property
        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return IO.Directory.Exists(Path)
        End Function
        Public Sub Delete() Implements IDataset.Delete
            IO.Directory.Delete(Path, True)
        End Sub
        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim e As New EnvelopeClass With {.SpatialReference = SpatialReference}
                For Each n In Data().SelectMany(Function(t) t.Nodes)
                    e.Include(New PointClass With {.X = n.X, .Y = n.Y})
                Next
                Return e
            End Get
        End Property
        Private m_sr As ISpatialReference
        ' A stored TIN's is read with its triangles.
        Public Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                If m_sr Is Nothing AndAlso Triangles Is Nothing AndAlso Path IsNot Nothing Then Data()
                Return m_sr
            End Get
            Set(value As ISpatialReference)
                m_sr = value
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(TinClass))> Public Interface Tin : Inherits ITin, ITinAdvanced2, ITinEdit, ITinSelection, IFunctionalSurface, IDataset, IGeoDataset : End Interface

    Public Class TinNodeClass : Implements ITinNode
        Public Property X As Double Implements ITinNode.X
        Public Property Y As Double Implements ITinNode.Y
        Public Property Z As Double Implements ITinNode.Z
        Public ReadOnly Property IsEmpty As Boolean Implements ITinElement.IsEmpty
            Get
                Return False
            End Get
        End Property
    End Class
    Public Class TinTriangleClass : Implements ITinTriangle
        Public Nodes(2) As TinNodeClass
        Public Property IsInsideDataArea As Boolean = True Implements ITinTriangle.IsInsideDataArea
        Public ReadOnly Property IsEmpty As Boolean Implements ITinElement.IsEmpty
            Get
                Return Nodes(0) Is Nothing
            End Get
        End Property
        Public ReadOnly Property Node(Index As Integer) As ITinNode Implements ITinTriangle.Node
            Get
                Return Nodes(Index)
            End Get
        End Property
        ' Planimetric area.
        Public ReadOnly Property Area As Double Implements ITinTriangle.Area
            Get
                Return Math.Abs((Nodes(1).X - Nodes(0).X) * (Nodes(2).Y - Nodes(0).Y) - (Nodes(2).X - Nodes(0).X) * (Nodes(1).Y - Nodes(0).Y)) / 2
            End Get
        End Property
        ' Fills the ring with the three nodes, clockwise and closed.
        Public Sub QueryAsRing(pRing As IRing) Implements ITinTriangle.QueryAsRing
            Dim r = CType(pRing, RingClass)
            r.Parts.Clear()
            Dim part = Nodes.Select(Function(n) New PointClass With {.X = n.X, .Y = n.Y, .Z = n.Z}).ToList()
            If PointListBase.SignedArea(part) > 0 Then part.Reverse()
            part.Add(part(0).Copy())
            r.Parts.Add(part)
        End Sub
    End Class
    Public Class TinEdgeClass : Implements ITinEdge, TinEdge
        Public FromNode As TinNodeClass, ToNode As TinNodeClass
        Public ReadOnly Property IsEmpty As Boolean Implements ITinElement.IsEmpty
            Get
                Return FromNode Is Nothing
            End Get
        End Property
        Public Sub QueryAsLine(pLine As ILine) Implements ITinEdge.QueryAsLine
            pLine.PutCoords(New PointClass With {.X = FromNode.X, .Y = FromNode.Y, .Z = FromNode.Z}, New PointClass With {.X = ToNode.X, .Y = ToNode.Y, .Z = ToNode.Z})
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(TinEdgeClass))> Public Interface TinEdge : Inherits ITinEdge : End Interface
    ' Hands out edges by filling the caller's edge object; an emptied edge marks the end.
    Public Class EnumTinEdgeClass : Implements IEnumTinEdge
        Private ReadOnly m_edges As List(Of TinEdgeClass)
        Private m_pos As Integer
        Friend Sub New(edges As IEnumerable(Of TinEdgeClass))
            m_edges = edges.ToList()
        End Sub
        Public Sub Reset() Implements IEnumTinEdge.Reset
            m_pos = 0
        End Sub
        Public Sub QueryNext(pEdge As ITinEdge) Implements IEnumTinEdge.QueryNext
            Dim e = CType(pEdge, TinEdgeClass)
            If m_pos < m_edges.Count Then
                e.FromNode = m_edges(m_pos).FromNode : e.ToNode = m_edges(m_pos).ToNode
                m_pos += 1
            Else
                e.FromNode = Nothing : e.ToNode = Nothing
            End If
        End Sub
    End Class

    ' Triangles by the grid cells their boxes cover, for finding the triangle under a point.
    Friend Class TinGrid
        Private ReadOnly m_x0, m_y0, m_w, m_h As Double, m_n As Integer
        Private ReadOnly m_cells As List(Of TinTriangleClass)(,)
        Friend Sub New(tris As List(Of TinTriangleClass))
            m_n = Math.Max(1, CInt(Math.Sqrt(tris.Count)))
            ReDim m_cells(m_n - 1, m_n - 1)
            Dim ns = tris.SelectMany(Function(t) t.Nodes).ToList()
            If ns.Count = 0 Then Return
            m_x0 = ns.Min(Function(n) n.X) : m_y0 = ns.Min(Function(n) n.Y)
            m_w = Math.Max(ns.Max(Function(n) n.X) - m_x0, 1.0E-9) / m_n : m_h = Math.Max(ns.Max(Function(n) n.Y) - m_y0, 1.0E-9) / m_n
            For Each t In tris
                For i = Col(t.Nodes.Min(Function(n) n.X)) To Col(t.Nodes.Max(Function(n) n.X))
                    For j = Row(t.Nodes.Min(Function(n) n.Y)) To Row(t.Nodes.Max(Function(n) n.Y))
                        If m_cells(i, j) Is Nothing Then m_cells(i, j) = New List(Of TinTriangleClass)
                        m_cells(i, j).Add(t)
                    Next
                Next
            Next
        End Sub
        Private Function Col(x As Double) As Integer
            Return Math.Max(0, Math.Min(m_n - 1, CInt(Math.Floor((x - m_x0) / m_w))))
        End Function
        Private Function Row(y As Double) As Integer
            Return Math.Max(0, Math.Min(m_n - 1, CInt(Math.Floor((y - m_y0) / m_h))))
        End Function
        Friend Function At(x As Double, y As Double) As IEnumerable(Of TinTriangleClass)
            If m_w = 0 OrElse x < m_x0 OrElse y < m_y0 OrElse x > m_x0 + m_w * m_n OrElse y > m_y0 + m_h * m_n Then Return Enumerable.Empty(Of TinTriangleClass)()
            Return If(m_cells(Col(x), Row(y)), Enumerable.Empty(Of TinTriangleClass)())
        End Function
    End Class

    ' Reads, triangulates (NetTopologySuite's Delaunay, conforming to break lines), writes and queries TINs.
    Friend Module TinStore
        Private ReadOnly F As New NetTopologySuite.Geometries.GeometryFactory()

        ' A folder holding one shapefile (not a geodatabase or an ArcInfo grid) is a TIN.
        Public Function IsTin(path As String) As Boolean
            Return IO.Directory.Exists(path) AndAlso Not path.TrimEnd("/"c, "\"c).EndsWith(".gdb", StringComparison.OrdinalIgnoreCase) AndAlso
                Not IO.File.Exists(IO.Path.Combine(path, "hdr.adf")) AndAlso IO.Directory.GetFiles(path, "*.shp").Length = 1
        End Function

        Private Function Node(nodes As Dictionary(Of (Double, Double), TinNodeClass), x As Double, y As Double, z As Double) As TinNodeClass
            Dim n As TinNodeClass = Nothing
            If Not nodes.TryGetValue((x, y), n) Then n = New TinNodeClass With {.X = x, .Y = y, .Z = z} : nodes((x, y)) = n
            Return n
        End Function

        ' The triangles of the folder's shapefile (layer 0): the first three vertices of each feature's first ring.
        Public Function Load(tin As TinClass) As List(Of TinTriangleClass)
            Dim result As New List(Of TinTriangleClass)
            If tin.Path Is Nothing Then Return result
            OSGeo.OGR.Ogr.RegisterAll()
            Using ds = OSGeo.OGR.Ogr.Open(tin.Path, 0)
                If ds Is Nothing OrElse ds.GetLayerCount() = 0 Then Throw New IO.FileNotFoundException("No TIN at " & tin.Path, tin.Path)
                Dim l = ds.GetLayerByIndex(0)
                tin.SpatialReference = FeatureStore.SrOf(l)
                Dim nodes As New Dictionary(Of (Double, Double), TinNodeClass)
                l.ResetReading()
                Dim f = l.GetNextFeature()
                Do While f IsNot Nothing
                    Dim g = f.GetGeometryRef()
                    If g IsNot Nothing AndAlso g.GetGeometryCount() > 0 Then
                        Dim r = g.GetGeometryRef(0)
                        If r.GetPointCount() >= 3 Then
                            Dim t As New TinTriangleClass
                            For k = 0 To 2
                                t.Nodes(k) = Node(nodes, r.GetX(k), r.GetY(k), r.GetZ(k))
                            Next
                            result.Add(t)
                        End If
                    End If
                    f.Dispose()
                    f = l.GetNextFeature()
                Loop
            End Using
            Return result
        End Function

        ' Z on the plane of the triangle holding (x, y); NaN off the surface.
        Public Function InterpolateZ(tin As TinClass, x As Double, y As Double) As Double
            If tin.Grid Is Nothing Then tin.Grid = New TinGrid(tin.Data())
            For Each t In tin.Grid.At(x, y)
                Dim p = t.Nodes(0), q = t.Nodes(1), r = t.Nodes(2)
                Dim d = (q.Y - r.Y) * (p.X - r.X) + (r.X - q.X) * (p.Y - r.Y)
                If d = 0 Then Continue For
                Dim a = ((q.Y - r.Y) * (x - r.X) + (r.X - q.X) * (y - r.Y)) / d, b = ((r.Y - p.Y) * (x - r.X) + (p.X - r.X) * (y - r.Y)) / d
                Const eps = 0.000000001
                If a >= -eps AndAlso b >= -eps AndAlso a + b <= 1 + eps Then Return a * p.Z + b * q.Z + (1 - a - b) * r.Z
            Next
            Return Double.NaN
        End Function

        ' Each edge once, shared by its triangles.
        Private Function Edges(tin As TinClass) As List(Of TinEdgeClass)
            If tin.EdgeList Is Nothing Then
                Dim seen As New Dictionary(Of (TinNodeClass, TinNodeClass), TinEdgeClass)
                For Each t In tin.Data()
                    For k = 0 To 2
                        Dim a = t.Nodes(k), b = t.Nodes((k + 1) Mod 3)
                        If Not seen.ContainsKey((a, b)) AndAlso Not seen.ContainsKey((b, a)) Then seen((a, b)) = New TinEdgeClass With {.FromNode = a, .ToNode = b}
                    Next
                Next
                tin.EdgeList = seen.Values.ToList()
            End If
            Return tin.EdgeList
        End Function

        ' Edges that cross or lie in the polygon (or only touch it, with the border included).
        Public Sub SelectByArea(tin As TinClass, elementType As esriTinElementType, polygon As IPolygon, includeBorder As Boolean, selectionType As esriTinSelectionType)
            If elementType <> esriTinElementType.esriTinEdge Then Throw New NotSupportedException("ITinSelection.SelectByArea (" & elementType.ToString() & ")")
            Dim area = NtsBridge.ToNts(polygon)
            Dim hits = Edges(tin).Where(Function(e)
                                            Dim line = F.CreateLineString({New NetTopologySuite.Geometries.Coordinate(e.FromNode.X, e.FromNode.Y), New NetTopologySuite.Geometries.Coordinate(e.ToNode.X, e.ToNode.Y)})
                                            Return area.Intersects(line) AndAlso (includeBorder OrElse Not area.Touches(line))
                                        End Function).Cast(Of ITinElement)().ToList()
            If selectionType = esriTinSelectionType.esriTinSelectionNew Then tin.Selection.Clear()
            If selectionType = esriTinSelectionType.esriTinSelectionSubtract Then
                tin.Selection.RemoveAll(Function(e) hits.Contains(e))
            Else
                tin.Selection.AddRange(hits.Except(tin.Selection).ToList())
            End If
        End Sub

        ' Mass points go in as nodes; break lines (polyline paths or polygon rings) are also kept as edges. A stored
        ' TIN's nodes are kept as mass points of the new triangulation.
        Public Sub AddShape(tin As TinClass, shape As IGeometry, type As esriTinSurfaceType, height As Double)
            If shape.IsEmpty Then Return
            If tin.MassPoints.Count + tin.BreakLines.Count = 0 Then tin.MassPoints.AddRange(tin.Data().SelectMany(Function(t) t.Nodes).Distinct().Select(Function(n) New PointClass With {.X = n.X, .Y = n.Y, .Z = n.Z}))
            If Not SpatialReferenceBase.SameAs(shape.SpatialReference, tin.SpatialReference) Then
                shape = CType(CType(shape, IClone).Clone(), IGeometry)
                shape.Project(tin.SpatialReference)
            End If
            Dim parts = If(TypeOf shape Is PointListBase AndAlso Not TypeOf shape Is MultipointClass, CType(shape, PointListBase).Parts, New List(Of List(Of PointClass)) From {CType(shape, GeometryBase).Vertices().ToList()})
            For Each part In parts
                Dim pts = part.Select(Function(p) New PointClass With {.X = p.X, .Y = p.Y, .Z = If(Double.IsNaN(height), p.Z, height)}).ToList()
                If pts.Any(Function(p) Double.IsNaN(p.Z)) Then Throw New ArgumentException("A TIN input vertex has no Z value")
                Select Case type
                    Case esriTinSurfaceType.esriTinMassPoint : tin.MassPoints.AddRange(pts)
                    Case esriTinSurfaceType.esriTinHardLine, esriTinSurfaceType.esriTinSoftLine : If pts.Count >= 2 Then tin.BreakLines.Add(pts)
                    Case Else : Throw New NotSupportedException("ITinEdit surface type " & type.ToString())
                End Select
            Next
            tin.Triangles = Nothing : tin.EdgeList = Nothing : tin.Grid = Nothing
        End Sub

        Private Function Triangulate(tin As TinClass) As List(Of TinTriangleClass)
            Dim known As New Dictionary(Of (Double, Double), TinNodeClass)
            For Each p In tin.MassPoints.Concat(tin.BreakLines.SelectMany(Function(l) l))
                Node(known, p.X, p.Y, p.Z)
            Next
            Dim sites = F.CreateMultiPointFromCoords(known.Values.Select(Function(n) New NetTopologySuite.Geometries.Coordinate(n.X, n.Y)).ToArray())
            Dim tris As NetTopologySuite.Geometries.Geometry
            If tin.BreakLines.Count = 0 Then
                Dim b As New NetTopologySuite.Triangulate.DelaunayTriangulationBuilder()
                b.SetSites(sites)
                tris = b.GetTriangles(F)
            Else
                Dim b As New NetTopologySuite.Triangulate.ConformingDelaunayTriangulationBuilder()
                b.SetSites(sites)
                b.Constraints = F.CreateMultiLineString(tin.BreakLines.Select(Function(l) F.CreateLineString(l.Select(Function(p) New NetTopologySuite.Geometries.Coordinate(p.X, p.Y)).ToArray())).ToArray())
                tris = b.GetTriangles(F)
            End If
            Dim result As New List(Of TinTriangleClass)
            For i = 0 To tris.NumGeometries - 1
                Dim cs = tris.GetGeometryN(i).Coordinates, t As New TinTriangleClass
                For k = 0 To 2
                    t.Nodes(k) = If(known.ContainsKey((cs(k).X, cs(k).Y)), known((cs(k).X, cs(k).Y)), Node(known, cs(k).X, cs(k).Y, OnBreakLines(tin, cs(k).X, cs(k).Y)))
                Next
                result.Add(t)
            Next
            Return result
        End Function
        ' Z of a point that the conforming triangulation added on a break line, from the nearest break-line segment.
        Private Function OnBreakLines(tin As TinClass, x As Double, y As Double) As Double
            Dim best = Double.MaxValue, z = Double.NaN
            For Each l In tin.BreakLines
                For k = 0 To l.Count - 2
                    Dim a = l(k), b = l(k + 1), dx = b.X - a.X, dy = b.Y - a.Y, len2 = dx * dx + dy * dy
                    Dim s = If(len2 > 0, Math.Max(0, Math.Min(1, ((x - a.X) * dx + (y - a.Y) * dy) / len2)), 0)
                    Dim d = (a.X + s * dx - x) ^ 2 + (a.Y + s * dy - y) ^ 2
                    If d < best Then best = d : z = a.Z + s * (b.Z - a.Z)
                Next
            Next
            Return z
        End Function

        ' Writes the TIN folder: one PolygonZ shapefile named after it, one feature per triangle.
        Public Sub Save(tin As TinClass, path As String, overwrite As Boolean)
            If tin.MassPoints.Count + tin.BreakLines.Count > 0 Then tin.Triangles = Triangulate(tin)
            Dim tris = tin.Data()
            If IO.Directory.Exists(path) OrElse IO.File.Exists(path) Then
                If Not overwrite Then Throw New IO.IOException("TIN " & path & " already exists")
                If IO.Directory.Exists(path) Then IO.Directory.Delete(path, True) Else IO.File.Delete(path)
            End If
            IO.Directory.CreateDirectory(path)
            Dim name = IO.Path.GetFileName(path.TrimEnd("/"c, "\"c))
            OSGeo.OGR.Ogr.RegisterAll()
            Using ds = OSGeo.OGR.Ogr.GetDriverByName("ESRI Shapefile").CreateDataSource(IO.Path.Combine(path, name & ".shp"), Nothing)
                Dim srs = FeatureStore.SrsOf(tin.SpatialReference)
                Dim l = ds.CreateLayer(name, srs, OSGeo.OGR.wkbGeometryType.wkbPolygon25D, Nothing)
                srs?.Dispose()
                For Each t In tris
                    Using f As New OSGeo.OGR.Feature(l.GetLayerDefn()), pg As New OSGeo.OGR.Geometry(OSGeo.OGR.wkbGeometryType.wkbPolygon25D)
                        Dim ring As New OSGeo.OGR.Geometry(OSGeo.OGR.wkbGeometryType.wkbLinearRing)
                        For k = 0 To 3
                            ring.AddPoint(t.Nodes(k Mod 3).X, t.Nodes(k Mod 3).Y, t.Nodes(k Mod 3).Z)
                        Next
                        pg.AddGeometryDirectly(ring)
                        f.SetGeometry(pg)
                        If l.CreateFeature(f) <> 0 Then Throw New InvalidOperationException("Writing TIN triangle to " & path & " failed")
                    End Using
                Next
            End Using
            tin.Path = path
        End Sub
    End Module
End Namespace
