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
    ''' Adds the inner points of the arc around centre pCentre between its neighbours, in walking
    ''' order, every 5 degrees at most. Forwards the arc runs from pPrev to pNext, backwards from
    ''' pNext to pPrev; type 1 turns counter-clockwise forwards, type 2 clockwise.
    ''' </summary>
    Public Sub addArcPoints(ByRef pList As List(Of clsTopPnt), ByVal pCentre As clsTopPnt, ByVal pPrev As clsTopPnt, ByVal pNext As clsTopPnt, ByVal bForward As Boolean)
        Dim pS As clsTopPnt
        Dim pE As clsTopPnt
        If bForward Then
            pS = pPrev
            pE = pNext
        Else
            pS = pNext
            pE = pPrev
        End If
        Dim bCCW As Boolean = (pCentre.pType = 1) = bForward
        Dim dRadius As Double = Math.Sqrt((pS.x - pCentre.x) ^ 2 + (pS.y - pCentre.y) ^ 2)
        Dim dStart As Double = Math.Atan2(pS.y - pCentre.y, pS.x - pCentre.x)
        Dim dSweep As Double = Math.Atan2(pE.y - pCentre.y, pE.x - pCentre.x) - dStart
        If bCCW And dSweep <= 0 Then dSweep += 2 * Math.PI
        If Not bCCW And dSweep >= 0 Then dSweep -= 2 * Math.PI
        Dim iSteps As Integer = CInt(Math.Ceiling(Math.Abs(dSweep) / (Math.PI / 36)))
        For i As Integer = 1 To iSteps - 1
            Dim dAngle As Double = dStart + dSweep * i / iSteps
            pList.Add(New clsTopPnt(pCentre.x + dRadius * Math.Cos(dAngle), pCentre.y + dRadius * Math.Sin(dAngle), 0))
        Next
    End Sub
End Module
End Namespace
