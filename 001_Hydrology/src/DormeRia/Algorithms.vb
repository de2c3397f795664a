Namespace DormeRia
''' <summary>
''' Geometry helpers of clsTopology.
''' </summary>
Friend Module Algorithms
    ''' <summary>
    ''' The turn from p1 over p2 to p3: the sign of the cross product, 1, -1 or 0 when straight.
    ''' </summary>
    Public Function orientation(ByVal p1 As clsTopPnt, ByVal p2 As clsTopPnt, ByVal p3 As clsTopPnt) As Integer
        Return Math.Sign((p2.x - p1.x) * (p3.y - p2.y) - (p2.y - p1.y) * (p3.x - p2.x))
    End Function

    ''' <summary>
    ''' Adds the inner points of the arc around centre cPnt between its neighbours, in walking
    ''' order, every 5 degrees at most. Forwards the arc runs from pPrev to pNext, backwards from
    ''' pNext to pPrev; type 1 turns counter-clockwise forwards, type 2 clockwise.
    ''' </summary>
    Public Sub addArcPoints(ByRef pList As List(Of clsTopPnt), ByVal cPnt As clsTopPnt, ByVal pPrev As clsTopPnt, ByVal pNext As clsTopPnt, ByVal bForward As Boolean)
        Dim pS As clsTopPnt = If(bForward, pPrev, pNext)
        Dim pE As clsTopPnt = If(bForward, pNext, pPrev)
        Dim bCCW As Boolean = (cPnt.pType = 1) = bForward
        Dim r As Double = Math.Sqrt((pS.x - cPnt.x) ^ 2 + (pS.y - cPnt.y) ^ 2)
        Dim a0 As Double = Math.Atan2(pS.y - cPnt.y, pS.x - cPnt.x)
        Dim sweep As Double = Math.Atan2(pE.y - cPnt.y, pE.x - cPnt.x) - a0
        If bCCW And sweep <= 0 Then sweep += 2 * Math.PI
        If Not bCCW And sweep >= 0 Then sweep -= 2 * Math.PI
        Dim n As Integer = CInt(Math.Ceiling(Math.Abs(sweep) / (Math.PI / 36)))
        For i As Integer = 1 To n - 1
            Dim a As Double = a0 + sweep * i / n
            pList.Add(New clsTopPnt(cPnt.x + r * Math.Cos(a), cPnt.y + r * Math.Sin(a), 0))
        Next
    End Sub
End Module
End Namespace
