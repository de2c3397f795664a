Imports RasterTools

Namespace FenlaNiaTests
' Expressions of the raster calculator: rasters A to D and NoData as variables, checked before a run.
<TestFixture>
Public Class FormulaFunctionsTests
    Private Shared Function Calc(ByVal sDecSep As String, ByVal sExpr As String, ByRef sErr As String) As String
        Dim sOut As String = "", sWarn As String = ""
        Return FormulaFunctions.ET_ParseRasterCalcExp(FormulaFunctions.ET_InitParser(sDecSep), 1, 2, 3, 4, -9999, sExpr, sOut, sErr, sErr, sWarn)
    End Function

    <Test>
    Public Sub ExpressionReadsRastersAndNoData()
        Dim sErr As String = ""
        Assert.AreEqual(1 + 2 * 3 - 4 - 9999, CDbl(Calc(".", "A + b*C - d + NoData", sErr)), "upper case names are read as lower case")
        Assert.AreEqual(4, CDbl(Calc(".", "if(a - 1, 7, sqr(b))", sErr)), "functions of the module")
        Assert.AreEqual("Error", Calc(".", "a +", sErr))
        Assert.IsNotEmpty(sErr, "the parser's message")
    End Sub

    <Test>
    Public Sub CommaDecimalsTakeSemicolonArguments()
        Dim sErr As String = ""
        Assert.AreEqual(3.0, CDbl(Calc(",", "b*1,5", sErr)), sErr)
        Assert.AreEqual(4.5, CDbl(Calc(",", "if(a;4,5;0)", sErr)), sErr)
    End Sub

    <Test>
    Public Sub CheckNamesARasterThatIsNotGiven()
        Dim sValue As String = "", sVar As String = "", s3 As String = "", s4 As String = ""
        Assert.AreEqual("Error", FormulaFunctions.ET_ParseExpression(FormulaFunctions.ET_InitParser("."), True, False, False, False, "a + b", sValue, sVar, s3, s4))
        Assert.AreEqual("b", sVar)
    End Sub

    <Test>
    Public Sub CheckWithoutRasterVariablesHasNoOperands()
        Dim sValue As String = "", sVar As String = "", s3 As String = "", s4 As String = ""
        Assert.AreEqual(muParser.c_NoOperands, FormulaFunctions.ET_ParseExpression(FormulaFunctions.ET_InitParser("."), True, True, True, True, "sqr(2) + nodata", sValue, sVar, s3, s4))
    End Sub

    <Test>
    Public Sub CheckEvaluatesWithEveryRasterAtOne()
        Dim sValue As String = "", sVar As String = "", s3 As String = "", s4 As String = ""
        Assert.AreEqual(4.0, CDbl(FormulaFunctions.ET_ParseExpression(FormulaFunctions.ET_InitParser("."), True, True, True, True, "a+b+c+d", sValue, sVar, s3, s4)))
    End Sub
End Class
End Namespace
