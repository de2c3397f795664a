' Weights of ET_B_Spline and the tension values of ET_T_Spline.
Namespace RasterTools
Partial Module CurveFitting

    ' Blending weights b(0..n) of the n + 1 control points at parameter u of an open uniform B-spline of order
    ' degF (knots 0 .. n - degF + 2, the end knots repeated degF times).
    Public Function ET_BFunk(ByVal n As Integer, ByVal u As Double, ByVal degF As Integer) As Double()
        Dim knots(n + degF) As Double
        For j As Integer = 0 To n + degF
            knots(j) = If(j < degF, 0, If(j <= n, j - degF + 1, n - degF + 2))
        Next
        Dim b(n) As Double
        For k As Integer = 0 To n
            b(k) = ET_Blend(k, degF, knots, u)
        Next
        Return b
    End Function

    ' Cox-de Boor recursion; 0/0 terms count as 0.
    Private Function ET_Blend(ByVal k As Integer, ByVal t As Integer, ByVal knots() As Double, ByVal u As Double) As Double
        If t = 1 Then Return If(knots(k) <= u AndAlso u < knots(k + 1), 1.0, 0.0)
        Dim dValue As Double = 0
        If knots(k + t - 1) <> knots(k) Then dValue = (u - knots(k)) / (knots(k + t - 1) - knots(k)) * ET_Blend(k, t - 1, knots, u)
        If knots(k + t) <> knots(k + 1) Then dValue += (knots(k + t) - u) / (knots(k + t) - knots(k + 1)) * ET_Blend(k + 1, t - 1, knots, u)
        Return dValue
    End Function

    Public Function ET_SHDB(ByVal x As Double) As Double
        Return Math.Sinh(x)
    End Function

    ' Second derivatives ti(0..nPts-1) of the tension spline with tension ts through the nPts points Pi, on the
    ' uniform parameter step 1 / (nPts - 1) that ET_T_Spline uses; both ends are natural (0).
    Public Function ET_SC(ByVal Pi() As Point2D, ByVal nPts As Integer, ByVal ts As Double) As Point2D()
        Dim n As Integer = nPts - 1
        Dim ti(n) As Point2D
        For j As Integer = 0 To n
            ti(j) = New Point2D(0, 0)
        Next
        If n < 2 Then Return ti
        Dim h As Double = 1.0 / n
        Dim dAlpha As Double = 1 / h - ts / ET_SHDB(ts * h)
        Dim dBeta As Double = ts * Math.Cosh(ts * h) / ET_SHDB(ts * h) - 1 / h
        Dim a(n - 1), b(n - 1), c(n - 1) As Double
        Dim f(n - 1), s(n - 1) As Point2D
        For j As Integer = 1 To n - 1
            a(j) = dAlpha : b(j) = 2 * dBeta : c(j) = dAlpha
            f(j) = New Point2D(ts * ts * (Pi(j + 1).X - 2 * Pi(j).X + Pi(j - 1).X) / h, ts * ts * (Pi(j + 1).Y - 2 * Pi(j).Y + Pi(j - 1).Y) / h)
            s(j) = New Point2D(0, 0)
        Next
        ET_TriDiag(a, b, c, f, s, n - 1)
        For j As Integer = 1 To n - 1
            ti(j) = s(j)
        Next
        Return ti
    End Function

End Module
End Namespace
