Imports muParser

Namespace RasterTools
Module FormulaFunctions
    Private ParserExtraVariable0 As New ParserVariable 'Define "Raster Value" Variable
    Private ParserExtraVariable1 As New ParserVariable 'Define "User Value" 1 Variable
    Private ParserExtraVariable2 As New ParserVariable 'Define "User Value" 2 Variable
    Private ParserExtraVariable3 As New ParserVariable 'Define "User Value" 3 Variable
    Private ParserExtraVariable4 As New ParserVariable 'Define "User Value" 4 Variable
    Private ParserExtraVariable5 As New ParserVariable 'Define "User Value" 5 Variable

    Function ceiling1(ByVal val1 As Double) As Double 'Create a mathematical round-off routine
        ceiling1 = Math.Ceiling(val1)
    End Function

    Function round1(ByVal val1 As Double) As Double 'Function to add simple rounding 0 decimal places
        ' Ties round to even: 2.5 gives 2, 3.5 gives 4.
        round1 = Math.Round(val1, 0)
    End Function

    Function floor1(ByVal val1 As Double) As Double 'Create a mathematical round-off routine
        floor1 = Math.Floor(val1)
    End Function

    ''' <summary>
    ''' Only exactly 0 maps to 1; every other value, NaN included, maps to 0.
    ''' </summary>
    Function [Not](ByVal val1 As Double) As Double
        If val1 = 0 Then
            [Not] = 1
        Else
            [Not] = 0
        End If
    End Function

    Function Square(ByVal val1 As Double) As Double
        Square = val1 ^ 2
    End Function

    Function SquareRoot(ByVal val1 As Double) As Double
        ' A negative input yields NaN rather than raising an error.
        SquareRoot = val1 ^ (1 / 2)
    End Function

    Function ToRadians(ByVal val1 As Double) As Double
        Dim pi As Double
        ' 4 * Atan(1) is pi, so 180 degrees gives about 3.14159.
        pi = 4 * Math.Atan(1)
        ToRadians = val1 * (pi / 180)
    End Function

    ''' <summary>
    ''' Any nonzero condition, NaN included, picks val2; only exactly 0 picks val3.
    ''' </summary>
    Function IfThen(ByVal val1 As Double, ByVal val2 As Double, ByVal val3 As Double) As Double
        If val1 = 0 Then
            IfThen = val3
        Else
            IfThen = val2
        End If
    End Function

    Function [And](ByVal val1 As Double, ByVal val2 As Double) As Double
        ' Nonzero counts as true, so NaN also counts; the result is always 1 or 0.
        If (val1 <> 0) And (val2 <> 0) Then
            [And] = 1
        Else
            [And] = 0
        End If
    End Function

    Function [Or](ByVal val1 As Double, ByVal val2 As Double) As Double

        If (val1 <> 0) Then
            Return 1
        ElseIf (val2 <> 0) Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns 1 when exactly one argument is nonzero: Xor(0, 5) = 1, Xor(2, 5) = 0.
    ''' </summary>
    Function [Xor](ByVal val1 As Double, ByVal val2 As Double) As Double
        If (val1 = 0) Then
            If (val2 = 0) Then
                Return 0
            Else
                Return 1
            End If
        ElseIf (val2 = 0) Then
            Return 1
        Else
            Return 0
        End If
    End Function

End Module
End Namespace
