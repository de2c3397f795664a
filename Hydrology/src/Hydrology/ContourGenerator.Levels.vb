Imports DormeRia

Namespace Hydrology
''' <summary>
''' Contour levels, marching squares over cell centres, and smoothed writing of the pieces.
''' </summary>
Partial Module ContourGenerator

    Private Const ERROR_IN_MODULE As String = " (ContourGenerator)"
    ' The data range of the raster being contoured, set by ETR_CalcIsoLevels. A square with a
    ' corner outside it touches nodata and gets no contour.
    Private dDataMin, dDataMax As Double

    ''' <summary>
    ''' The levels dBaseC + k * dContInt that lie within dMin to dMax, ascending. False when dContInt
    ''' is not positive.
    ''' </summary>
    Public Function ETR_CalcIsoLevels(ByRef dLevel() As Double, ByVal dContInt As Double, ByVal dBaseC As Double, ByVal dMin As Double, ByVal dMax As Double) As Boolean
        If Not dContInt > 0 Then Return False
        dDataMin = dMin
        dDataMax = dMax
        Dim pLevels As New List(Of Double)
        For k As Long = CLng(Math.Ceiling((dMin - dBaseC) / dContInt)) To CLng(Math.Floor((dMax - dBaseC) / dContInt))
            pLevels.Add(dBaseC + k * dContInt)
        Next
        dLevel = pLevels.ToArray()
        Return True
    End Function

    ''' <summary>
    ''' Marching squares over a block of cell values (row-major, xCoords.Length wide) whose cell
    ''' centres are at xCoords and yCoords: one or two pieces per square and level. A square whose
    ''' corners straddle the level on both diagonals is split by its mean value.
    ''' </summary>
    Public Function ETR_Contour(ByRef fSource() As Single, ByRef xCoords() As Double, ByRef yCoords() As Double, ByRef dLevel() As Double) As List(Of clsSegment)
        Dim pSegs As New List(Of clsSegment)
        Dim iWidth As Integer = xCoords.Length
        For j As Integer = 0 To yCoords.Length - 2
            For i As Integer = 0 To iWidth - 2
                ' corners: top left, top right, bottom right, bottom left
                Dim dV() As Double = {fSource(i + j * iWidth), fSource(i + 1 + j * iWidth), fSource(i + 1 + (j + 1) * iWidth), fSource(i + (j + 1) * iWidth)}
                Dim bOutside As Boolean = False
                For Each dCorner As Double In dV
                    If dCorner < dDataMin Or dCorner > dDataMax Or Double.IsNaN(dCorner) Then bOutside = True
                Next
                If bOutside Then Continue For
                For Each dL As Double In dLevel
                    ' edges: top, right, bottom, left; each crossing is found from its left or upper corner
                    Dim pCross(3)() As Double
                    pCross(0) = Cross(xCoords(i), yCoords(j), dV(0), xCoords(i + 1), yCoords(j), dV(1), dL)
                    pCross(1) = Cross(xCoords(i + 1), yCoords(j), dV(1), xCoords(i + 1), yCoords(j + 1), dV(2), dL)
                    pCross(2) = Cross(xCoords(i), yCoords(j + 1), dV(3), xCoords(i + 1), yCoords(j + 1), dV(2), dL)
                    pCross(3) = Cross(xCoords(i), yCoords(j), dV(0), xCoords(i), yCoords(j + 1), dV(3), dL)
                    Dim pHit As New List(Of Integer)
                    For iEdge As Integer = 0 To 3
                        If pCross(iEdge) IsNot Nothing Then pHit.Add(iEdge)
                    Next
                    If pHit.Count = 2 Then
                        pSegs.Add(New clsSegment(pCross(pHit(0))(0), pCross(pHit(0))(1), pCross(pHit(1))(0), pCross(pHit(1))(1), dL))
                    ElseIf pHit.Count = 4 Then
                        If ((dV(0) + dV(1) + dV(2) + dV(3)) / 4 >= dL) = (dV(0) >= dL) Then
                            ' the top left and bottom right corners join through the middle
                            pSegs.Add(New clsSegment(pCross(0)(0), pCross(0)(1), pCross(1)(0), pCross(1)(1), dL))
                            pSegs.Add(New clsSegment(pCross(2)(0), pCross(2)(1), pCross(3)(0), pCross(3)(1), dL))
                        Else
                            pSegs.Add(New clsSegment(pCross(0)(0), pCross(0)(1), pCross(3)(0), pCross(3)(1), dL))
                            pSegs.Add(New clsSegment(pCross(1)(0), pCross(1)(1), pCross(2)(0), pCross(2)(1), dL))
                        End If
                    End If
                Next
            Next
        Next
        Return pSegs
    End Function

    ' The point where level dL crosses the edge from a to b, or Nothing when both ends lie on one side.
    Private Function Cross(ByVal dXa As Double, ByVal dYa As Double, ByVal dVa As Double, ByVal dXb As Double, ByVal dYb As Double, ByVal dVb As Double, ByVal dL As Double) As Double()
        If (dVa >= dL) = (dVb >= dL) Then Return Nothing
        Dim dT As Double = (dL - dVa) / (dVb - dVa)
        Return New Double() {dXa + dT * (dXb - dXa), dYa + dT * (dYb - dYa)}
    End Function

    ' The key of point (dX, dY) rounded to dTol, so that ends closer than dTol meet.
    Private Function PointKey(ByVal dX As Double, ByVal dY As Double, ByVal dTol As Double) As String
        Return Math.Round(dX / dTol).ToString() & "|" & Math.Round(dY / dTol).ToString()
    End Function

    ''' <summary>
    ''' Writes the pieces through ETR_WriteContourSegments. With iSmooth above 0 the pieces of each
    ''' level are first chained into lines (ends meeting within a millionth of a cell) and each line
    ''' is smoothed iSmooth times by corner cutting, keeping its end points.
    ''' </summary>
    Public Function ETR_WriteSmoothContourSegments(ByVal outLayer As clsLayer, ByRef segList As List(Of clsSegment), ByVal iSmooth As Integer, _
                                                   ByVal bZ As Boolean, ByVal dCellSize As Double) As Boolean
        If iSmooth <= 0 Then Return ETR_WriteContourSegments(outLayer, segList, bZ)
        Dim dTol As Double = dCellSize * 0.000001
        Dim outList As New List(Of clsSegment)
        ' the pieces grouped by level, the levels in the order they first occur
        Dim pLevels As New List(Of Double)
        Dim pGroups As New Dictionary(Of Double, List(Of clsSegment))
        For Each pSeg As clsSegment In segList
            If Not pGroups.ContainsKey(pSeg.level) Then
                pGroups.Add(pSeg.level, New List(Of clsSegment))
                pLevels.Add(pSeg.level)
            End If
            pGroups(pSeg.level).Add(pSeg)
        Next
        For Each dGroupLevel As Double In pLevels
            Dim pGroup As List(Of clsSegment) = pGroups(dGroupLevel)
            ' ends: point key to the pieces that end there
            Dim pEnds As New Dictionary(Of String, List(Of clsSegment))
            For Each pSeg As clsSegment In pGroup
                For Each sKey As String In New String() {PointKey(pSeg.x1, pSeg.y1, dTol), PointKey(pSeg.x2, pSeg.y2, dTol)}
                    If Not pEnds.ContainsKey(sKey) Then pEnds(sKey) = New List(Of clsSegment)
                    pEnds(sKey).Add(pSeg)
                Next
            Next
            Dim pUsed As New HashSet(Of clsSegment)
            For Each pSeg As clsSegment In pGroup
                If pUsed.Contains(pSeg) Then Continue For
                pUsed.Add(pSeg)
                Dim pPts As New List(Of Double()) From {New Double() {pSeg.x1, pSeg.y1}, New Double() {pSeg.x2, pSeg.y2}}
                For Each bFront As Boolean In New Boolean() {False, True}
                    Do
                        Dim pEnd As Double()
                        If bFront Then
                            pEnd = pPts(0)
                        Else
                            pEnd = pPts(pPts.Count - 1)
                        End If
                        Dim sEndKey As String = PointKey(pEnd(0), pEnd(1), dTol)
                        Dim pNext As clsSegment = Nothing
                        For Each pCand As clsSegment In pEnds(sEndKey)
                            If Not pUsed.Contains(pCand) Then
                                pNext = pCand
                                Exit For
                            End If
                        Next
                        If pNext Is Nothing Then Exit Do
                        pUsed.Add(pNext)
                        Dim pNew As Double()
                        If PointKey(pNext.x1, pNext.y1, dTol) = sEndKey Then
                            pNew = New Double() {pNext.x2, pNext.y2}
                        Else
                            pNew = New Double() {pNext.x1, pNext.y1}
                        End If
                        If bFront Then pPts.Insert(0, pNew) Else pPts.Add(pNew)
                    Loop
                Next
                For iPass As Integer = 1 To iSmooth
                    Dim pSmooth As New List(Of Double()) From {pPts(0)}
                    For k As Integer = 0 To pPts.Count - 2
                        pSmooth.Add(New Double() {0.75 * pPts(k)(0) + 0.25 * pPts(k + 1)(0), 0.75 * pPts(k)(1) + 0.25 * pPts(k + 1)(1)})
                        pSmooth.Add(New Double() {0.25 * pPts(k)(0) + 0.75 * pPts(k + 1)(0), 0.25 * pPts(k)(1) + 0.75 * pPts(k + 1)(1)})
                    Next
                    pSmooth.Add(pPts(pPts.Count - 1))
                    pPts = pSmooth
                Next
                For k As Integer = 0 To pPts.Count - 2
                    outList.Add(New clsSegment(pPts(k)(0), pPts(k)(1), pPts(k + 1)(0), pPts(k + 1)(1), dGroupLevel))
                Next
            Next
        Next
        Return ETR_WriteContourSegments(outLayer, outList, bZ)
    End Function
End Module
End Namespace
