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
    ''' The levels baseC + k * contInt that lie within dMin to dMax, ascending. False when contInt
    ''' is not positive.
    ''' </summary>
    Public Function ETR_CalcIsoLevels(ByRef dLevel() As Double, ByVal contInt As Double, ByVal baseC As Double, ByVal dMin As Double, ByVal dMax As Double) As Boolean
        If Not contInt > 0 Then Return False
        dDataMin = dMin : dDataMax = dMax
        Dim levels As New List(Of Double)
        For k As Long = CLng(Math.Ceiling((dMin - baseC) / contInt)) To CLng(Math.Floor((dMax - baseC) / contInt))
            levels.Add(baseC + k * contInt)
        Next
        dLevel = levels.ToArray()
        Return True
    End Function

    ''' <summary>
    ''' Marching squares over a block of cell values (row-major, xCoords.Length wide) whose cell
    ''' centres are at xCoords and yCoords: one or two pieces per square and level. A square whose
    ''' corners straddle the level on both diagonals is split by its mean value.
    ''' </summary>
    Public Function ETR_Contour(ByRef fSource() As Single, ByRef xCoords() As Double, ByRef yCoords() As Double, ByRef dLevel() As Double) As List(Of clsSegment)
        Dim segs As New List(Of clsSegment)
        Dim w As Integer = xCoords.Length
        For j As Integer = 0 To yCoords.Length - 2
            For i As Integer = 0 To w - 2
                ' corners: top left, top right, bottom right, bottom left
                Dim v() As Double = {fSource(i + j * w), fSource(i + 1 + j * w), fSource(i + 1 + (j + 1) * w), fSource(i + (j + 1) * w)}
                If v.Any(Function(d) d < dDataMin Or d > dDataMax Or Double.IsNaN(d)) Then Continue For
                For Each dL As Double In dLevel
                    ' edges: top, right, bottom, left; each crossing is found from its left or upper corner
                    Dim p(3)() As Double
                    p(0) = Cross(xCoords(i), yCoords(j), v(0), xCoords(i + 1), yCoords(j), v(1), dL)
                    p(1) = Cross(xCoords(i + 1), yCoords(j), v(1), xCoords(i + 1), yCoords(j + 1), v(2), dL)
                    p(2) = Cross(xCoords(i), yCoords(j + 1), v(3), xCoords(i + 1), yCoords(j + 1), v(2), dL)
                    p(3) = Cross(xCoords(i), yCoords(j), v(0), xCoords(i), yCoords(j + 1), v(3), dL)
                    Dim hit As List(Of Integer) = Enumerable.Range(0, 4).Where(Function(e) p(e) IsNot Nothing).ToList()
                    If hit.Count = 2 Then
                        segs.Add(New clsSegment(p(hit(0))(0), p(hit(0))(1), p(hit(1))(0), p(hit(1))(1), dL))
                    ElseIf hit.Count = 4 Then
                        If (v.Average() >= dL) = (v(0) >= dL) Then
                            ' the top left and bottom right corners join through the middle
                            segs.Add(New clsSegment(p(0)(0), p(0)(1), p(1)(0), p(1)(1), dL))
                            segs.Add(New clsSegment(p(2)(0), p(2)(1), p(3)(0), p(3)(1), dL))
                        Else
                            segs.Add(New clsSegment(p(0)(0), p(0)(1), p(3)(0), p(3)(1), dL))
                            segs.Add(New clsSegment(p(1)(0), p(1)(1), p(2)(0), p(2)(1), dL))
                        End If
                    End If
                Next
            Next
        Next
        Return segs
    End Function

    ' The point where level dL crosses the edge from a to b, or Nothing when both ends lie on one side.
    Private Function Cross(ByVal xa As Double, ByVal ya As Double, ByVal va As Double, ByVal xb As Double, ByVal yb As Double, ByVal vb As Double, ByVal dL As Double) As Double()
        If (va >= dL) = (vb >= dL) Then Return Nothing
        Dim t As Double = (dL - va) / (vb - va)
        Return New Double() {xa + t * (xb - xa), ya + t * (yb - ya)}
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
        Dim key = Function(x As Double, y As Double) Math.Round(x / dTol).ToString() & "|" & Math.Round(y / dTol).ToString()
        Dim outList As New List(Of clsSegment)
        For Each grp In segList.GroupBy(Function(s) s.level)
            ' ends: point key to the pieces that end there
            Dim ends As New Dictionary(Of String, List(Of clsSegment))
            For Each s In grp
                For Each k In {key(s.x1, s.y1), key(s.x2, s.y2)}
                    If Not ends.ContainsKey(k) Then ends(k) = New List(Of clsSegment)
                    ends(k).Add(s)
                Next
            Next
            Dim used As New HashSet(Of clsSegment)
            For Each s In grp
                If used.Contains(s) Then Continue For
                used.Add(s)
                Dim pts As New List(Of Double()) From {New Double() {s.x1, s.y1}, New Double() {s.x2, s.y2}}
                For Each bFront In {False, True}
                    Do
                        Dim pEnd As Double() = If(bFront, pts(0), pts(pts.Count - 1))
                        Dim nxt As clsSegment = ends(key(pEnd(0), pEnd(1))).FirstOrDefault(Function(o) Not used.Contains(o))
                        If nxt Is Nothing Then Exit Do
                        used.Add(nxt)
                        Dim pNew As Double() = If(key(nxt.x1, nxt.y1) = key(pEnd(0), pEnd(1)), New Double() {nxt.x2, nxt.y2}, New Double() {nxt.x1, nxt.y1})
                        If bFront Then pts.Insert(0, pNew) Else pts.Add(pNew)
                    Loop
                Next
                For n As Integer = 1 To iSmooth
                    Dim sm As New List(Of Double()) From {pts(0)}
                    For k As Integer = 0 To pts.Count - 2
                        sm.Add(New Double() {0.75 * pts(k)(0) + 0.25 * pts(k + 1)(0), 0.75 * pts(k)(1) + 0.25 * pts(k + 1)(1)})
                        sm.Add(New Double() {0.25 * pts(k)(0) + 0.75 * pts(k + 1)(0), 0.25 * pts(k)(1) + 0.75 * pts(k + 1)(1)})
                    Next
                    sm.Add(pts(pts.Count - 1))
                    pts = sm
                Next
                For k As Integer = 0 To pts.Count - 2
                    outList.Add(New clsSegment(pts(k)(0), pts(k)(1), pts(k + 1)(0), pts(k + 1)(1), grp.Key))
                Next
            Next
        Next
        Return ETR_WriteContourSegments(outLayer, outList, bZ)
    End Function
End Module
End Namespace
