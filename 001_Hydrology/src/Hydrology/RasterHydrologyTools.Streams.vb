Imports DormeRia

Namespace Hydrology
    Partial Module RasterHydrologyTools
        ''' <summary>
        ''' Adds the stream pieces of one tile of rows to streamArray, indexed by link id. Each
        ''' link cell gives a piece from its centre (dX, dY) to the centre of the cell its D8
        ''' direction points at, when that cell lies in the tile. A node on a cell that flows on
        ''' starts its link; a node on a sink, or on the next link's cell that a link flows into,
        ''' ends it. Tiles share a row, so on a tile's first row a piece already present is not
        ''' added again.
        ''' </summary>
        Private Function BuildStreamSegments(ByRef linkGrid() As Integer, ByRef nodeGrid() As Integer, ByRef dirGrid() As Integer, _
                                             ByRef dX() As Double, ByRef dY() As Double, ByRef streamArray() As clsStream, _
                                             ByVal linkNodata As Double, ByVal nodeNodata As Double, ByVal dirNodata As Double) As Boolean
            Dim nCol As Integer = dX.Length
            Dim nRow As Integer = dY.Length
            For iRow As Integer = 0 To nRow - 1
                For iCol As Integer = 0 To nCol - 1
                    Dim pos As Integer = iCol + iRow * nCol
                    Dim iLink As Integer = linkGrid(pos)
                    If iLink = CInt(linkNodata) Or iLink <= 0 Then Continue For
                    If streamArray(iLink) Is Nothing Then streamArray(iLink) = New clsStream(iLink)
                    Dim oStream As clsStream = streamArray(iLink)
                    Dim iDir As Integer = dirGrid(pos)
                    Dim bNode As Boolean = nodeGrid(pos) <> CInt(nodeNodata)
                    If bNode And iDir = 0 Then oStream.toNode = nodeGrid(pos)
                    If iDir <= 0 Or iDir = CInt(dirNodata) Then Continue For
                    If bNode Then
                        oStream.fromNode = nodeGrid(pos)
                        oStream.startX = dX(iCol)
                        oStream.startY = dY(iRow)
                    End If
                    Dim k As Integer = CInt(Math.Log(iDir) / ln2)
                    If k > 7 Then Continue For
                    Dim nc As Integer = iCol + colOffset(k)
                    Dim nr As Integer = iRow + rowOffset(k)
                    If nc < 0 Or nc >= nCol Or nr < 0 Or nr >= nRow Then Continue For
                    Dim px As Double = dX(iCol), py As Double = dY(iRow)
                    If iRow = 0 AndAlso oStream.segmentList.Exists(Function(s) s(0).x = px And s(0).y = py) Then Continue For
                    oStream.segmentList.Add(New List(Of clsTopPnt) From {New clsTopPnt(px, py, 0), New clsTopPnt(dX(nc), dY(nr), 0)})
                    Dim npos As Integer = nc + nr * nCol
                    If linkGrid(npos) <> iLink And nodeGrid(npos) <> CInt(nodeNodata) Then oStream.toNode = nodeGrid(npos)
                Next
            Next
            Return True
        End Function
    End Module
End Namespace
