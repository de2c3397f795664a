' Stands in for muParser's .NET API (muParser.Parser, ParserVariable, ParserException): muParser's expression
' syntax, parsed once at SetExpr into a tree of closures that reads the variables' current values at each Eval.
Imports System.Globalization

Namespace muParser
Public Class ParserVariable
    Public Property Value As Double
End Class

' Codes that callers compare with an expression's checked value given as text: zero, and no operand.
Public Module ParserCodes
    Public Const c_OKZero As String = "0"
    Public Const c_NoOperands As String = "-1E+308"
End Module

Public Class ParserException
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class Parser
    Public Delegate Function Fun1Delegate(val1 As Double) As Double
    Public Delegate Function Fun2Delegate(val1 As Double, val2 As Double) As Double
    Public Delegate Function Fun3Delegate(val1 As Double, val2 As Double, val3 As Double) As Double

    ' Functions: Fun1Delegate to Fun3Delegate, or Func(Of Double(), Double) for one or more arguments.
    Private ReadOnly funs As New Dictionary(Of String, [Delegate])
    Private ReadOnly vars As New Dictionary(Of String, ParserVariable)
    Private ReadOnly consts As New Dictionary(Of String, Double) From {{"_pi", Math.PI}, {"_e", Math.E}}
    Private decSep As Char = "."c, argSep As Char = ","c
    Private expr As String = "", code As Func(Of Double), pos As Integer

    Public Sub New()
        For Each f In New Dictionary(Of String, Fun1Delegate) From {
                {"sin", AddressOf Math.Sin}, {"cos", AddressOf Math.Cos}, {"tan", AddressOf Math.Tan}, {"asin", AddressOf Math.Asin},
                {"acos", AddressOf Math.Acos}, {"atan", AddressOf Math.Atan}, {"sinh", AddressOf Math.Sinh}, {"cosh", AddressOf Math.Cosh},
                {"tanh", AddressOf Math.Tanh}, {"log2", Function(v) Math.Log(v) / Math.Log(2)}, {"log10", AddressOf Math.Log10},
                {"log", AddressOf Math.Log}, {"ln", AddressOf Math.Log}, {"exp", AddressOf Math.Exp}, {"sqrt", AddressOf Math.Sqrt},
                {"sign", Function(v) If(v < 0, -1.0, If(v > 0, 1.0, 0.0))}, {"rint", Function(v) Math.Floor(v + 0.5)}, {"abs", AddressOf Math.Abs}}
            funs(f.Key) = f.Value
        Next
        funs("min") = New Func(Of Double(), Double)(Function(a) a.Min())
        funs("max") = New Func(Of Double(), Double)(Function(a) a.Max())
        funs("sum") = New Func(Of Double(), Double)(Function(a) a.Sum())
        funs("avg") = New Func(Of Double(), Double)(Function(a) a.Average())
    End Sub

    Public Sub DefineVar(name As String, var As ParserVariable)
        CheckName(name) : vars(name) = var : code = Nothing
    End Sub
    Public Sub DefineFun(name As String, func As Fun1Delegate, Optional bAllowOptimization As Boolean = True)
        CheckName(name) : funs(name) = func : code = Nothing
    End Sub
    Public Sub DefineFun(name As String, func As Fun2Delegate, Optional bAllowOptimization As Boolean = True)
        CheckName(name) : funs(name) = func : code = Nothing
    End Sub
    Public Sub DefineFun(name As String, func As Fun3Delegate, Optional bAllowOptimization As Boolean = True)
        CheckName(name) : funs(name) = func : code = Nothing
    End Sub
    Public Sub SetDecSep(cDecSep As Char)
        decSep = cDecSep : code = Nothing
    End Sub
    Public Sub SetArgSep(cArgSep As Char)
        argSep = cArgSep : code = Nothing
    End Sub
    Public Sub SetExpr(expr As String)
        Me.expr = If(expr, "")
        code = Compile()
    End Sub
    Public Function Eval() As Double
        If code Is Nothing Then code = Compile()
        Return code()
    End Function

    Private Shared Function IsNameChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c
    End Function
    Private Shared Sub CheckName(name As String)
        If String.IsNullOrEmpty(name) OrElse Char.IsDigit(name(0)) OrElse Not name.All(AddressOf IsNameChar) Then Throw New ParserException("Invalid name: '" & name & "'")
    End Sub
    Private Function Fail(what As String) As ParserException
        Return New ParserException(what & " at position " & (pos + 1) & " in expression '" & expr & "'")
    End Function

    Private Function Compile() As Func(Of Double)
        pos = 0
        If expr.Trim() = "" Then Throw Fail("Empty expression")
        Dim c = Ternary()
        If Peek() <> ControlChars.NullChar Then Throw Fail("Unexpected token")
        Return c
    End Function
    Private Function Peek() As Char
        While pos < expr.Length AndAlso Char.IsWhiteSpace(expr(pos)) : pos += 1 : End While
        Return If(pos < expr.Length, expr(pos), ControlChars.NullChar)
    End Function
    Private Function Eat(tok As String) As Boolean
        Peek()
        If String.CompareOrdinal(expr, pos, tok, 0, tok.Length) <> 0 Then Return False
        pos += tok.Length : Return True
    End Function

    ' Precedence, lowest first: ?: || && comparisons + - * / unary sign ^ (right-associative).
    Private Function Ternary() As Func(Of Double)
        Dim c = OrExpr()
        If Not Eat("?") Then Return c
        Dim a = Ternary()
        If Not Eat(":") Then Throw Fail("':' expected")
        Dim b = Ternary()
        Return Function() If(c() <> 0, a(), b())
    End Function
    Private Function OrExpr() As Func(Of Double)
        Dim l = AndExpr()
        While Eat("||")
            Dim a = l, b = AndExpr()
            l = Function() If(a() <> 0 OrElse b() <> 0, 1.0, 0.0)
        End While
        Return l
    End Function
    Private Function AndExpr() As Func(Of Double)
        Dim l = CmpExpr()
        While Eat("&&")
            Dim a = l, b = CmpExpr()
            l = Function() If(a() <> 0 AndAlso b() <> 0, 1.0, 0.0)
        End While
        Return l
    End Function
    Private Function CmpExpr() As Func(Of Double)
        Dim l = AddExpr()
        Do
            Dim op = {"<=", ">=", "!=", "==", "<", ">"}.FirstOrDefault(AddressOf Eat)
            If op Is Nothing Then Return l
            Dim a = l, b = AddExpr()
            Select Case op
                Case "<=" : l = Function() If(a() <= b(), 1.0, 0.0)
                Case ">=" : l = Function() If(a() >= b(), 1.0, 0.0)
                Case "!=" : l = Function() If(a() <> b(), 1.0, 0.0)
                Case "==" : l = Function() If(a() = b(), 1.0, 0.0)
                Case "<" : l = Function() If(a() < b(), 1.0, 0.0)
                Case Else : l = Function() If(a() > b(), 1.0, 0.0)
            End Select
        Loop
    End Function
    Private Function AddExpr() As Func(Of Double)
        Dim l = MulExpr()
        Do
            Dim a = l
            If Eat("+") Then
                Dim b = MulExpr() : l = Function() a() + b()
            ElseIf Eat("-") Then
                Dim b = MulExpr() : l = Function() a() - b()
            Else
                Return l
            End If
        Loop
    End Function
    Private Function MulExpr() As Func(Of Double)
        Dim l = Unary()
        Do
            Dim a = l
            If Eat("*") Then
                Dim b = Unary() : l = Function() a() * b()
            ElseIf Eat("/") Then
                Dim b = Unary() : l = Function() a() / b()
            Else
                Return l
            End If
        Loop
    End Function
    Private Function Unary() As Func(Of Double)
        If Eat("-") Then
            Dim a = Unary() : Return Function() -a()
        End If
        If Eat("+") Then Return Unary()
        Dim l = Primary()
        If Not Eat("^") Then Return l
        Dim r = Unary()
        Return Function() Math.Pow(l(), r())
    End Function

    Private Function Primary() As Func(Of Double)
        Dim c = Peek(), st = pos
        If Eat("(") Then
            Dim e = Ternary()
            If Not Eat(")") Then Throw Fail("')' expected")
            Return e
        End If
        If Char.IsDigit(c) OrElse (c = decSep AndAlso pos + 1 < expr.Length AndAlso Char.IsDigit(expr(pos + 1))) Then
            While pos < expr.Length AndAlso Char.IsDigit(expr(pos)) : pos += 1 : End While
            If pos < expr.Length AndAlso expr(pos) = decSep Then
                pos += 1
                While pos < expr.Length AndAlso Char.IsDigit(expr(pos)) : pos += 1 : End While
            End If
            If pos + 1 < expr.Length AndAlso "eE".Contains(expr(pos)) Then
                Dim k = pos + If("+-".Contains(expr(pos + 1)), 2, 1)
                If k < expr.Length AndAlso Char.IsDigit(expr(k)) Then
                    pos = k
                    While pos < expr.Length AndAlso Char.IsDigit(expr(pos)) : pos += 1 : End While
                End If
            End If
            Dim v = Double.Parse(expr.Substring(st, pos - st).Replace(decSep, "."c), CultureInfo.InvariantCulture)
            Return Function() v
        End If
        If Not IsNameChar(c) Then Throw Fail("Unexpected token")
        While pos < expr.Length AndAlso IsNameChar(expr(pos)) : pos += 1 : End While
        Dim name = expr.Substring(st, pos - st)
        If Peek() = "("c AndAlso funs.ContainsKey(name) Then Return CallFun(name)
        If vars.ContainsKey(name) Then
            Dim var = vars(name) : Return Function() var.Value
        End If
        If consts.ContainsKey(name) Then
            Dim v = consts(name) : Return Function() v
        End If
        pos = st
        Throw Fail("Unexpected token '" & name & "'")
    End Function

    Private Function CallFun(name As String) As Func(Of Double)
        Dim args As New List(Of Func(Of Double))
        Eat("(")
        If Not Eat(")") Then
            Do
                args.Add(Ternary())
            Loop While Eat(argSep)
            If Not Eat(")") Then Throw Fail("')' expected")
        End If
        Dim f = funs(name)
        Dim n = If(TypeOf f Is Fun1Delegate, 1, If(TypeOf f Is Fun2Delegate, 2, If(TypeOf f Is Fun3Delegate, 3, -1)))
        If If(n < 0, args.Count = 0, args.Count <> n) Then Throw Fail("Wrong number of arguments to '" & name & "'")
        Select Case n
            Case 1
                Dim f1 = DirectCast(f, Fun1Delegate), a = args(0)
                Return Function() f1(a())
            Case 2
                Dim f2 = DirectCast(f, Fun2Delegate), a = args(0), b = args(1)
                Return Function() f2(a(), b())
            Case 3
                Dim f3 = DirectCast(f, Fun3Delegate), a = args(0), b = args(1), c = args(2)
                Return Function() f3(a(), b(), c())
        End Select
        Dim fm = DirectCast(f, Func(Of Double(), Double)), all = args.ToArray()
        Return Function() fm(Array.ConvertAll(all, Function(x) x()))
    End Function
End Class
End Namespace
