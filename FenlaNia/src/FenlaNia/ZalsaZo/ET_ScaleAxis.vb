' Draws the scales of a chart's horizontal and vertical axes onto a Graphics surface. Axis holds
' the shared settings; AxisX and AxisY each turn the pane's pixel offset and scale into the
' visible data range, pick a step of 1, 2, 5 or 10 times a power of ten in CalculateScale, then
' walk upward from baseValue drawing labelled major ticks, minor ticks and grid lines. Draw sets
' minValue and maxValue before calling CalculateScale, because the step, decimals and start value
' come from that range. Every method swallows its exceptions, so a missing font or tick style ends
' the drawing early without an error.
Imports FenlaNia

Namespace FenlaNia.ZalsaZo
    Public Class Axis
#Region "properties"
        Public Property minValue As Single
        Public Property maxValue As Single
        ''' <summary>
        ''' Data value of the first tick candidate, placed below minValue so the loop cannot skip
        ''' the first visible tick.
        ''' </summary>
        Public Property baseValue As Single
        Public Property axisFont As Font
        Public Property tColor As System.Drawing.Color
        Public Property decimals As Integer
        Public Property numLabels As Integer
        Public Property majorScale As Single
        ''' <summary>
        ''' Steps per major interval: every minorScale-th step is major, so 1 draws only labelled
        ''' ticks; it also divides majorScale, so it must not be 0.
        ''' </summary>
        Public Property minorScale As Integer
        Public Property majorTick As BaseLine
        Public Property majorTickLength As Integer
        Public Property minorTick As BaseLine
        Public Property minorTickLength As Integer
        Public Property majorGrid As BaseLine
        Public Property minorGrid As BaseLine

#End Region

        Public Sub New()

        End Sub
    End Class

    Public Class AxisX

        Inherits Axis

