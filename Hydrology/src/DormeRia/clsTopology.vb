' Builds polygons from a binary file of line segments by treating each segment as a pair of
' opposed half-edges between its two end nodes. createTopology fills the node dictionary and the
' segment point store. removeDangles prunes chains that end at a node with a single edge.
' constructPolygons links the half-edges around each node by outgoing angle, cuts the resulting
' cycles into rings, measures each ring and attaches rings of orientation 1 to enclosing rings of
' orientation -1, and createPolygons writes those outer rings with their inner rings to a binary
' file. All four share _nDict, _segDict and _pList, so they must run in that order on one
' instance. Success gives a non-positive result, while 1000001 means cancel was pressed and
' 1000099 means an exception was caught.
Imports System.IO
Imports Hydrology

Namespace DormeRia
    ''' <summary>
    ''' State builds up across calls and is never cleared here, so a second createTopology on the
    ''' same instance adds to the earlier data, and a segment ID seen before makes _segDict.Add
    ''' throw.
    ''' </summary>
    Public Class clsTopology

        ''' <summary>
        ''' Keys are the ToString forms of x and y joined by a resource separator, so two segment
        ''' ends share a node only when their coordinates format identically; each list holds the
        ''' edges whose start is that node.
        ''' </summary>
        Protected _nDict As Dictionary(Of String, List(Of clsTopEdge)) ' dictionary of node on key x.y (as string) containing all edges converging to this node
        ''' <summary>
        ''' Each list holds only the points of a segment that passed the reading filter in
        ''' createTopology; edges reach it through segmentID and read it forward or backward
        ''' according to edgeDirection.
        ''' </summary>
        Protected _segDict As Dictionary(Of Integer, List(Of clsTopPnt)) ' dictionary of <segmentID, segment as a points list>

        ''' <summary>
        ''' Filled by constructPolygons with ring IDs counting up from 1 in creation order, then
        ''' read back by getInnerRings and createPolygons.
        ''' </summary>
        Protected _pList As List(Of clsTopRing) ' list of potential polygons built from clsTopEdges

        Protected NotANumber As Single
        ''' <summary>
        ''' Pi in radians, used to turn Atan2 results into degrees and to rotate arc directions by
        ''' quarter turns.
        ''' </summary>
        Protected Pi As Double = 4 * Math.Atan(1)
        ''' <summary>
        ''' dZero and iMinusOne build the typed 0, 0, -1 point that createPolygons writes as a ring
        ''' terminator, the same values that createTopology drops when reading.
        ''' </summary>
        Protected dZero As Double = 0
        Protected iMinusOne As Int16 = -1

        Public Sub New()
            _nDict = New Dictionary(Of String, List(Of clsTopEdge))
            _segDict = New Dictionary(Of Integer, List(Of clsTopPnt))

            _pList = New List(Of clsTopRing)
        End Sub

        ''' <summary>
        ''' Reads records made of an Int32 segment ID, an Int32 point count and that many points of
        ''' Double x, Double y and Int16 type, until the byte counter reaches the file length. Each
        ''' segment becomes two twin edges, one per direction, each filed under its own start node.
        ''' Returns minus the node count on success, for example -42 for 42 distinct end positions,
        ''' 1000098 when the file is missing, 1000001 on cancel and 1000099 on any error, including
        ''' a truncated record, a repeated segment ID or a segment with no surviving points.
        ''' </summary>
        Public Function createTopology(ByVal binFileName As String, ByRef frmProg As DormeRia.frmRun) As Integer
            Dim fs As FileStream = Nothing
            Dim bReader As BinaryReader = Nothing
            Dim lNodes As List(Of clsTopEdge)

            Dim pS As String
            Dim pE As String

            Dim oldPerc As Integer
            Dim newPerc As Integer

            Dim segID As Integer
            Dim nPnts As Integer
            Dim pList As List(Of clsTopPnt)
            Dim px As Double
            Dim py As Double
            Dim pt As Int16

            Dim fSt As clsTopEdge
            Dim tSt As clsTopEdge

            Dim bProg As Boolean = False ' a frmRun Object was passed
            Dim iStep As Integer = 1

            Try
                Dim ret As Integer = 0

                If System.IO.File.Exists(binFileName) Then
                    Dim uFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(binFileName)
                    Dim binLength As Long = uFileInfo.Length

                    fs = New FileStream(binFileName, FileMode.Open, FileAccess.Read)
                    bReader = New BinaryReader(fs)

                    ' cnt counts consumed bytes, 8 per record header and 18 per point (8 + 8 + 2),
                    ' so it follows the reader's position without querying the stream.
                    Dim cnt As Long = 0

                    If Not frmProg Is Nothing Then bProg = True

                    If bProg Then
                        Dim max As Integer = CInt(binLength)
                        LogWriter.GetStepLen(max, newPerc, iStep)
                        frmProg.initStep(EmbeddedResources.ZFN(21683), "", 0, newPerc, iStep)

                        frmProg.Show()
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    While (cnt < binLength)
                        If bProg Then
                            ' Progress is reported only once the percentage has moved at least
                            ' iStep past the last report, and oldPerc is then snapped down to a
                            ' multiple of iStep; with iStep 5 and p 13 the form shows 10 and the
                            ' next report comes at 15. Cancel is checked only at these report
                            ' points.
                            Dim p As Integer = CInt((cnt * 100) \ binLength)
                            If p - oldPerc >= iStep Then
                                If frmProg.cancelPressed Then
                                    ' log file
                                    LogWriter.ETR_WriteLogEntry(EmbeddedResources.ZFN(8558), EmbeddedResources.ZFN(21722), False)
                                    Return 1000001
                                End If

                                oldPerc = p \ iStep * iStep
                                frmProg.progressMessage = oldPerc.ToString + EmbeddedResources.ZFN(7400)
                                frmProg.updateProgress("", "", oldPerc)
                            End If

                        End If

                        segID = bReader.ReadInt32
                        nPnts = bReader.ReadInt32
                        cnt += 8

                        pList = New List(Of clsTopPnt)

                        ' Every point is read even when it is dropped, so the reader stays aligned
                        ' with the start of the next record.
                        For i As Integer = 0 To nPnts - 1
                            px = bReader.ReadDouble
                            py = bReader.ReadDouble
                            pt = bReader.ReadInt16
                            cnt += 18

                            ' A point is kept only if x and y are both nonzero and its type is not
                            ' -1, so a point lying on either axis is discarded as well; this is
                            ' also the filter that strips the 0, 0, -1 terminators that
                            ' createPolygons writes.
                            If px <> 0 And py <> 0 And pt <> -1 Then
                                pList.Add(New clsTopPnt(px, py, pt))
                            End If
                        Next
                        ' Node keys come from the first and last kept points; if none survive,
                        ' pList(0) throws and the call returns 1000099. A closed segment whose
                        ' ends coincide gives pS equal to pE, and both of its edges land in the
                        ' same node list.
                        pS = pList(0).x.ToString + EmbeddedResources.ZFN(9563) + pList(0).y.ToString
                        pE = pList(pList.Count - 1).x.ToString + EmbeddedResources.ZFN(9563) + pList(pList.Count - 1).y.ToString

                        _segDict.Add(segID, pList)

                        ' fSt runs from the first point to the last with edgeDirection True and
                        ' tSt the other way; the twin links let later code cross to the opposite
                        ' side of a segment in one step.
                        fSt = New clsTopEdge(pS, pE, segID)
                        tSt = New clsTopEdge(pE, pS, segID)

                        fSt.twinE = tSt
                        tSt.twinE = fSt

                        fSt.edgeDirection = True
                        tSt.edgeDirection = False

                        ' Because each edge is filed under its start node, a node's list is the
                        ' set of directions leaving it and its Count is the node's degree, which
                        ' removeDangles and constructPolygons test.
                        If _nDict.ContainsKey(pS) Then
                            lNodes = _nDict.Item(pS)
                            lNodes.Add(fSt)
                        Else
                            lNodes = New List(Of clsTopEdge)
                            lNodes.Add(fSt)
                            _nDict.Add(pS, lNodes)
                        End If

                        If _nDict.ContainsKey(pE) Then
                            lNodes = _nDict.Item(pE)
                            lNodes.Add(tSt)
                        Else
                            lNodes = New List(Of clsTopEdge)
                            lNodes.Add(tSt)
                            _nDict.Add(pE, lNodes)
                        End If

                    End While

                    ' Negating the node count keeps every success result apart from the positive
                    ' error codes.
                    ret = -_nDict.Count
                Else
                    ret = 1000098
                End If

                Return ret

            Catch ex As Exception
                LogWriter.ETR_WriteLogEntry(ex.Message, EmbeddedResources.ZFN(21757), False)
                Return 1000099
            Finally
                ' This block runs on every exit, including the cancel and error returns, so the
                ' stream is closed and the form hidden in each case.
                If bReader IsNot Nothing Then bReader.Close()
                If fs IsNot Nothing Then fs.Close()

                If bProg Then
                    frmProg.Hide()
                End If
            End Try

        End Function

        ' A first removal of dangle edges
        ' (Dangle edges connected to node with only one edge attached ...)
        Public Function removeDangles(ByRef frmProg As DormeRia.frmRun) As Integer
            Dim iStep As Integer = 1
            Dim newPerc As Integer

            ' Node keys are collected here and removed only after the loop, because removing
            ' entries from _nDict while For Each walks it would throw; the edge lists themselves
            ' may change during the walk since they are values, not keys.
            Dim rList As New List(Of String)

            Dim bProg As Boolean = False

            Try

                If Not frmProg Is Nothing Then bProg = True

                If bProg Then
                    Dim max As Integer = _nDict.Count
                    LogWriter.GetStepLen(max, newPerc, iStep)
                    frmProg.initStep(EmbeddedResources.ZFN(21786), "", 0, newPerc, iStep)

                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim cnt As Long = 0
                For Each kvp As KeyValuePair(Of String, List(Of clsTopEdge)) In _nDict
                    If bProg Then
                        ' The form is refreshed and cancel checked only on every iStep-th node.
                        If cnt Mod iStep = 0 Then

                            If frmProg.cancelPressed Then
                                ' log file
                                LogWriter.ETR_WriteLogEntry(EmbeddedResources.ZFN(8558), EmbeddedResources.ZFN(21722), False)
                                Return 1000001
                            End If
                            frmProg.updateProgress("", "", cnt)
                        End If
                    End If

                    ' A node with exactly one edge is the free end of a dangle. A node emptied by
                    ' an earlier removal has Count 0 and is skipped; if it was only ever a far end
                    ' it stays in _nDict with an empty list, which later passes loop over without
                    ' effect.
                    If kvp.Value.Count = 1 Then
                        Call removeIsolatedNodes(kvp.Key, rList)
                    End If

                    cnt += 1
                Next

                For i As Integer = 0 To rList.Count - 1
                    _nDict.Remove(rList(i))
                Next

                If bProg Then
                    frmProg.Hide()
                End If

                ' Failures inside removeIsolatedNodes are caught there and do not change this
                ' result.
                Return -1
            Catch ex As Exception
                LogWriter.ETR_WriteLogEntry(ex.Message, EmbeddedResources.ZFN(21819), False)
                Return 1000099
            End Try
        End Function

        ''' <summary>
        ''' Removes the single edge at dKey together with its twin and its segment points, queues
        ''' dKey for deletion, then follows the chain: if the far node is left with exactly one
        ''' edge, it is removed the same way. For three segments hanging in a line off a node that
        ''' had three edges, a call at the free end removes all three and stops at that node, which
        ''' keeps two edges. Returns False if any step throws.
        ''' </summary>
        Private Function removeIsolatedNodes(ByRef dKey As String, ByRef rList As List(Of String)) As Boolean
            Try
                Dim fSt As clsTopEdge
                Dim tSt As clsTopEdge

                Dim sKey As String
                Dim segID As Integer
                Dim lNodes As List(Of clsTopEdge)
                Dim sNodes As List(Of clsTopEdge)

                lNodes = _nDict.Item(dKey)
                fSt = lNodes(0)
                tSt = fSt.twinE

                segID = fSt.segmentID
                ' tSt.n1 is the start of the twin, which is the far end of the dangle, since twins
                ' were created with swapped ends.
                sKey = tSt.n1
                sNodes = _nDict.Item(sKey)

                ' Both halves must go: leaving tSt in the far node's list would make
                ' constructPolygons look up a segment that _segDict no longer holds.
                lNodes.Remove(fSt)
                sNodes.Remove(tSt)
                _segDict.Remove(segID)
                rList.Add(dKey)

                ' the following statement is used to eliminate the dangle Edges that 
                ' are connected to the other dangles edges.

                If sNodes.Count = 1 Then Call removeIsolatedNodes(sKey, rList)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs four passes over the shared state: orders the edges around each node by outgoing
        ''' angle and links them into face cycles, cuts each cycle into rings, measures each ring's
        ''' extent and orientation, and attaches rings of orientation 1 to enclosing rings of
        ''' orientation -1. Returns -1 on success.
        ''' </summary>
        Public Function constructPolygons(ByRef frmProg As frmRun) As Integer
            Dim iStep As Integer = 1

            Dim newPerc As Integer

            Dim pSegList As List(Of clsTopEdge)
            Dim dx As Double
            Dim bProg As Boolean = False

            Try

                If Not frmProg Is Nothing Then bProg = True

                If bProg Then
                    Dim max As Integer = _nDict.Count
                    LogWriter.GetStepLen(max, newPerc, iStep)
                    frmProg.initStep(EmbeddedResources.ZFN(21846), "", 0, newPerc, iStep)

                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim sA As clsTopEdge

                Dim cnt As Long = 0
                For Each kvp As KeyValuePair(Of String, List(Of clsTopEdge)) In _nDict
                    If bProg Then
                        If cnt Mod iStep = 0 Then
                            If frmProg.cancelPressed Then
                                ' log file
                                LogWriter.ETR_WriteLogEntry(EmbeddedResources.ZFN(8558), EmbeddedResources.ZFN(21722), False)
                                Return 1000001
                            End If
                            frmProg.updateProgress("", "", cnt)
                        End If
                    End If

                    ' Only nodes with two or more edges are ordered; at a one-edge node the
                    ' arriving edge gets no nextE from this pass, which is why dangles must be
                    ' removed before the cycle walk below.
                    If kvp.Value.Count > 1 Then
                        pSegList = kvp.Value
                        ' Find the angles of the segments
                        For Each ed As clsTopEdge In pSegList
                            Dim pSList As List(Of clsTopPnt) = _segDict.Item(ed.segmentID)

                            ' The outgoing direction is taken at this node's end of the segment:
                            ' from the first two points for a forward edge, and from the last two
                            ' read backward for a reverse edge.
                            If ed.edgeDirection Then
                                ' Get the first angle
                                Select Case pSList(1).pType
                                    Case 0
                                        dx = Math.Atan2(pSList(1).y - pSList(0).y, pSList(1).x - pSList(0).x)
                                        ed.segAngle = 180 * dx / Pi
                                    Case 1
                                        dx = Math.Atan2(pSList(0).y - pSList(1).y, pSList(0).x - pSList(1).x)
                                        If dx + 0.5 * Pi > Pi Then
                                            dx -= 1.5 * Pi
                                        Else
                                            dx += 0.5 * Pi
                                        End If
                                        ed.segAngle = 180 * dx / Pi
                                    Case 2
                                        dx = Math.Atan2(pSList(0).y - pSList(1).y, pSList(0).x - pSList(1).x)
                                        If dx - 0.5 * Pi < -Pi Then
                                            dx += 1.5 * Pi
                                        Else
                                            dx -= 0.5 * Pi
                                        End If
                                        ed.segAngle = 180 * dx / Pi
                                End Select
                            Else
                                ' Get final angle
                                Select Case pSList(pSList.Count - 2).pType
                                    Case 0
                                        dx = Math.Atan2(pSList(pSList.Count - 2).y - pSList(pSList.Count - 1).y, pSList(pSList.Count - 2).x - pSList(pSList.Count - 1).x)
                                        ed.segAngle = 180 * dx / Pi
                                    Case 1
                                        dx = Math.Atan2(pSList(pSList.Count - 1).y - pSList(pSList.Count - 2).y, pSList(pSList.Count - 1).x - pSList(pSList.Count - 2).x)
                                        If dx - 0.5 * Pi < -Pi Then
                                            dx += 1.5 * Pi
                                        Else
                                            dx -= 0.5 * Pi
                                        End If
                                        ed.segAngle = 180 * dx / Pi
                                    Case 2
                                        dx = Math.Atan2(pSList(pSList.Count - 1).y - pSList(pSList.Count - 2).y, pSList(pSList.Count - 1).x - pSList(pSList.Count - 2).x)
                                        If dx + 0.5 * Pi > Pi Then
                                            dx -= 1.5 * Pi
                                        Else
                                            dx += 0.5 * Pi
                                        End If
                                        ed.segAngle = 180 * dx / Pi
                                End Select
                            End If
                        Next
                        ' Now sort the connected segments
                        Dim tComp As New EdgeAngleComparer
                        ' Sorting puts the edges leaving the node in increasing angle from -180
                        ' degrees; List.Sort is not stable, so edges with equal angles can come
                        ' out in either order.
                        pSegList.Sort(tComp)

                        ' Each edge arriving here, the twin of leaving edge i, is linked to the
                        ' leaving edge with the next larger angle, the last wrapping to the first.
                        ' With leaving angles -90, 0 and 90, the edge coming in along the 0-degree
                        ' segment continues out along the 90-degree one, and the one coming in
                        ' along 90 wraps to -90; following nextE from any edge then traces the
                        ' boundary of one face.
                        For i As Integer = 0 To pSegList.Count - 1
                            sA = pSegList(i)
                            If i < pSegList.Count - 1 Then
                                sA.twinE.nextE = pSegList(i + 1)
                            Else
                                sA.twinE.nextE = pSegList(0)
                            End If
                        Next
                    End If

                    cnt += 1
                Next

                If bProg Then
                    frmProg.Hide()
                End If

                Dim b As Boolean = Nothing
                ' Ring IDs start at 1 so they never collide with 0, treated as not yet walked, or
                ' -1, walked but not yet assigned.
                Dim sID As Integer = 0

                If bProg Then
                    Dim max As Integer = _nDict.Count
                    LogWriter.GetStepLen(max, newPerc, iStep)
                    frmProg.initStep(EmbeddedResources.ZFN(21907), "", 0, newPerc, iStep)

                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                cnt = 0
                Dim fSt As clsTopEdge
                For Each kvp As KeyValuePair(Of String, List(Of clsTopEdge)) In _nDict
                    If bProg Then
                        If cnt Mod iStep = 0 Then
                            If frmProg.cancelPressed Then
                                ' log file
                                LogWriter.ETR_WriteLogEntry(EmbeddedResources.ZFN(8558), EmbeddedResources.ZFN(21722), False)
                                Return 1000001
                            End If
                            frmProg.updateProgress("", "", cnt)
                        End If
                    End If

                    pSegList = kvp.Value
                    For Each ed As clsTopEdge In pSegList
                        ' An edge still at polyID 0 starts a new walk, which marks every edge of
                        ' its cycle -1 until nextE leads back to ed.
                        If ed.polyID = 0 Then
                            fSt = ed
                            b = True
                            Dim edgeList As New List(Of clsTopEdge)
                            Do While b
                                fSt.polyID = -1
                                edgeList.Add(fSt)
                                fSt = fSt.nextE
                                If fSt Is ed Then
                                    b = False
                                End If
                            Loop

                            ' The cycle is cut into runs of consecutive kept edges. An edge is
                            ' dropped when its twin is already -1, as when both sides of a segment
                            ' lie in this same cycle; each drop closes the current run, which is
                            ' filed in pDict under its last edge's end node. A new run that starts
                            ' at a node where a filed run ended reopens that run and continues it.
                            Dim aKeyList As New List(Of clsTopEdge)
                            Dim pDict As New Dictionary(Of String, List(Of clsTopEdge))
                            Dim aKey As Boolean = False

                            If edgeList.Count > 0 Then
                                ' For a cycle A, B, C, D, E where C and D are twins forming a
                                ' spike, A and B make a run filed under B's end node; C and D are
                                ' dropped; E starts at that same node, so the run is reopened and
                                ' becomes A, B, E, then filed under E's end node after the loop.
                                Do While edgeList.Count > 0
                                    fSt = edgeList(0)
                                    If fSt.twinE.polyID <> -1 Then
                                        If aKey Then
                                            aKeyList.Add(fSt)
                                        Else
                                            ' fSt.twinE.n2 is the end of the twin, which is fSt's
                                            ' own start node.
                                            If pDict.ContainsKey(fSt.twinE.n2) Then
                                                aKeyList = pDict.Item(fSt.twinE.n2)
                                                pDict.Remove(fSt.twinE.n2)
                                                aKeyList.Add(fSt)
                                                aKey = True
                                            Else
                                                aKeyList = New List(Of clsTopEdge)
                                                aKeyList.Add(fSt)
                                                aKey = True
                                            End If
                                        End If
                                        edgeList.RemoveAt(0)
                                    Else
                                        If aKey Then
                                            pDict.Add(aKeyList(aKeyList.Count - 1).n2, aKeyList)
                                            aKeyList = New List(Of clsTopEdge)
                                            aKey = False
                                        End If
                                        edgeList.RemoveAt(0)
                                    End If
                                Loop
                                ' The run still open when the cycle ends is filed unless a run
                                ' already ends at the same node.
                                If aKeyList.Count > 0 Then
                                    If Not pDict.ContainsKey(aKeyList(aKeyList.Count - 1).n2) Then
                                        pDict.Add(aKeyList(aKeyList.Count - 1).n2, aKeyList)
                                    End If
                                End If
                            End If

                            ' Each filed run becomes a ring remembering its first edge as
                            ' startEdge; its edges get the new ID and are relinked into a closed
                            ' loop, replacing the links set by the angle pass, so every later walk
                            ' follows the ring rather than the original face cycle.
                            For Each keyV As KeyValuePair(Of String, List(Of clsTopEdge)) In pDict
                                aKeyList = keyV.Value
                                sID += 1
                                _pList.Add(New clsTopRing(sID, aKeyList(0)))
                                For i As Integer = 0 To aKeyList.Count - 1
                                    fSt = aKeyList(i)
                                    fSt.polyID = sID
                                    If i < aKeyList.Count - 1 Then
                                        fSt.nextE = aKeyList(i + 1)
                                    Else
                                        fSt.nextE = aKeyList(0)
                                    End If
                                Next
                            Next
                        End If
                    Next

                    cnt += 1
                Next

                If bProg Then
                    frmProg.Hide()
                End If

                ' Now find the extent and the orientation of the rings
                If bProg Then
                    Dim max As Integer = _pList.Count
                    LogWriter.GetStepLen(max, newPerc, iStep)
                    frmProg.initStep(EmbeddedResources.ZFN(21968), "", 0, newPerc, iStep)

                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim pPoly As New List(Of clsTopPnt)

                cnt = 0
                Dim cntCW As Integer = 0
                Dim cntCCW As Integer = 0
                Dim rings0 As Integer = 0
                For Each rg As clsTopRing In _pList
                    If bProg Then
                        If cnt Mod iStep = 0 Then
                            If frmProg.cancelPressed Then
                                ' log file
                                LogWriter.ETR_WriteLogEntry(EmbeddedResources.ZFN(8558), EmbeddedResources.ZFN(21722), False)
                                Return 1000001
                            End If
                            frmProg.updateProgress("", "", cnt)
                        End If
                    End If

                    ' The ring's points are gathered by walking nextE from startEdge until it
                    ' comes back, appending each segment's points in the edge's direction.
                    Dim startEdge As clsTopEdge = rg.startEdge
                    Dim currentEdge As clsTopEdge = startEdge

                    pPoly = New List(Of clsTopPnt)

                    b = True
                    Do While b
                        Dim segment As List(Of clsTopPnt) = _segDict.Item(currentEdge.segmentID)

                        If currentEdge.edgeDirection Then
                            For k As Integer = 0 To segment.Count - 1
                                ' A point equal in x and y to the last gathered one is skipped, so
                                ' the node shared by consecutive edges appears once. Points of a
                                ' type other than 0 go to Algorithms.addArcPoints with both
                                ' neighbours, so such a point must lie strictly inside its
                                ' segment, or the neighbour lookup throws.
                                If pPoly.Count > 0 Then
                                    If segment(k).x = pPoly.Item(pPoly.Count - 1).x And segment(k).y = pPoly.Item(pPoly.Count - 1).y Then
                                        ' Nothing
                                    Else
                                        If segment(k).pType = 0 Then
                                            pPoly.Add(segment(k))
                                        Else
                                            Algorithms.addArcPoints(pPoly, segment(k), segment(k - 1), segment(k + 1), currentEdge.edgeDirection)
                                        End If
                                    End If
                                Else
                                    If segment(k).pType = 0 Then
                                        pPoly.Add(segment(k))
                                    Else
                                        Algorithms.addArcPoints(pPoly, segment(k), segment(k - 1), segment(k + 1), currentEdge.edgeDirection)
                                    End If
                                End If
                            Next
                        Else
                            ' A reverse edge takes the same points from last to first and passes
                            ' edgeDirection False to the arc helper.
                            For k As Integer = segment.Count - 1 To 0 Step -1
                                If pPoly.Count > 0 Then
                                    If segment(k).x = pPoly.Item(pPoly.Count - 1).x And segment(k).y = pPoly.Item(pPoly.Count - 1).y Then
                                        ' Nothing
                                    Else
                                        If segment(k).pType = 0 Then
                                            pPoly.Add(segment(k))
                                        Else
                                            Algorithms.addArcPoints(pPoly, segment(k), segment(k - 1), segment(k + 1), currentEdge.edgeDirection)
                                        End If
                                    End If
                                Else
                                    If segment(k).pType = 0 Then
                                        pPoly.Add(segment(k))
                                    Else
                                        Algorithms.addArcPoints(pPoly, segment(k), segment(k - 1), segment(k + 1), currentEdge.edgeDirection)
                                    End If
                                End If
                            Next
                        End If
                        currentEdge = currentEdge.nextE
                        If currentEdge Is startEdge Then b = False
                    Loop

                    ' Now calculate the polygon exterior extent
                    If pPoly(0).x = pPoly(pPoly.Count - 1).x And _
                        pPoly(0).y = pPoly(pPoly.Count - 1).y Then

                        ' The walk ends back at the start node, so a final point equal to the
                        ' first is dropped, leaving each vertex once for the extent and
                        ' orientation tests.
                        pPoly.RemoveAt(pPoly.Count - 1)
                    End If


                    Dim xMinVal As Double = pPoly.Item(0).x
                    Dim xMaxVal As Double = pPoly.Item(0).x
                    Dim yMinVal As Double = pPoly.Item(0).y
                    Dim yMaxVal As Double = pPoly.Item(0).y

                    ' minK ends as the index of the first point with the largest y: the test runs
                    ' before yMaxVal is updated and uses strict greater-than, so a later point at
                    ' the same height does not replace it. For y values 2, 5, 5, 1, minK is 1.
                    Dim minK As Integer = 0
                    Dim i1 As Integer
                    Dim i2 As Integer

                    For k As Integer = 0 To pPoly.Count - 1
                        Dim currPnt As clsTopPnt = pPoly(k)

                        If currPnt.y > yMaxVal Then minK = k

                        xMinVal = Math.Min(xMinVal, currPnt.x)
                        xMaxVal = Math.Max(xMaxVal, currPnt.x)
                        yMinVal = Math.Min(yMinVal, currPnt.y)
                        yMaxVal = Math.Max(yMaxVal, currPnt.y)
                    Next

                    ' Find the next point
                    i1 = minK
                    ' i1 steps backward from minK, wrapping at 0, past any points at the same
                    ' height, and i2 steps forward past them the same way; both stop at minK only
                    ' if every point has that height. For y values 2, 5, 5, 1 with minK 1, i1 is 0
                    ' and i2 is 3. Skipping equal heights keeps a flat top from giving three
                    ' collinear points.
                    Do
