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

    ' Raster variables A to D of the expressions and the NoData value (variable 0).
    Private ReadOnly ParserRasterNames As String() = {"a", "b", "c", "d"}
    Private Const ParserNoDataName As String = "nodata"

    ' The engine's raster calculator parser (decimal sign sDecSep and its functions), knowing also
    ' the rasters A to D and NoData.
    Public Function ET_InitParser(ByVal sDecSep As String) As Parser
        Dim pParser As Parser = Global.Hydrology.MathFunctions.InitialiseParser(sDecSep)
        pParser.DefineVar(ParserNoDataName, ParserExtraVariable0)
        pParser.DefineVar(ParserRasterNames(0), ParserExtraVariable1)
        pParser.DefineVar(ParserRasterNames(1), ParserExtraVariable2)
        pParser.DefineVar(ParserRasterNames(2), ParserExtraVariable3)
        pParser.DefineVar(ParserRasterNames(3), ParserExtraVariable4)
        Return pParser
    End Function

    Public Function ET_Parser(ByVal sDecSep As String) As Parser
        Return ET_InitParser(sDecSep)
    End Function

    ' Sets the raster variables and NoData, then evaluates sExpr (lower case). Gives the value as
    ' text, or "Error" with the parser's message in sErr and sErrMsg.
    Public Function ET_ParseRasterCalcExp(ByVal pParser As Parser, ByVal dA As Double, ByVal dB As Double, ByVal dC As Double,
                                          ByVal dD As Double, ByVal dNoData As Double, ByVal sExpr As String, ByRef sOut As String,
                                          ByRef sErr As String, ByRef sErrMsg As String, ByRef sWarning As String) As String
        Try
            ParserExtraVariable1.Value = dA
            ParserExtraVariable2.Value = dB
            ParserExtraVariable3.Value = dC
            ParserExtraVariable4.Value = dD
            ParserExtraVariable0.Value = dNoData
            pParser.SetExpr(LCase(sExpr))
            sOut = pParser.Eval().ToString()
            Return sOut
        Catch ex As Exception
            sErr = ex.Message
            sErrMsg = ex.Message
            Return "Error"
        End Try
    End Function

    ' Checks an expression of the raster calculator tool: bHasN tells whether raster N is given.
    ' A raster variable without its raster gives "Error" with that name in sVarName; no raster
    ' variable at all gives c_NoOperands; otherwise the value for all rasters at 1, as text.
    Public Function ET_ParseExpression(ByVal pParser As Parser, ByVal bHas1 As Boolean, ByVal bHas2 As Boolean,
                                       ByVal bHas3 As Boolean, ByVal bHas4 As Boolean, ByVal sExpr As String,
                                       ByRef sValue As String, ByRef sVarName As String, ByRef sThirdName As String,
                                       ByRef sFourthName As String) As String
        Dim bHas As Boolean() = {bHas1, bHas2, bHas3, bHas4}
        Dim bUsed As Boolean = False
        For Each pMatch As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(LCase(sExpr), "[a-z_][a-z0-9_]*")
            Dim iRaster As Integer = Array.IndexOf(ParserRasterNames, pMatch.Value)
            If iRaster < 0 Then Continue For
            If Not bHas(iRaster) Then
                sVarName = pMatch.Value
                Return "Error"
            End If
            bUsed = True
        Next
        If Not bUsed Then Return muParser.c_NoOperands
        Dim sErr As String = String.Empty
        sValue = ET_ParseRasterCalcExp(pParser, 1, 1, 1, 1, 0, sExpr, sValue, sErr, sErr, sErr)
        If Not IsNumeric(sValue) Then sVarName = sErr
        Return sValue
    End Function

End Module
End Namespace