#Region "functions"

        Public Sub CalculateScale(ByVal g As Graphics, ByVal maxValue As Single, ByVal paneWidth As Single)
            Try
                ' establish a label width
                Dim format As String = "N" + decimals.ToString()
                ' The label width is estimated from the parameter maxValue, the pane's largest x,
                ' using the decimals left by the previous call; the range below uses the property
                ' Me.maxValue instead.
                Dim test As String = maxValue.ToString(format)
                Dim size As SizeF = g.MeasureString(test, axisFont)
                ' Integer division by the label width: for example, 400 pixels and 40-pixel labels
                ' give 10, halved to 5, and a very narrow pane is held at 1 label.
                numLabels = paneWidth \ size.Width
                numLabels \= 2 ' double the width for readability
                If numLabels < 1 Then numLabels = 1

                ' get an approximate scale value
                Dim scale As Double = (Me.maxValue - minValue) / numLabels

                ' reduce it to the form 1.xxx, 2.xxx, 5.xxx, 10.xxx
                Dim order As Double = Math.Floor(Math.Log10(Math.Abs(scale)))
                ' Order and power express the rough step as coeff times a power of ten, with coeff
                ' from 1 up to 10.
                Dim power As Double = Math.Pow(10, order)
                Dim coeff As Double = scale / power

                ' Rounds coeff up to the next of 2, 5 or 10, leaving exactly 1 unchanged: a range
                ' of 0 to 37 over 5 labels gives 7.4, which becomes 10.
                If coeff > 5.0 Then
                    coeff = 10.0
                ElseIf coeff > 2.0 Then
                    coeff = 5.0
                ElseIf coeff > 1.0 Then
                    coeff = 2.0
                End If

                majorScale = coeff * power

                ' calculate the order of magintude of the scalling factor 
                order = Math.Floor(Math.Log10(majorScale))
                ' Decimals follow the step's magnitude: a step of 0.05 has a floored log10 of -2,
                ' giving 2 decimals, and steps of 1 or more give none.
                If order < 0.0 Then
                    ' set decimals accordingly
                    decimals = Math.Abs(CInt(order))
                Else
                    ' no decimals
                    decimals = 0
                End If

                ' calculate the base from which we start.
                Dim num As Integer = CInt(minValue / majorScale) - 1
                ' CInt rounds to the nearest whole step and one step is subtracted, so the base
                ' lies below minValue: minValue 0.123 with step 0.05 gives 2.46, rounded to 2,
                ' minus 1, so the base is 0.05.
                baseValue = majorScale * num
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Draws the x scale along pane.pxBottom: major ticks with centred labels beneath, minor
        ''' ticks between them, and optional vertical grid lines up the pane's height.
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics, ByRef pane As chartDetails)
            Try
                ' set the min/max values
                minValue = -pane.offsetX / pane.scaleX
                ' Pixels to data: the pane's left edge maps to -offsetX/scaleX and its right edge
                ' to (paneWidth - offsetX)/scaleX.
                maxValue = (pane.paneWidth - pane.offsetX) / pane.scaleX

                ' Called only after the range is set, since the step, decimals and baseValue are
                ' derived from minValue and maxValue.
                CalculateScale(g, pane.xMax, pane.paneWidth)

                ' draw the scale
                Dim format As String = "N" + decimals.ToString()
                ' Walking starts at baseValue, below the visible range; values under minValue are
                ' stepped over without drawing.
                Dim current As Single = baseValue, step1 As Single = 0.0
                Dim k As Integer = 0
                Dim pos As Single
                Dim textBrush As Brush
                Dim size As SizeF
                While current <= maxValue
                    If current >= minValue And current <= maxValue Then
                        ' Data to pixels, the inverse of the range mapping above: current equal to
                        ' minValue lands on pane.pxLeft.
                        pos = pane.pxLeft + pane.offsetX + (current * pane.scaleX)
                        ' k counts steps since the last major tick; 0 marks a major tick, the only
                        ' kind that gets a label.
                        If k = 0 Then
                            textBrush = New SolidBrush(tColor)
                            size = g.MeasureString(current.ToString(format), axisFont)
                            If majorTick.visible Then
                                Using pPen As Pen = majorTick.GetPen
                                    g.DrawLine(pPen, pos, pane.pxBottom, pos, pane.pxBottom + majorTickLength)
                                End Using
                            End If
                            If majorGrid.visible Then
                                ' The strict comparison leaves out grid lines at the exact ends of
                                ' the range.
                                If current > minValue And current < maxValue Then
                                    Using pPen As Pen = majorGrid.GetPen
                                        g.DrawLine(pPen, pos, pane.pxBottom, pos, pane.pxBottom - pane.paneHeight)
                                    End Using
                                End If
                            End If
                            ' The label is centred horizontally on the tick and starts just below
                            ' the tick's end.
                            g.DrawString(current.ToString(format), axisFont, textBrush, pos - size.Width / 2, pane.pxBottom + majorTickLength)
                            textBrush.Dispose()
                        Else
                            If minorTick.visible Then
                                Using pPen As Pen = minorTick.GetPen
                                    g.DrawLine(pPen, pos, pane.pxBottom, pos, pane.pxBottom + minorTickLength)
                                End Using
                            End If
                            If minorGrid.visible Then
                                If current > minValue And current < maxValue Then
                                    Using pPen As Pen = minorGrid.GetPen
                                        g.DrawLine(pPen, pos, pane.pxBottom, pos, pane.pxBottom - pane.paneHeight)
                                    End Using
                                End If
                            End If
                        End If
                    End If
                    k += 1
                    If k = minorScale Then
                        k = 0
                    End If
                    ' Each step is a fraction of the major interval: majorScale 10 with minorScale
                    ' 5 walks in steps of 2, labelling every fifth.
                    step1 = majorScale / minorScale
                    current += step1
                End While
            Catch ex As Exception
            End Try
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Vertical counterpart of AxisX, with the same step rounding but data values growing upward on
    ''' screen.
    ''' </summary>
    Public Class AxisY
        Inherits Axis

#Region "functions"
        Public Sub CalculateScale(ByVal g As Graphics, ByVal maxValue As Single)
            Try
                ' The label count is not measured here; it comes from numLabels as already set on
                ' this object.
                Dim scale As Double = (Me.maxValue - minValue) / numLabels

                ' reduce it to the form 1.xxx, 2.xxx, 5.xxx, 10.xxx
                Dim order As Double = Math.Floor(Math.Log10(Math.Abs(scale)))
                Dim power As Double = Math.Pow(10, order)
                Dim coeff As Double = scale / power

                If coeff > 5.0 Then
                    coeff = 10.0
                ElseIf coeff > 2.0 Then
                    coeff = 5.0
                ElseIf coeff > 1.0 Then
                    coeff = 2.0
                End If

                majorScale = coeff * power

                ' calculate the order of magintude of the scalling factor 
                order = Math.Floor(Math.Log10(majorScale))
                If order < 0.0 Then
                    ' set decimals accordingly
                    decimals = Math.Abs(CInt(order))
                Else
                    ' no decimals
                    decimals = 0
                End If

                ' calculate the base from which we start.
                Dim num As Integer = CInt(minValue / majorScale) - 1
                baseValue = majorScale * num
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Draws the y scale along pane.pxLeft: ticks extend to the left, labels sit left of them,
        ''' and grid lines run across the pane's width.
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics, ByRef pane As chartDetails)
            Try
                ' set the min/max values
                minValue = pane.offsetY / pane.scaleY
                ' The bottom edge maps to offsetY/scaleY and the top edge to (offsetY +
                ' paneHeight)/scaleY.
                maxValue = (pane.offsetY + pane.paneHeight) / pane.scaleY

                CalculateScale(g, pane.yMax)

                ' draw the scale
                Dim format As String = "N" + decimals.ToString()
                Dim textBrush As Brush
                Dim current As Single = baseValue, step1 As Single = 0.0
                Dim k As Integer = 0
                Dim pos As Single
                Dim size As SizeF
                While current <= maxValue
                    If current >= minValue And current <= maxValue Then
                        ' Screen y grows downward, so the data value is subtracted: current equal
                        ' to minValue lands on pane.pxBottom.
                        pos = pane.pxBottom + pane.offsetY - (current * pane.scaleY)
                        If k = 0 Then
                            textBrush = New SolidBrush(tColor)
                            size = g.MeasureString(current.ToString(format), axisFont)
                            If majorTick.visible Then
                                Using pPen As Pen = majorTick.GetPen
                                    g.DrawLine(pPen, pane.pxLeft, pos, pane.pxLeft - majorTickLength, pos)
                                End Using
                            End If
                            If majorGrid.visible Then
                                If current > minValue And current < maxValue Then
                                    Using pPen As Pen = majorGrid.GetPen
                                        g.DrawLine(pPen, pane.pxLeft, pos, pane.pxLeft + pane.paneWidth, pos)
                                    End Using
                                End If
                            End If
                            ' The label's right end meets the tick's end and its vertical middle
                            ' is level with the tick.
                            g.DrawString(current.ToString(format), axisFont, textBrush, pane.pxLeft - majorTickLength - size.Width, pos - size.Height / 2)
                            textBrush.Dispose()
                        Else
                            If minorTick.visible Then
                                Using pPen As Pen = minorTick.GetPen
                                    g.DrawLine(pPen, pane.pxLeft, pos, pane.pxLeft - minorTickLength, pos)
                                End Using
                            End If
                            If minorGrid.visible Then
                                If current > minValue And current < maxValue Then
                                    Using pPen As Pen = minorGrid.GetPen
                                        g.DrawLine(pPen, pane.pxLeft, pos, pane.pxLeft + pane.paneWidth, pos)
                                    End Using
                                End If
                            End If
                        End If
                    End If
                    k += 1
                    If k = minorScale Then
                        k = 0
                    End If
                    step1 = majorScale / minorScale
                    current += step1
                End While
            Catch ex As Exception
            End Try
        End Sub

#End Region

        Public Sub New()

        End Sub

    End Class
End Namespace
