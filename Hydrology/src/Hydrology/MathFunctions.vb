' Supplies the helper functions a muParser expression parser calls for rounding, powers,
' degree-to-radian conversion and 0/1 logic. It also builds such a parser for a given decimal sign
' and evaluates it to a Single with a fallback value. The logical helpers treat any nonzero
' argument as true and return 1 or 0. InitialiseParser must run first; the caller then defines
' variables and an expression on the returned parser and calls ETR_MathParserResultFloat once per
' evaluation.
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
    ''' Math.Round with 0 digits rounds midpoints to the even neighbour, so round(2.5) gives 2 and
    ''' round(3.5) gives 4.
    ''' </summary>
    Public Function round1(ByVal val1 As Double) As Double
        round1 = Math.Round(val1, 0)
    End Function

    Public Function floor1(ByVal val1 As Double) As Double
        floor1 = System.Math.Floor(val1)
    End Function

    ''' <summary>
    ''' Any nonzero value counts as true, including negatives and fractions, so not(0.3) gives 0 and
    ''' only an exact 0 gives 1.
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

    Public Function sqrt1(ByVal val1 As Double) As Double
        ' A negative argument gives NaN, which ETR_MathParserResultFloat turns into its default
        ' value.
        sqrt1 = val1 ^ 0.5
    End Function
    Public Function rad1(ByVal val1 As Double) As Double
        ' 4·atan(1) is π, so rad(180) gives π and rad(90) gives π/2.
        Dim Pi As Double = 4 * Atan(1.0)
        rad1 = val1 * (Pi / 180)
    End Function

    Public Function if1(ByVal val1 As Double, ByVal val2 As Double, ByVal val3 As Double) As Double
        ' val1 is the condition: exactly 0 selects val3 and any other value selects val2, so
        ' if(0,5,7) gives 7 and if(-1,5,7) gives 5.
        Select Case val1
            Case 0
                if1 = val3
            Case Else
                if1 = val2
        End Select
    End Function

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

    Public Function xor1(ByVal val1 As Double, ByVal val2 As Double) As Double
        ' Returns 1 only when exactly one argument is nonzero: xor(2,0) gives 1, while xor(2,3)
        ' and xor(0,0) give 0.
        If val1 <> 0 And val2 = 0 Then
            xor1 = 1
            Exit Function
        ElseIf val2 <> 0 And val1 = 0 Then
            xor1 = 1
            Exit Function
        End If
        xor1 = 0
    End Function

    ''' <summary>
    ''' A parser for raster expressions with the decimal sign sDecimal (the argument separator is
    ''' ";" where the decimal sign is ",") and the functions of this module under their names
    ''' without the 1.
    ''' </summary>
    Public Function InitialiseParser(ByVal sDecimal As String) As muParser.Parser
        Dim pParser As New muParser.Parser
        pParser.SetDecSep(CChar(sDecimal))
        ' A comma cannot serve both as decimal sign and as argument separator, so with "," the
        ' expression must be written as if(a;1;2).
        If sDecimal = "," Then pParser.SetArgSep(";"c)
        pParser.DefineFun("ceiling", AddressOf ceiling1)
        pParser.DefineFun("round", AddressOf round1)
        pParser.DefineFun("floor", AddressOf floor1)
        pParser.DefineFun("not", AddressOf not1)
        pParser.DefineFun("sqr", AddressOf sqr1)
        pParser.DefineFun("sqrt", AddressOf sqrt1)
        pParser.DefineFun("rad", AddressOf rad1)
        pParser.DefineFun("if", AddressOf if1)
        pParser.DefineFun("and", AddressOf and1)
        pParser.DefineFun("or", AddressOf or1)
        pParser.DefineFun("xor", AddressOf xor1)
        Return pParser
    End Function

    ''' <summary>
    ''' Evaluates the parser's expression as a Single. A failed evaluation gives fDefault and its
    ''' message in sError; a result that is not a finite Single gives fDefault.
    ''' </summary>
    Public Function ETR_MathParserResultFloat(ByRef pParser As muParser.Parser, ByVal fDefault As Single, ByRef sError As String, _
                                              ByRef sCalc As String, ByRef sInfo As String, ByRef sB2 As String) As Single
        Try
            ' CSng narrows the parser's Double; a result beyond the Single range, such as 1E+40,
            ' becomes infinity and so falls back to fDefault, as does a NaN from sqrt of a
            ' negative number.
            Dim fVal As Single = CSng(pParser.Eval())
            If Single.IsNaN(fVal) OrElse Single.IsInfinity(fVal) Then Return fDefault
            Return fVal
        Catch ex As Exception
            ' sError keeps only the latest failure message; a successful evaluation leaves it
            ' unchanged.
            sError = ex.Message
            Return fDefault
        End Try
    End Function
End Module
End Namespace
