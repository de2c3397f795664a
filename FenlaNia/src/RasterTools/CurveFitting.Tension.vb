' Weights of ET_B_Spline and the tension values of ET_T_Spline.
Namespace RasterTools
Partial Module CurveFitting

    ' Blending weights (0..iMax) of the iMax + 1 control points at parameter dU of an open uniform B-spline of order
    ' degF (knots 0 .. iMax - degF + 2, the end knots repeated degF times).
    Public Function ET_BFunk(ByVal iMax As Integer, ByVal dU As Double, ByVal degF As Integer) As Double()
        Dim dKnots(iMax + degF) As Double
        For j As Integer = 0 To iMax + degF
            If j < degF Then
                dKnots(j) = 0
            ElseIf j <= iMax Then
                dKnots(j) = j - degF + 1
            Else
                dKnots(j) = iMax - degF + 2
            End If
        Next
        Dim dWeights(iMax) As Double
        For k As Integer = 0 To iMax
            dWeights(k) = ET_Blend(k, degF, dKnots, dU)
        Next
        Return dWeights
    End Function

    ' Cox-de Boor recursion; 0/0 terms count as 0.
    Private Function ET_Blend(ByVal iK As Integer, ByVal iOrder As Integer, ByVal dKnots() As Double, ByVal dU As Double) As Double
        If iOrder = 1 Then
            If dKnots(iK) <= dU AndAlso dU < dKnots(iK + 1) Then
                Return 1.0
            Else
                Return 0.0
            End If
        End If
        Dim dValue As Double = 0
        If dKnots(iK + iOrder - 1) <> dKnots(iK) Then dValue = (dU - dKnots(iK)) / (dKnots(iK + iOrder - 1) - dKnots(iK)) * ET_Blend(iK, iOrder - 1, dKnots, dU)
        If dKnots(iK + iOrder) <> dKnots(iK + 1) Then dValue += (dKnots(iK + iOrder) - dU) / (dKnots(iK + iOrder) - dKnots(iK + 1)) * ET_Blend(iK + 1, iOrder - 1, dKnots, dU)
        Return dValue
    End Function

    Public Function ET_Sinh(ByVal dX As Double) As Double
        Return Math.Sinh(dX)
    End Function

    ' Second derivatives ti(0..nPts-1) of the tension spline with tension ts through the nPts points Pi, on the
    ' uniform parameter step 1 / (nPts - 1) that ET_T_Spline uses; both ends are natural (0).
    Public Function ET_TensionSecondDerivatives(ByVal Pi() As Point2D, ByVal nPts As Integer, ByVal ts As Double) As Point2D()
        Dim iLast As Integer = nPts - 1
        Dim ti(iLast) As Point2D
        For j As Integer = 0 To iLast
            ti(j) = New Point2D(0, 0)
        Next
        If iLast < 2 Then Return ti
        Dim dH As Double = 1.0 / iLast
        Dim dAlpha As Double = 1 / dH - ts / ET_Sinh(ts * dH)
        Dim dBeta As Double = ts * Math.Cosh(ts * dH) / ET_Sinh(ts * dH) - 1 / dH
        Dim dA(iLast - 1), dB(iLast - 1), dC(iLast - 1) As Double
        Dim pF(iLast - 1), pS(iLast - 1) As Point2D
        For j As Integer = 1 To iLast - 1
            dA(j) = dAlpha
            dB(j) = 2 * dBeta
            dC(j) = dAlpha
            pF(j) = New Point2D(ts * ts * (Pi(j + 1).X - 2 * Pi(j).X + Pi(j - 1).X) / dH, ts * ts * (Pi(j + 1).Y - 2 * Pi(j).Y + Pi(j - 1).Y) / dH)
            pS(j) = New Point2D(0, 0)
        Next
        ET_TriDiag(dA, dB, dC, pF, pS, iLast - 1)
        For j As Integer = 1 To iLast - 1
            ti(j) = pS(j)
        Next
        Return ti
    End Function

End Module
End Namespace
