Namespace RasterTools
''' <summary>
''' Each routine takes its point counts from UBound of the arrays it is given, so the caller sizes
''' the output. Any exception is logged and not rethrown, which can leave the output partly filled.
''' </summary>
Module CurveFitting
#Region "Splines"
    '
    Public Sub ET_Bezier(Pi() As Point2D, ByRef Pc() As Point2D)
        '
        'Input:     Array Pi:  Stützpunkte des zu interpolierenden Kurvenstücks
        'Return:    Array Pc:  mit Kurvenpunkten bestücktes Array
        '************************************************************************************************
        'Bezierkurve über die Punkte von Pi
        Dim fBlend As Double
        Dim fMu, fMu0 As Double
        Dim fMuk, fMunk, fCoef As Double
        Dim i, j, n, nn As Integer
        '
        Try
            '
            n = UBound(Pi)
            j = UBound(Pc)
            '
            Pc(0) = New Point2D(Pi(0).X, Pi(0).Y)
            ' Only inner points are blended. The first and last points are copied, so the curve
            ' passes exactly through Pi(0) and Pi(n). fMu stays below 1, so fMu0 never reaches 0
            ' in the division.
            For nn = 1 To j - 1
                fMu = CDbl(nn) / CDbl(j)
                fMuk = 1.0
                fMu0 = 1 - fMu
                fMunk = fMu0 ^ n
                Pc(nn) = New Point2D(0, 0)
                fCoef = 1.0
                For i = 0 To n
                    ' Bernstein weight C(n,i)*mu^i*(1-mu)^(n-i), built from running products. For
                    ' n = 2 and mu = 0.5 the weights are 0.25, 0.5 and 0.25, which add up to 1.
                    fBlend = fCoef * fMuk * fMunk
                    Pc(nn) = New Point2D(Pc(nn).X + Pi(i).X * fBlend, Pc(nn).Y + Pi(i).Y * fBlend)
                    fMuk = fMuk * fMu
                    fMunk = fMunk / fMu0
                    ' Binomial step C(n,i+1) = C(n,i)*(n-i)/(i+1). The multiply comes before the
                    ' divide, so each value stays a whole number.
                    fCoef = fCoef * (n - i) / (i + 1)
                    If i = n Then
                        fBlend = fCoef * fMuk * fMunk
                        Pc(nn) = New Point2D(Pc(nn).X + Pi(i).X * fBlend, Pc(nn).Y + Pi(i).Y * fBlend)
                        fMuk = fMuk * fMu
                        fMunk = fMunk / fMu0
                    End If
                Next i
            Next nn
            Pc(j) = New Point2D(Pi(n).X, Pi(n).Y)
            '
        Catch ex As Exception
            Dim sproc As String = Err.Description & ET_GetVerString()
            Dim msg As String = aex(5152)    'Bezier fitting error
            ET_WriteLogEntry(sproc, msg, False)
        End Try
    End Sub
    '
    Public Sub ET_B_Spline(in1() As Point2D, degF As Integer, ByRef out1() As Point2D)
        '
        'input:         in1: Eingabepunktefolge
        'output:        out1: wird mit Stützpunkten gefüllt
        '************************************************************************************************************************
        Dim b() As Double
        Dim npi, npt As Integer
        Dim u As Double
        Dim n1, n, i As Integer
        Dim eps As Double
        Dim dInt As Double
        '
        Try
            '
            npi = UBound(in1)
            npt = UBound(out1)
            eps = 0.0000001
            ' Example: npi = 5 and degF = 3 give n1 = 4. With npt = 8, n = 4 gives u = 0.5 and
            ' dInt = 2.0.
            n1 = npi - degF + 2
            out1(0) = in1(0)  'startpunkt
            For n = 1 To npt - 1 Step 1
                '
                u = CDbl(n) / CDbl(npt)
                dInt = (u * n1)
                ' When dInt lies within eps of n1, the last input point is used
                ' instead of the ET_BFunk weights.
                If System.Math.Abs(dInt - CDbl(n1)) <= eps Then
                    out1(n) = in1(npi)
                Else
                    ' b must hold at least npi + 1 weights, one per input point.
                    b = ET_BFunk(npi, dInt, degF)
                    out1(n) = New Point2D(0, 0)
                    For i = 0 To npi Step 1
                        out1(n) = New Point2D(out1(n).X + b(i) * in1(i).X, out1(n).Y + b(i) * in1(i).Y)
                    Next i
                End If
                '
            Next n
            '
            out1(npt) = in1(npi)  'endpunkt
            '
        Catch ex As Exception
            Dim sProc As String = Err.Description & ET_GetVerString()
            Dim sMsg As String = aex(5175)   '^B_Spline error
            Dim bRet As Boolean = ET_WriteLogEntry(sProc, sMsg, False)
        End Try
    End Sub
    '
    Public Sub ET_T_Spline(Pi() As Point2D, VZ As Integer, ByRef Pc() As Point2D)
        '
        'input:         Pi() = Array Punktefolge (Stützstellen)
        '                VZ = gewünschte Splinekurve  1=linear, 2=quadratisch, 3=kubisch
        'output:        Pc() = Punktefolge des Splines zwischen Pi(0) und Pi(n1)
        '************************************************************************************************************************
        Dim t0, t1, k0, k1, hh, g As Double
        Dim ti() As Point2D
        Dim ts As Double
        Dim n1, n2, n, j As Integer
        Dim dt0, dt1 As Double
        Dim p As Point2D
        '
        Try
            n1 = UBound(Pi)  'Stützpunkteanzahl PI
            n2 = UBound(Pc)   'Stützpunkteanzahl Pc
            '
            ts = CDbl(VZ)   'spline.order
            ' ti must hold n1 + 1 points, because ti(j) is read for j up to n1.
            ti = ET_TensionSecondDerivatives(Pi, n1 + 1, ts)   'Tension Zwischenwerte
            '
            Pc(0) = Pi(0)   'Anfangspunkt
            '
            hh = 1.0 / n1  'Intervalllänge Pi
            k1 = ET_Sinh(ts * hh)
            ' ts must be nonzero, because k0 divides by it twice.
            k0 = 1.0 / ts / ts
            '
            For n = 1 To n2 - 1
                '
                g = CDbl(n) / CDbl(n2)  'Zuordnung der neuen Punkte für Pc
                j = CInt(System.Math.Floor(g * n1)) + 1  'Position in Pi!
                ' The cap keeps j - 1 and j inside Pi and ti. Example: n1 = 4, n2 = 10 and n = 9
                ' give g*n1 = 3.6, which is floored to 3, so j = 4.
                If j > n1 Then
                    j = n1
                End If
                'Interpolationsanteile übertragen
                t0 = CDbl(j - 1) / CDbl(n1)
                t1 = CDbl(j) / CDbl(n1)
                dt1 = t1 - g
                dt0 = g - t0
                p = New Point2D
                'Funktion
                p.X = ti(j - 1).X * k0 * ET_Sinh(ts * dt1) / k1 + (Pi(j - 1).X - ti(j - 1).X * k0) * dt1 / hh
                p.X = p.X + ti(j).X * k0 * ET_Sinh(ts * dt0) / k1 + (Pi(j).X - ti(j).X * k0) * dt0 / hh
                p.Y = ti(j - 1).Y * k0 * ET_Sinh(ts * dt1) / k1 + (Pi(j - 1).Y - ti(j - 1).Y * k0) * dt1 / hh
                p.Y = p.Y + ti(j).Y * k0 * ET_Sinh(ts * dt0) / k1 + (Pi(j).Y - ti(j).Y * k0) * dt0 / hh
                Pc(n) = p
                '
            Next n
            Pc(n2) = Pi(n1)   'Endpunkt
            '
        Catch ex As Exception
            Dim sProc As String = Err.Description & ET_GetVerString()
            Dim sMsg As String = aex(5198)         'T-Spline fitting error
            Dim bRet As Boolean = ET_WriteLogEntry(sProc, sMsg, False)
        End Try
    End Sub
    '
    Public Sub ET_TriDiag(a() As Double, b() As Double, c() As Double, f() As Point2D, ByRef s() As Point2D, NPI_2 As Integer)
        '
        'Solves for a vector S of length NPI_2 the tridiagonal linear set given by equation (2.4.1) 
        'input:                  a(),b(),c() = Diagonalen der Matrix
        '                        f = rechte gegebene Seite f (1:NPI_2))
        'output:                 zu lösender Vektor s(1...n)
        '****************************************************************************************
        Dim bet As Double      'Hilfsvariable
        Dim g As Point2D     'Hilfsvektor
        Dim gam(0 To NPI_2) As Double   'Hilfsmatrix
        Dim j As Integer
        '
        Try
            ' A zero first pivot leaves s unchanged and writes no log entry.
            If b(1) = 0.0 Then
                'Gleichung (2.4.3)
                Exit Sub
            End If
            bet = b(1)
            g = New Point2D(f(1).X / bet, f(1).Y / bet)    'Gleichung (2.4.4)
            s(1) = g   'Gleichung (2.4.5)
            ' Forward sweep with 1-based indices: index 0 of every array is never read, nor are
            ' a(1) and c(NPI_2). All arrays must reach index NPI_2.
            For j = 2 To NPI_2   'Gleichung (2.4.6) Abstieg
                gam(j) = c(j - 1) / bet
                bet = b(j) - a(j) * gam(j)
                ' A zero pivot stops here with s filled only up to j - 1, and the back
                ' substitution is skipped.
                If bet = 0.0 Then
                    '
                    Exit Sub
                End If
                g = New Point2D((f(j).X - a(j) * s(j - 1).X) / bet, (f(j).Y - a(j) * s(j - 1).Y) / bet)
                s(j) = g
            Next j
            ' This loop runs downward because each s(j) needs the final s(j+1). Example: b = 2, 2,
            ' a(2) = c(1) = 1 and f = 3, 3 give s = 1.5, 1 after the sweep and 1, 1 after this
            ' loop, for X and Y alike.
            For j = NPI_2 - 1 To 1 Step -1    'Gleichung (2.4.7) Rücksubstitution
                s(j).X = s(j).X - (gam(j + 1) * s(j + 1).X)
                s(j).Y = s(j).Y - (gam(j + 1) * s(j + 1).Y)
                '
            Next j
            '
        Catch ex As Exception
            '**********************************
            Dim sProc As String = Err.Description & ET_GetVerString()
            Dim sMsg As String = aex(5240)
            ET_WriteLogEntry(sProc, sMsg, False)
            '**********************************
        End Try
    End Sub
#End Region
End Module
End Namespace
