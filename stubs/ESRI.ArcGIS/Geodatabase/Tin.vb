' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geodatabase TINs (surface, triangles, edges, nodes).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Geodatabase
    ' A TIN dataset folder; its triangulation is built by TinStore.
    Public Class TinClass : Implements ITin, ITinAdvanced2, ITinSelection, IFunctionalSurface, IDataset, IGeoDataset
        Public ReadOnly Property Path As String
        Friend Triangles As List(Of TinTriangleClass)
        Friend Selection As New List(Of ITinElement)
        Public Sub New(path As String)
            Me.Path = path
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
            TinStore.SelectByArea(Me, elementType, pPolygon, selectionType)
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
        Public Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
    End Class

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

    ' Reading a TIN's triangulation and querying it belongs here (triangulation through NetTopologySuite).
    Friend Module TinStore
        Public Function Load(tin As TinClass) As List(Of TinTriangleClass)
            Throw New NotImplementedException("ITin (reading " & tin.Path & ")")
        End Function
        Public Function InterpolateZ(tin As TinClass, x As Double, y As Double) As Double
            Throw New NotImplementedException("IFunctionalSurface.Z")
        End Function
        Public Sub SelectByArea(tin As TinClass, elementType As esriTinElementType, polygon As IPolygon, selectionType As esriTinSelectionType)
            Throw New NotImplementedException("ITinSelection.SelectByArea")
        End Sub
    End Module
End Namespace