AGAIN:
                        i1 -= 1
                        If i1 < 0 Then i1 = pPoly.Count - 1
                        If pPoly(minK).y = pPoly(i1).y And i1 <> minK Then GoTo AGAIN
                        Exit Do
                    Loop
                    i2 = minK
                    Do
                        i2 = (i2 + 1) Mod pPoly.Count
                        If pPoly(minK).y = pPoly(i2).y And i2 <> minK Then
                            ' Nothing
                        Else
                            Exit Do
                        End If
                    Loop

                    rg.xMin = xMinVal
                    rg.xMax = xMaxVal
                    rg.yMin = yMinVal
                    rg.yMax = yMaxVal

                    If i1 = i2 Then
                        i2 -= 1
                        If i2 < 0 Then
                            i2 = pPoly.Count - 1
                        End If
                    End If

                    ' The sign of the turn around the highest vertex decides the ring's
                    ' orientation value, which the inner-ring pass and createPolygons read back.
                    Dim orient As Integer = Algorithms.orientation(pPoly(i1), pPoly(minK), pPoly(i2))
                    rg.ringOrientation = orient
                    Select Case orient
                        Case 1
                            cntCW += 1
                        Case -1
                            cntCCW += 1
                        Case Else
                            rings0 += 1
                    End Select

                    cnt += 1
                Next

                If bProg Then
                    frmProg.Hide()
                End If


                ' Eliminate the Internal rings (such as Lakes etc.....) and create the true polygons
                If bProg Then
                    Dim max As Integer = _pList.Count
                    LogWriter.GetStepLen(max, newPerc, iStep)
                    frmProg.initStep(EmbeddedResources.ZFN(22029), "", 0, newPerc, iStep)

                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                cnt = 0

                Dim rCount As Integer = 0
                Dim oCount As Integer = 0
                For Each poly As clsTopRing In _pList
                    If bProg Then
                        If cnt Mod iStep = 0 Then
                            If frmProg.cancelPressed Then
                                ' log file
                                LogWriter.ETR_WriteLogEntry(EmbeddedResources.ZFN(8558), EmbeddedResources.ZFN(21722), False)
                                Return 1000001
                            End If
                            frmProg.updateProgress("", "", cnt)
                        End If
                    End If
                    ' Only rings of orientation 1 are looked up as inner rings; each is attached
                    ' to at most one ring of orientation -1, and one with no enclosing ring is
                    ' attached nowhere and so is not written by createPolygons.
                    If poly.ringOrientation = 1 Then
                        Dim pIRing As clsTopRing = getInnerRings(poly)
                        rCount += 1
                        If Not pIRing Is Nothing Then oCount += 1
                    End If

                    cnt += 1
                Next

                If bProg Then
                    frmProg.Hide()
                End If
                Return -1

            Catch ex As Exception
                LogWriter.ETR_WriteLogEntry(ex.Message, EmbeddedResources.ZFN(21722), False)
                Return 1000099
            End Try
        End Function

        ''' <summary>
        ''' Finds a ring of orientation -1 that holds tRing and adds tRing to its innerRingList,
        ''' returning that ring or Nothing. Candidates must have a bounding box that encloses
        ''' tRing's strictly on all four sides, so an equal edge, such as the same xMin, excludes a
        ''' ring.
        ''' </summary>
        Private Function getInnerRings(ByRef tRing As clsTopRing) As clsTopRing

            Try
                Dim oRing As clsTopRing = Nothing

                Dim uList As New List(Of clsTopRing)
                Dim pnt As clsTopPnt
                Dim b As Boolean = False

                For Each ring As clsTopRing In _pList
                    If ring.ringOrientation = -1 Then
                        If ring.xMin < tRing.xMin And _
                            ring.xMax > tRing.xMax And _
                             ring.yMin < tRing.yMin And _
                                ring.yMax > tRing.yMax Then

                            b = False

                            ' Order using extentArea
                            For j As Integer = 0 To uList.Count - 1
                                If ring.extentArea < uList(j).extentArea Then
                                    uList.Insert(j, ring)
                                    b = True
                                End If
                            Next
                            If b Then
                                ' already Inserted
                            Else
                                uList.Add(ring)
                            End If
                        End If
                    End If
                Next

                ' The test point is the first stored point of the ring's start segment, one of its
                ' end nodes, so it lies on tRing's boundary whichever way that edge runs.
                Dim plist As List(Of clsTopPnt) = _segDict.Item(tRing.startEdge.segmentID)
                pnt = plist(0)
                For Each rg As clsTopRing In uList
                    If rg.contains(pnt, _segDict) Then
                        oRing = rg
                        oRing.innerRingList.Add(tRing)
                        Exit For
                    End If
                Next

                Return oRing

            Catch ex As Exception
                ' Any failure here counts as no enclosing ring.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Writes every ring of orientation -1 to outFileName: an Int32 count of such rings, then
        ''' per ring an Int32 point count followed by x, y and type of each point. The points are
        ''' the outer ring, a 0, 0, -1 marker, each inner ring followed by its own marker, and one
        ''' more marker, so an outer ring of 9 points with one hole of 5 gives 9 + 1 + 5 + 1 + 1 =
        ''' 17. The file is opened before the Try, so a failure to create it reaches the caller as
        ''' an exception.
        ''' </summary>
        Public Function createPolygons(ByVal outFileName As String, ByRef frmProg As DormeRia.frmRun) As Integer
            Dim newPerc As Integer

            Dim binWriter As BinaryWriter = New BinaryWriter(File.Open(outFileName, FileMode.Create))

            Dim tPath As New List(Of clsTopPnt)
            Dim pRing As New List(Of clsTopPnt)
            Dim pStart As Boolean = False

            Dim nPolys As Integer = 0
            Dim bProg As Boolean = False

            Dim iStep As Integer = 1
            Dim oList As List(Of clsTopPnt)

            Dim startEdge As clsTopEdge
            Dim currEdge As clsTopEdge
            Dim bEndChar As Boolean

            Try
                ' The count is written first, using the same orientation test as the write loop,
                ' so it matches the records that follow when the loop completes.
                For Each rg As clsTopRing In _pList
                    If rg.ringOrientation = -1 Then
                        nPolys += 1
                    End If
                Next

                binWriter.Write(nPolys)

                If Not frmProg Is Nothing Then bProg = True

                If bProg Then
                    Dim max As Integer = _pList.Count
                    LogWriter.GetStepLen(max, newPerc, iStep)
                    frmProg.initStep(EmbeddedResources.ZFN(22090), "", 0, newPerc, iStep)

                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                Dim cnt As Long = 0
                Dim pProg As Integer = 0

                For Each ring As clsTopRing In _pList
                    If bProg Then
                        If cnt Mod iStep = 0 Then
                            If frmProg.cancelPressed Then
                                LogWriter.ETR_WriteLogEntry(EmbeddedResources.ZFN(8558), EmbeddedResources.ZFN(22151), False)
                                Return 1000001
                            End If
                            frmProg.updateProgress("", "", cnt)
                        End If
                    End If


                    ' Both buffers are reused across rings and cleared here for each one.
                    pRing.Clear()
                    tPath.Clear()

                    If ring.ringOrientation = -1 Then
                        startEdge = ring.startEdge
                        currEdge = startEdge
                        ' write the features
                        pStart = True
                        bEndChar = False
                        Do While pStart
                            oList = _segDict.Item(currEdge.segmentID)
                            ' Points are appended in the edge's direction, skipping any that
                            ' repeat the last appended position so shared nodes appear once; the
                            ' ring still ends on its start node, which is kept here, unlike in the
                            ' extent pass. Arc points are written as stored rather than expanded.
                            If currEdge.edgeDirection Then
                                For k As Integer = 0 To oList.Count - 1
                                    If tPath.Count > 0 Then
                                        If oList(k).x = tPath.Item(tPath.Count - 1).x And oList(k).y = tPath.Item(tPath.Count - 1).y Then
                                            ' Nothing
                                        Else
                                            tPath.Add(oList(k))
                                            If oList(k).pType <> 0 Then
                                                bEndChar = True
                                            End If
                                        End If
                                    Else
                                        tPath.Add(oList(k))
                                        If oList(k).pType <> 0 Then
                                            bEndChar = True
                                        End If
                                    End If
                                Next
                            Else
                                ' Walking a segment backward reverses the sense of its arcs, so on
                                ' a reverse edge type 1 is written as 2 and 2 as 1, in a new point
                                ' so the stored segment keeps its own types; a point of any other
                                ' nonzero type is not appended.
                                For k As Integer = oList.Count - 1 To 0 Step -1
                                    If tPath.Count > 0 Then
                                        If oList(k).x = tPath.Item(tPath.Count - 1).x And oList(k).y = tPath.Item(tPath.Count - 1).y Then
                                            ' Nothing
                                        Else
                                            If oList(k).pType <> 0 Then
                                                bEndChar = True
                                                If oList(k).pType = 1 Then
                                                    Dim pntT As New clsTopPnt(oList(k).x, oList(k).y, 2)
                                                    tPath.Add(pntT)
                                                ElseIf oList(k).pType = 2 Then
                                                    Dim pntT As New clsTopPnt(oList(k).x, oList(k).y, 1)
                                                    tPath.Add(pntT)
                                                End If
                                            Else
                                                tPath.Add(oList(k))
                                            End If
                                        End If
                                    Else
                                        If oList(k).pType <> 0 Then
                                            bEndChar = True
                                            If oList(k).pType = 1 Then
                                                Dim pntT As New clsTopPnt(oList(k).x, oList(k).y, 2)
                                                tPath.Add(pntT)
                                            ElseIf oList(k).pType = 2 Then
                                                Dim pntT As New clsTopPnt(oList(k).x, oList(k).y, 1)
                                                tPath.Add(pntT)
                                            End If
                                        Else
                                            tPath.Add(oList(k))
                                        End If
                                    End If
                                Next
                            End If
                            currEdge = currEdge.nextE
                            If currEdge Is startEdge Then pStart = False
                        Loop

                        For k As Integer = 0 To tPath.Count - 1
                            pRing.Add(tPath(k))
                        Next

                        ' This marker ends the outer ring.
                        pRing.Add(New clsTopPnt(dZero, dZero, iMinusOne))

                        ' Inner rings are walked with the same rules as the outer ring, and each
                        ' is closed with its own marker.
                        If ring.innerRingList.Count > 0 Then     ' inner ring are present
                            ' Write inner rings
                            For Each tRing As clsTopRing In ring.innerRingList
                                tPath.Clear()
                                bEndChar = False
                                startEdge = tRing.startEdge
                                currEdge = startEdge
                                pStart = True
                                Do While pStart
                                    oList = _segDict.Item(currEdge.segmentID)
                                    If currEdge.edgeDirection Then
                                        For k As Integer = 0 To oList.Count - 1
                                            If tPath.Count > 0 Then
                                                If oList(k).x = tPath.Item(tPath.Count - 1).x And oList(k).y = tPath.Item(tPath.Count - 1).y Then
                                                    ' Nothing
                                                Else
                                                    tPath.Add(oList(k))
                                                    If oList(k).pType <> 0 Then
                                                        bEndChar = True
                                                    End If
                                                End If
                                            Else
                                                tPath.Add(oList(k))
                                                If oList(k).pType <> 0 Then
                                                    bEndChar = True
                                                End If
                                            End If
                                        Next
                                    Else
                                        For k As Integer = oList.Count - 1 To 0 Step -1
                                            If tPath.Count > 0 Then
                                                If oList(k).x = tPath.Item(tPath.Count - 1).x And oList(k).y = tPath.Item(tPath.Count - 1).y Then
                                                    ' Nothing
                                                Else
                                                    If oList(k).pType <> 0 Then
                                                        bEndChar = True
                                                        If oList(k).pType = 1 Then
                                                            Dim pntT As New clsTopPnt(oList(k).x, oList(k).y, 2)
                                                            tPath.Add(pntT)
                                                        ElseIf oList(k).pType = 2 Then
                                                            Dim pntT As New clsTopPnt(oList(k).x, oList(k).y, 1)
                                                            tPath.Add(pntT)
                                                        End If
                                                    Else
                                                        tPath.Add(oList(k))
                                                    End If
                                                End If
                                            Else
                                                If oList(k).pType <> 0 Then
                                                    bEndChar = True
                                                    If oList(k).pType = 1 Then
                                                        Dim pntT As New clsTopPnt(oList(k).x, oList(k).y, 2)
                                                        tPath.Add(pntT)
                                                    ElseIf oList(k).pType = 2 Then
                                                        Dim pntT As New clsTopPnt(oList(k).x, oList(k).y, 1)
                                                        tPath.Add(pntT)
                                                    End If
                                                Else
                                                    tPath.Add(oList(k))
                                                End If
                                            End If
                                        Next
                                    End If
                                    currEdge = currEdge.nextE
                                    If currEdge Is startEdge Then pStart = False
                                Loop

                                For k As Integer = 0 To tPath.Count - 1
                                    pRing.Add(tPath(k))
                                Next

                                pRing.Add(New clsTopPnt(dZero, dZero, iMinusOne))

                            Next
                        End If

                        ' A second marker in a row closes the whole polygon record.
                        pRing.Add(New clsTopPnt(dZero, dZero, iMinusOne))

                        'write the external ring followed by its inner rings
                        binWriter.Write(pRing.Count)
                        For k As Integer = 0 To pRing.Count - 1
                            binWriter.Write(pRing(k).x)
                            binWriter.Write(pRing(k).y)
                            binWriter.Write(pRing(k).pType)
                        Next

                        pProg += 1

                    End If

                    cnt += 1
                Next

                If bProg Then
                    frmProg.Hide()
                End If
                Return -1
            Catch ex As Exception
                LogWriter.ETR_WriteLogEntry(ex.Message, EmbeddedResources.ZFN(22180), False)
                Return 1000099
            Finally
                ' Runs on every exit, so the output is closed on cancel and error too, keeping
                ' whatever records were already written.
                binWriter.Close()
            End Try

        End Function

        ''' <summary>
        ''' Orders edges by segAngle ascending for the sort in constructPolygons; exactly equal
        ''' angles compare as 0.
        ''' </summary>
        Friend Class EdgeAngleComparer
            Implements IComparer(Of clsTopEdge)

            Public Function Compare(ByVal e1 As clsTopEdge, ByVal e2 As clsTopEdge) As Integer Implements System.Collections.Generic.IComparer(Of clsTopEdge).Compare
                If e1.segAngle = e2.segAngle Then Return 0
                If e1.segAngle < e2.segAngle Then
                    Return -1
                Else
                    Return 1
                End If

            End Function
        End Class

    End Class
End Namespace
