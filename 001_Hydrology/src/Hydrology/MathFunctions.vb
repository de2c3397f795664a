Option Strict Off
Option Explicit On

Imports System.Math

Namespace Hydrology
Module MathFunctions

    'Private variables shared for the numitec functions
    Private pPvA As New muParser.ParserVariable
    Private pPvB As New muParser.ParserVariable
    Private pPvC As New muParser.ParserVariable
    Private pPvD As New muParser.ParserVariable
    Private pPvE As New muParser.ParserVariable
    Private pPvF As New muParser.ParserVariable

    Public Function ceiling1(ByVal val1 As Double) As Double
        ceiling1 = Ceiling(val1)
    End Function

    ''' <summary>
    ''' Math.Round without a mode rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
    ''' </summary>
    Public Function round1(ByVal val1 As Double) As Double
        round1 = Math.Round(val1, 0)
    End Function

    Public Function floor1(ByVal val1 As Double) As Double
        floor1 = System.Math.Floor(val1)
    End Function

    ''' <summary>
    ''' Only exactly 0 gives 1. Every other value, including NaN, gives 0.
    ''' </summary>
    Public Function not1(ByVal val1 As Double) As Double
        If val1 = 0 Then
            not1 = 1
        Else
            not1 = 0
        End If
    End Function

    Public Function sqr1(ByVal val1 As Double) As Double
        sqr1 = val1 ^ 2
    End Function

    ''' <summary>
    ''' The root is computed as a power, so a negative argument gives NaN instead of raising an
    ''' error.
    ''' </summary>
    Public Function sqrt1(ByVal val1 As Double) As Double
        sqrt1 = val1 ^ 0.5
    End Function
    Public Function rad1(ByVal val1 As Double) As Double
        ' 4 * Atan(1) equals pi, so rad1(180) gives pi.
        Dim Pi As Double = 4 * Atan(1.0)
        rad1 = val1 * (Pi / 180)
    End Function

    ''' <summary>
    ''' Any non-zero val1 picks val2, and zero picks val3. Both branch values are already evaluated
    ''' when they are passed in.
    ''' </summary>
    Public Function if1(ByVal val1 As Double, ByVal val2 As Double, ByVal val3 As Double) As Double
        Select Case val1
            Case 0
                if1 = val3
            Case Else
                if1 = val2
        End Select
    End Function

    ''' <summary>
    ''' Returns 1 when both arguments are non-zero, otherwise 0.
    ''' </summary>
    Public Function and1(ByVal val1 As Double, ByVal val2 As Double) As Double
        Dim bCondition As Boolean
        bCondition = (val1 <> 0) And (val2 <> 0)
        Select Case bCondition
            Case True
                and1 = 1
            Case Else
                and1 = 0
        End Select
    End Function

    Public Function or1(ByVal val1 As Double, ByVal val2 As Double) As Double
        If (val1 <> 0) Then
            or1 = 1
            Exit Function
        ElseIf (val2 <> 0) Then
            or1 = 1
            Exit Function
        End If
        or1 = 0
    End Function

    ''' <summary>
    ''' Returns 1 when exactly one argument is non-zero, otherwise 0.
    ''' </summary>
    Public Function xor1(ByVal val1 As Double, ByVal val2 As Double) As Double
        If val1 <> 0 And val2 = 0 Then
            xor1 = 1
            Exit Function
        ElseIf val2 <> 0 And val1 = 0 Then
            xor1 = 1
            Exit Function
        End If
        xor1 = 0
    End Function


End Module
End Namespace
