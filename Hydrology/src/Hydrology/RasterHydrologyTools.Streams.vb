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
        Private Function BuildStreamSegments(ByRef iLinkGrid() As Integer, ByRef iNodeGrid() As Integer, ByRef iDirGrid() As Integer, _
                                             ByRef dX() As Double, ByRef dY() As Double, ByRef pStreamArray() As clsStream, _
                                             ByVal dLinkNodata As Double, ByVal dNodeNodata As Double, ByVal dDirNodata As Double) As Boolean
            Dim nCol As Integer = dX.Length
            Dim nRow As Integer = dY.Length
            For iRow As Integer = 0 To nRow - 1
                For iCol As Integer = 0 To nCol - 1
                    Dim iPos As Integer = iCol + iRow * nCol
                    Dim iLink As Integer = iLinkGrid(iPos)
                    If iLink = CInt(dLinkNodata) Or iLink <= 0 Then Continue For
                    If pStreamArray(iLink) Is Nothing Then pStreamArray(iLink) = New clsStream(iLink)
                    Dim oStream As clsStream = pStreamArray(iLink)
                    Dim iDir As Integer = iDirGrid(iPos)
                    Dim bNode As Boolean = iNodeGrid(iPos) <> CInt(dNodeNodata)
                    If bNode And iDir = 0 Then oStream.toNode = iNodeGrid(iPos)
                    If iDir <= 0 Or iDir = CInt(dDirNodata) Then Continue For
                    If bNode Then
                        oStream.fromNode = iNodeGrid(iPos)
                        oStream.startX = dX(iCol)
                        oStream.startY = dY(iRow)
                    End If
                    Dim k As Integer = CInt(Math.Log(iDir) / ln2)
                    If k > 7 Then Continue For
                    Dim iNextCol As Integer = iCol + colOffset(k)
                    Dim iNextRow As Integer = iRow + rowOffset(k)
                    If iNextCol < 0 Or iNextCol >= nCol Or iNextRow < 0 Or iNextRow >= nRow Then Continue For
                    Dim dCellX As Double = dX(iCol), dCellY As Double = dY(iRow)
                    If iRow = 0 Then
                        ' a piece from this cell came with the tile above
                        Dim bPresent As Boolean = False
                        For Each pSeg As List(Of clsTopPnt) In oStream.segmentList
                            If pSeg(0).x = dCellX And pSeg(0).y = dCellY Then
                                bPresent = True
                                Exit For
                            End If
                        Next
                        If bPresent Then Continue For
                    End If
                    oStream.segmentList.Add(New List(Of clsTopPnt) From {New clsTopPnt(dCellX, dCellY, 0), New clsTopPnt(dX(iNextCol), dY(iNextRow), 0)})
                    Dim iNextPos As Integer = iNextCol + iNextRow * nCol
                    If iLinkGrid(iNextPos) <> iLink And iNodeGrid(iNextPos) <> CInt(dNodeNodata) Then oStream.toNode = iNodeGrid(iNextPos)
                Next
            Next
            Return True
        End Function
    End Module
End Namespace
