' Converts display strings from style settings into System.Drawing enum values and the program's
' own fill and symbol types, comparing each input against text fetched from
' FenlaNia.et.localize.ct by number. Each parser returns on the first matching case. An input that
' matches nothing, or a lookup that throws and is swallowed, falls off the end of the function,
' which in Visual Basic returns the return type's default, value 0. getFontStyle combines several
' semicolon-separated tokens, and GetRandomColor draws from the module's shared Random.
Namespace RasterTools
Module StyleParser

    ''' <summary>
    ''' Created once and reused, so successive colours come from one sequence.
    ''' </summary>
    Private rnd As New Random

    ''' <summary>
    ''' DashStyle value 0 is Solid, so unknown text gives the same result as the solid entry.
    ''' </summary>
    Public Function getDashStyle(ByVal dashString As String) As System.Drawing.Drawing2D.DashStyle
        Try
            Select Case dashString
                Case FenlaNia.et.localize.ct(50241)
                    Return Drawing2D.DashStyle.Solid
                Case FenlaNia.et.localize.ct(50243)
                    Return Drawing2D.DashStyle.Dash
                Case FenlaNia.et.localize.ct(50245)
                    Return Drawing2D.DashStyle.Dot
                Case FenlaNia.et.localize.ct(50247)
                    Return Drawing2D.DashStyle.DashDot
                Case FenlaNia.et.localize.ct(50249)
                    Return Drawing2D.DashStyle.DashDotDot
            End Select
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Text 50241 also means Solid in getDashStyle. Unmatched input yields fillType value 0.
    ''' </summary>
    Public Function getFillStyle(ByVal fillString As String) As FenlaNia.ZalsaZo.fillType
        Try
            Select Case fillString
                Case FenlaNia.et.localize.ct(50241)
                    Return FenlaNia.ZalsaZo.fillType.Solid
                Case FenlaNia.et.localize.ct(50242)
                    Return FenlaNia.ZalsaZo.fillType.None
                Case FenlaNia.et.localize.ct(50251)
                    Return FenlaNia.ZalsaZo.fillType.Hatch
                Case FenlaNia.et.localize.ct(50253)
                    Return FenlaNia.ZalsaZo.fillType.Gradient
            End Select
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' HatchStyle value 0 is Horizontal, so unmatched text, including an empty string, is drawn as
    ''' horizontal hatching.
    ''' </summary>
    Public Function getHatchStyle(ByVal hatchString As String) As System.Drawing.Drawing2D.HatchStyle
        Try
            Select Case hatchString
                Case FenlaNia.et.localize.ct(50256)
                    Return Drawing2D.HatchStyle.Horizontal
                Case FenlaNia.et.localize.ct(50259)
                    Return Drawing2D.HatchStyle.Vertical
                Case FenlaNia.et.localize.ct(50262)
                    Return Drawing2D.HatchStyle.ForwardDiagonal
                Case FenlaNia.et.localize.ct(50264)
                    Return Drawing2D.HatchStyle.BackwardDiagonal
                Case FenlaNia.et.localize.ct(50266)
                    Return Drawing2D.HatchStyle.Cross
                Case FenlaNia.et.localize.ct(50268)
                    Return Drawing2D.HatchStyle.DiagonalCross
            End Select
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Uses the same text numbers as the first four hatch entries, so one direction label serves
    ''' both. A cross label has no case here and falls to value 0, Horizontal.
    ''' </summary>
    Public Function getGradientStyle(ByVal gradientString As String) As System.Drawing.Drawing2D.LinearGradientMode
        Try
            Select Case gradientString
                Case FenlaNia.et.localize.ct(50256)
                    Return Drawing2D.LinearGradientMode.Horizontal
                Case FenlaNia.et.localize.ct(50259)
                    Return Drawing2D.LinearGradientMode.Vertical
                Case FenlaNia.et.localize.ct(50262)
                    Return Drawing2D.LinearGradientMode.ForwardDiagonal
                Case FenlaNia.et.localize.ct(50264)
                    Return Drawing2D.LinearGradientMode.BackwardDiagonal
            End Select

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Unmatched text yields symbolType value 0.
    ''' </summary>
    Public Function getSymbolType(ByVal symbolString As String) As FenlaNia.ZalsaZo.symbolType
        Try
            Select Case symbolString
                Case FenlaNia.et.localize.ct(50270)
                    Return FenlaNia.ZalsaZo.symbolType.Circle
                Case FenlaNia.et.localize.ct(50272)
                    Return FenlaNia.ZalsaZo.symbolType.Diamond
                Case FenlaNia.et.localize.ct(50274)
                    Return FenlaNia.ZalsaZo.symbolType.Plus
                Case FenlaNia.et.localize.ct(50276)
                    Return FenlaNia.ZalsaZo.symbolType.Square
                Case FenlaNia.et.localize.ct(50278)
                    Return FenlaNia.ZalsaZo.symbolType.Star
                Case FenlaNia.et.localize.ct(50280)
                    Return FenlaNia.ZalsaZo.symbolType.Triangle
                Case FenlaNia.et.localize.ct(50282)
                    Return FenlaNia.ZalsaZo.symbolType.TriangleDown
                Case FenlaNia.et.localize.ct(50284)
                    Return FenlaNia.ZalsaZo.symbolType.XCross
            End Select
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The input is split on ";", each token is trimmed, and each matching token toggles its flag
    ''' with Xor, starting from 0. For example, "Bold; Italic" gives Bold or Italic (1 + 2 = 3). A
    ''' repeated token toggles its flag back off, so "Bold;Bold" gives Regular. An empty string
    ''' gives one empty token, which matches nothing, so the result is Regular.
    ''' </summary>
    Public Function getFontStyle(ByVal fontString As String) As System.Drawing.FontStyle
        Try
            Dim st As String()
            Dim token As String
            Dim fs As Drawing.FontStyle
            st = Split(fontString, ";")

            For Each token In st
                ' Regular is 0, so this Xor leaves fs unchanged. "Bold;Regular" still returns
                ' Bold.
                If Trim(token) = FenlaNia.et.localize.ct(50290) Then
                    fs = fs Xor Drawing.FontStyle.Regular
                Else
                    Select Case Trim(token)
                        Case FenlaNia.et.localize.ct(50292)
                            fs = fs Xor Drawing.FontStyle.Bold
                        Case FenlaNia.et.localize.ct(50294)
                            fs = fs Xor Drawing.FontStyle.Italic
                        Case FenlaNia.et.localize.ct(50296)
                            fs = fs Xor Drawing.FontStyle.Strikeout
                        Case FenlaNia.et.localize.ct(50298)
                            fs = fs Xor Drawing.FontStyle.Underline
                    End Select
                End If
            Next
            Return fs
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' GraphicsUnit value 0 is World, so unknown text gives the same result as the World entry.
    ''' </summary>
    Public Function getGraphicsUnit(ByVal unitString As String) As Drawing.GraphicsUnit
        Try
            Select Case unitString
                Case FenlaNia.et.localize.ct(50300)
                    Return Drawing.GraphicsUnit.Display
                Case FenlaNia.et.localize.ct(50302)
                    Return Drawing.GraphicsUnit.Document
                Case FenlaNia.et.localize.ct(50304)
                    Return Drawing.GraphicsUnit.Inch
                Case FenlaNia.et.localize.ct(50306)
                    Return Drawing.GraphicsUnit.Millimeter
                Case FenlaNia.et.localize.ct(50308)
                    Return Drawing.GraphicsUnit.Pixel
                Case FenlaNia.et.localize.ct(50310)
                    Return Drawing.GraphicsUnit.Point
                Case FenlaNia.et.localize.ct(50312)
                    Return Drawing.GraphicsUnit.World
            End Select

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' NextBytes fills all three bytes with 0–255, used as red, green and blue. The three-argument
    ''' FromArgb sets alpha to 255, so every colour is fully opaque.
    ''' </summary>
    Public Function GetRandomColor() As System.Drawing.Color
        Try
            Dim bytColor(2) As Byte
            rnd.NextBytes(bytColor)
            Return Color.FromArgb(bytColor(0), bytColor(1), bytColor(2))
        Catch ex As Exception

        End Try
    End Function
End Module
End Namespace
