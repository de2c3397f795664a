Namespace Hydrology
Partial Module RasterCellOps
    ''' <summary>
    ''' Every focal statistic shares this signature, so defStats can swap one for another at run
    ''' time.
    ''' </summary>
    Public Delegate Function ETR_FocalStats(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, _
                                    ByVal kernelList As List(Of DormeRia.clsXY), _
                                    ByVal inNodata As Double, _
                                    ByVal outNoData As Double) As Double
    ''' <summary>
    ''' This stays Nothing until defStats has matched a name.
    ''' </summary>
    Public CurrentFocalStats As ETR_FocalStats
    ''' <summary>
    ''' This returns the slope at (x,y) of a row-major block. The result is in percent by default,
    ''' or in degrees when bDegrees is set. A NoData centre and any exception both give outNoData,
    ''' so the two cannot be told apart.
    ''' </summary>
    Public Function ETR_CellSlope(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double, Optional ByVal bDegrees As Boolean = False) As Double
        Dim valueArray() As Single
        Dim valueIndex As Integer

        Dim curVal As Single

        Dim xComp, yComp As Double
        Dim dist As Double

        Dim slope As Double

        'define template row and column index constants for
        'the various row combinations
        Dim row_m(7) As Integer
        row_m(0) = 1
        row_m(1) = 1
        row_m(2) = 1
        row_m(3) = 0
        row_m(4) = -1
        row_m(5) = -1
        row_m(6) = -1
        row_m(7) = 0

        Dim col_n(7) As Integer
        col_n(0) = -1
        col_n(1) = 0
        col_n(2) = 1
        col_n(3) = 1
        col_n(4) = 1
        col_n(5) = 0
        col_n(6) = -1
        col_n(7) = -1

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim valueFlag As Double

        Try
            ReDim valueArray(8 * 1 - 1)
            ' Each side of the 3x3 window has weights 1, 2 and 1, which sum to 4, and the two
            ' sides are 2 cells apart. That gives a divisor of 8 cell sizes. Example: a cell size
            ' of 10 gives a divisor of 80.
            Dim subCellSize As Double = dCellSize * 8

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)

            If bDegrees = True Then
                valueFlag = (180 / Math.PI)
            Else
                ' Percent slope is the gradient times 100.
                valueFlag = (100 / 1)
            End If


            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'start with top-left cell and work clockwise around the array of neighbors...
                'get neighborhood of values
                For neighborLevelIndex = 0 To 7
                    curNeighborX = x + row_m(neighborLevelIndex)
                    curNeighborY = y + col_n(neighborLevelIndex)

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'otherwise, get data value and use it in the calculations
                            valueArray(neighborLevelIndex) = inData(curNeighborX + curNeighborY * blockW)
                            ' A NoData neighbour takes the centre value, so it adds no difference
                            ' instead of a jump to the NoData value. Out-of-block neighbours are
                            ' treated the same way, so edge cells use flat differences on their
                            ' missing side.
                            If valueArray(neighborLevelIndex) = CSng(inNodata) Then
                                valueArray(neighborLevelIndex) = curVal
                            End If
                        Else
                            'if index is out of bounds, then just substitue the current cell value
                            valueArray(neighborLevelIndex) = curVal
                        End If
                    Else
                        valueArray(neighborLevelIndex) = curVal
                    End If
                Next neighborLevelIndex


                'calculate the slope value...
                xComp = ((valueArray(6) + (2 * valueArray(5)) + valueArray(4)) - (valueArray(0) + (2 * valueArray(1)) + valueArray(2))) / (subCellSize)
                yComp = ((valueArray(6) + (2 * valueArray(7)) + valueArray(0)) - (valueArray(4) + (2 * valueArray(3)) + valueArray(2))) / (subCellSize)

                ' This is the gradient magnitude, so the signs of the two components do not affect
                ' it.
                dist = System.Math.Sqrt((xComp * xComp) + (yComp * yComp))

                If bDegrees = True Then
                    slope = System.Math.Atan(dist) * valueFlag
                Else
                    slope = dist * valueFlag
                End If
            Else
                slope = outNoData
            End If


            Return slope

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    ''' <summary>
    ''' This returns the aspect in degrees from the same 3x3 neighbourhood, with the same
    ''' substitution for missing neighbours.
    ''' </summary>
    Public Function ETR_CellAspect(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueArray() As Single
        Dim valueIndex As Integer

        Dim curVal As Single

        Dim xComp, yComp As Double

        Dim aspectValue As Double

        'define template row and column index constants for
        'the various row combinations
        Dim row_m(7) As Integer
        row_m(0) = 1
        row_m(1) = 1
        row_m(2) = 1
        row_m(3) = 0
        row_m(4) = -1
        row_m(5) = -1
        row_m(6) = -1
        row_m(7) = 0

        Dim col_n(7) As Integer
        col_n(0) = -1
        col_n(1) = 0
        col_n(2) = 1
        col_n(3) = 1
        col_n(4) = 1
        col_n(5) = 0
        col_n(6) = -1
        col_n(7) = -1

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim valueFlag As Double

        Try
            ReDim valueArray(8 * 1 - 1)
            Dim subCellSize As Double = dCellSize * 8

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)


            valueFlag = (180 / Math.PI)


            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'start with top-left cell and work clockwise around the array of neighbors...
                'get neighborhood of values
                For neighborLevelIndex = 0 To 7
                    curNeighborX = x + row_m(neighborLevelIndex)
                    curNeighborY = y + col_n(neighborLevelIndex)

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'otherwise, get data value and use it in the calculations
                            valueArray(neighborLevelIndex) = inData(curNeighborX + curNeighborY * blockW)
                            If valueArray(neighborLevelIndex) = CSng(inNodata) Then
                                valueArray(neighborLevelIndex) = curVal
                            End If
                        Else
                            'if index is out of bounds, then just substitue the current cell value
                            valueArray(neighborLevelIndex) = curVal
                        End If
                    Else
                        valueArray(neighborLevelIndex) = curVal
                    End If
                Next neighborLevelIndex


                'calculate the aspect value...
                xComp = ((valueArray(6) - valueArray(4) + (2 * (valueArray(7) - valueArray(3))) + valueArray(0) - valueArray(2))) / (subCellSize)
                yComp = ((valueArray(2) - valueArray(4) + (2 * (valueArray(1) - valueArray(5))) + valueArray(0) - valueArray(6))) / (subCellSize)

                If yComp <> 0 Then
                    ' atan gives values between -90 and 90 degrees. When yComp is positive the
                    ' result lies between 180 and 360, and when it is negative the result lies
                    ' between 0 and 180. Example: xComp 0 with yComp > 0 gives 270, and with yComp
                    ' < 0 gives 90.
                    aspectValue = 180 - System.Math.Atan(xComp / yComp) * valueFlag + 90 * (yComp / Math.Abs(yComp))
                ElseIf xComp <> 0 Then
                    ' A slope straight north or south: 180 when it rises northwards, else 0.
                    If xComp > 0 Then
                        aspectValue = 180
                    Else
                        aspectValue = 0
                    End If
                Else
                    ' The value -1 is returned for flat cells. Callers must tell it apart from a
                    ' real aspect.
                    aspectValue = -1
                End If
            Else
                aspectValue = outNoData
            End If


            Return aspectValue

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    ''' <summary>
    ''' This returns the hillshade from the slope and aspect of the 3x3 neighbourhood, lit from
    ''' azimuth dAz at altitude dAlt.
    ''' </summary>
    Public Function ETR_CellHillshade(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double, ByVal dAz As Double, ByVal dAlt As Double) As Double
        Dim valueArray() As Single
        Dim valueIndex As Integer

        Dim curVal As Single

        'define template row and column index constants for
        'the various row combinations
        Dim row_m(7) As Integer
        row_m(0) = 1
        row_m(1) = 1
        row_m(2) = 1
        row_m(3) = 0
        row_m(4) = -1
        row_m(5) = -1
        row_m(6) = -1
        row_m(7) = 0

        Dim col_n(7) As Integer
        col_n(0) = -1
        col_n(1) = 0
        col_n(2) = 1
        col_n(3) = 1
        col_n(4) = 1
        col_n(5) = 0
        col_n(6) = -1
        col_n(7) = -1

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim degToRad As Double
        Dim slopeRad, aspectRad As Double
        Dim xComp, yComp As Double
        Dim subCellSize As Double
        Dim valueFlag As Double

        Dim firstFlag, secondFlag As Double
        Dim hillshadeValue As Double

        Try
            ReDim valueArray(8 * 1 - 1)
            subCellSize = dCellSize * 8

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)

            'establish conversion factors between degrees and radians
            valueFlag = (180 / Math.PI)
            degToRad = (Math.PI / 180)

            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'start with top-left cell and work clockwise around the array of neighbors...
                'get neighborhood of values
                For neighborLevelIndex = 0 To 7
                    curNeighborX = x + row_m(neighborLevelIndex)
                    curNeighborY = y + col_n(neighborLevelIndex)

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'otherwise, get data value and use it in the calculations
                            valueArray(neighborLevelIndex) = inData(curNeighborX + curNeighborY * blockW)
                            If valueArray(neighborLevelIndex) = CSng(inNodata) Then
                                valueArray(neighborLevelIndex) = curVal
                            End If
                        Else
                            'if index is out of bounds, then just substitue the current cell value
                            valueArray(neighborLevelIndex) = curVal
                        End If
                    Else
                        valueArray(neighborLevelIndex) = curVal
                    End If
                Next neighborLevelIndex


                'calculate the slope value...
                xComp = ((valueArray(6) + (2 * valueArray(5)) + valueArray(4)) - (valueArray(0) + (2 * valueArray(1)) + valueArray(2))) / (subCellSize)
                yComp = ((valueArray(6) + (2 * valueArray(7)) + valueArray(0)) - (valueArray(4) + (2 * valueArray(3)) + valueArray(2))) / (subCellSize)

                ' The slope is taken in degrees, and the aspect is used in degrees as well.
                ' Despite their names, both are multiplied by degToRad before the trigonometric
                ' calls.
                slopeRad = System.Math.Atan((System.Math.Sqrt((xComp * xComp) + (yComp * yComp)))) * valueFlag
                ' The components passed here use the slope orientation: xComp is the column
                ' difference and yComp is the row difference.
                aspectRad = RasterFileTools.ETR_AngleRadDeg(xComp, yComp)

                firstFlag = Math.Cos(dAlt * degToRad) * Math.Sin(slopeRad * degToRad) * Math.Cos((aspectRad - dAz) * degToRad)
                secondFlag = Math.Sin(dAlt * degToRad) * Math.Cos(slopeRad * degToRad)

                ' The result is the cosine of the angle between the surface and the light, without
                ' scaling, so it lies between -1 and 1. dAz and dAlt are in degrees. Example: a
                ' flat cell gives sin(dAlt), which is about 0.707 for an altitude of 45.
                hillshadeValue = firstFlag + secondFlag
            Else
                hillshadeValue = outNoData
            End If


            Return hillshadeValue

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    ''' <summary>
    ''' This returns profile, tangential or plan curvature, chosen by sOp. NoData and out-of-block
    ''' neighbours take the centre value.
    ''' </summary>
    Public Function ETR_CellCurvature(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double, ByVal sOp As String) As Double
        Dim valueArray() As Single
        Dim valueIndex As Integer

        Dim curVal As Single

        'define template row and column index constants for
        'the various row combinations
        Dim row_m(7) As Integer
        row_m(0) = 1
        row_m(1) = 1
        row_m(2) = 1
        row_m(3) = 0
        row_m(4) = -1
        row_m(5) = -1
        row_m(6) = -1
        row_m(7) = 0

        Dim col_n(7) As Integer
        col_n(0) = -1
        col_n(1) = 0
        col_n(2) = 1
        col_n(3) = 1
        col_n(4) = 1
        col_n(5) = 0
        col_n(6) = -1
        col_n(7) = -1

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim cellSize2 As Double
        Dim subCellSize As Double
        Dim subCellSize2 As Double

        Dim zFact As Double
        Dim xxCurv, yyCurv, xyCurv As Double
        Dim xxSqr, yySqr As Double

        Dim xx As Double
        Dim yy As Double

        Dim yyPlusxxSqr As Double
        Dim yyPlusxxSqr2 As Double
        Dim subCellSizeSqr As Double

        Dim radToDeg As Double

        Try
            ReDim valueArray(8 * 1 - 1)

            ' Central differences span 2 cell sizes, and the second differences divide by the cell
            ' size squared.
            subCellSize = dCellSize * 2
            subCellSize2 = dCellSize * 4
            cellSize2 = dCellSize * 8

            subCellSizeSqr = dCellSize * dCellSize
            zFact = subCellSizeSqr * 4

            radToDeg = (180 / Math.PI)

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)

            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'start with top-left cell and work clockwise around the array of neighbors...
                'get neighborhood of values
                For neighborLevelIndex = 0 To 7
                    curNeighborX = x + row_m(neighborLevelIndex)
                    curNeighborY = y + col_n(neighborLevelIndex)

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'otherwise, get data value and use it in the calculations
                            valueArray(neighborLevelIndex) = inData(curNeighborX + curNeighborY * blockW)
                            If valueArray(neighborLevelIndex) = CSng(inNodata) Then
                                valueArray(neighborLevelIndex) = curVal
                            End If
                        Else
                            'if index is out of bounds, then just substitue the current cell value
                            valueArray(neighborLevelIndex) = curVal
                        End If
                    Else
                        valueArray(neighborLevelIndex) = curVal
                    End If
                Next neighborLevelIndex

                ' The operation name is compared in lower case. A name that matches none of the
                ' branches leaves the function value at its default of 0.
                If LCase(sOp) = "profile" Then
                    ' These are central first differences across 2 cell sizes. xx runs from x-1 to
                    ' x+1, and yy runs from y+1 to y-1.
                    xx = (valueArray(1) - valueArray(5)) / subCellSize
                    yy = (valueArray(7) - valueArray(3)) / subCellSize
                    yyPlusxxSqr = xx * xx + yy * yy

                    If (yyPlusxxSqr = 0) Then
                        'value will be infinity here so assign as 0
                        ETR_CellCurvature = 0
                    Else
                        ' This is the mean of the two opposite neighbours minus the centre,
                        ' divided by the cell size squared. Example: values 1, 0, 1 along x with a
                        ' cell size of 1 give xxCurv = 1.
                        xxCurv = ((valueArray(5) + valueArray(1)) / 2 - curVal) / subCellSizeSqr
                        yyCurv = ((valueArray(7) + valueArray(3)) / 2 - curVal) / subCellSizeSqr
                        ' The cross term is taken from the four corners, divided by 4 times the
                        ' cell size squared.
                        xyCurv = (-valueArray(6) + valueArray(0) + valueArray(4) - valueArray(2)) / (4 * subCellSizeSqr)
                        xxSqr = xx * xx
                        yySqr = yy * yy

                        ' Profile and plan results are scaled by -200 and tangential results by
                        ' +200, so their signs follow different conventions.
                        ETR_CellCurvature = -200 * (xxCurv * yySqr + yyCurv * xxSqr - xyCurv * xx * yy) / (xxSqr + yySqr)
                    End If
                Else
                    If LCase(sOp) = "tangential" Then
                        xx = (valueArray(1) - valueArray(5)) / subCellSize
                        yy = (valueArray(7) - valueArray(3)) / subCellSize
                        yyPlusxxSqr = xx * xx + yy * yy

                        If (yyPlusxxSqr = 0) Then
                            'value will be infinity here so assign as 0
                            Return 0
                        Else
                            xxCurv = ((valueArray(5) + valueArray(1)) / 2 - curVal) / subCellSizeSqr
                            yyCurv = ((valueArray(7) + valueArray(3)) / 2 - curVal) / subCellSizeSqr
                            xyCurv = (-valueArray(6) + valueArray(0) + valueArray(4) - valueArray(2)) / (4 * subCellSizeSqr)

                            ETR_CellCurvature = 200 * (xxCurv * System.Math.Pow(xx, 2) + yyCurv * System.Math.Pow(yy, 2) + xyCurv * xx * yy) / (System.Math.Pow(xx, 2) + System.Math.Pow(yy, 2))
                        End If
                    ElseIf LCase(sOp) = "plan" Then
                        xx = (valueArray(1) - valueArray(5)) / subCellSize
                        yy = (valueArray(7) - valueArray(3)) / subCellSize

                        'set default Function value, which is used on a flat cell (dx and dy both zero).
                        ETR_CellCurvature = 0
                        yyPlusxxSqr2 = xx * xx + yy * yy

                        If yyPlusxxSqr2 <> 0 Then
                            xxCurv = ((valueArray(5) + valueArray(1)) / 2 - curVal) / subCellSizeSqr
                            yyCurv = ((valueArray(7) + valueArray(3)) / 2 - curVal) / subCellSizeSqr
                            ' Plan uses only the sum of the two second differences. It returns the
                            ' default 0 on a flat cell.
                            ETR_CellCurvature = -200 * (xxCurv + yyCurv)
                        End If
                    End If
                End If
            Else
                ETR_CellCurvature = outNoData
            End If


            Return ETR_CellCurvature

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    ''' <summary>
    ''' This returns the majority value of the 3x3 window, counting only the centre and the valid
    ''' neighbours.
    ''' </summary>
    Public Function ETR_CellMajority(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double) As Single
        Dim valueIndex As Integer

        Dim curVal As Single

        'define template row and column index constants for
        'the various row combinations
        Dim row_m(8) As Integer
        ' Index 0 is the centre, and indices 1 to 8 are the neighbours.
        row_m(0) = 0
        row_m(1) = 1
        row_m(2) = 1
        row_m(3) = 1
        row_m(4) = 0
        row_m(5) = -1
        row_m(6) = -1
        row_m(7) = -1
        row_m(8) = 0

        Dim col_n(8) As Integer
        col_n(0) = 0
        col_n(1) = -1
        col_n(2) = 0
        col_n(3) = 1
        col_n(4) = 1
        col_n(5) = 1
        col_n(6) = 0
        col_n(7) = -1
        col_n(8) = -1

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim centerVal As Single

        Dim majorityValue As Single
        Dim valueCount As Integer

        Dim valueArray() As Single

        Dim validCount As Integer = 0

        Try
            ReDim valueArray(8)

            'get value of the cell
            valueIndex = x + y * blockW
            centerVal = inData(valueIndex)
            If centerVal = CSng(inNodata) Then
                Return outNoData
            Else
                'if a neighbor is outside grid bounds or NoData, then it is not used
                valueArray(0) = centerVal

                ' The centre is always valid here, so validCount starts at 1.
                validCount = validCount + 1

                'get neighborhood of values
                For neighborLevelIndex = 1 To 8
                    curNeighborX = x + row_m(neighborLevelIndex)
                    curNeighborY = y + col_n(neighborLevelIndex)

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'otherwise, get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)

                            If curVal <> CSng(inNodata) Then
                                valueArray(neighborLevelIndex) = curVal
                                validCount = validCount + 1
                            Else
                                ' Out-of-block and NoData neighbours get this marker instead of a
                                ' value. After Array.Sort the markers come after every valid value
                                ' that is below the marker, so the first validCount entries are
                                ' the ones the run count reads.
                                valueArray(neighborLevelIndex) = 2147483647
                            End If
                        Else
                            'if index is out of bounds, then just mark as such
                            valueArray(neighborLevelIndex) = 2147483647
                        End If
                    Else
                        valueArray(neighborLevelIndex) = 2147483647
                    End If
                Next neighborLevelIndex

                'if the block contained no valid values, then spit NoData
                If validCount = 0 Then
                    Return outNoData
                Else
                    'now, search the neighborhood for the majority value

                    Array.Sort(valueArray)

                    Dim maxValue As Single = 0

                    valueCount = 1
                    majorityValue = valueArray(0)

                    For neighborLevelIndex = 1 To validCount - 1
                        If valueArray(neighborLevelIndex) = valueArray(neighborLevelIndex - 1) Then
                            valueCount = valueCount + 1

                            ' A run is compared only when it ends. This lets a run that reaches
                            ' the last valid entry be compared inside the loop. A single value in
                            ' the last valid entry is never compared, which has no effect, because
                            ' only counts above 1 can be returned.
                            If neighborLevelIndex <> validCount - 1 Then
                                Continue For
                            End If

                            If valueCount > maxValue Then
                                maxValue = valueCount
                                majorityValue = valueArray(neighborLevelIndex - 1)
                            End If
                        Else
                            If valueCount > maxValue Then
                                maxValue = valueCount
                                majorityValue = valueArray(neighborLevelIndex - 1)
                            End If

                            valueCount = 1
                        End If
                    Next neighborLevelIndex

                    ' These rules set the result. If the longest run is longer than half the valid
                    ' cells (integer division), that value is returned. If the longest run has 2
                    ' or more cells but not more than half, the centre value is kept. Otherwise
                    ' the result is outNoData. Example: valid sorted values 2,2,3,3,3,3,3,5,7 give
                    ' validCount 9 and a half of 4, so the run of five 3s wins and 3 is returned.
                    If maxValue > 1 Then
                        If maxValue > (validCount \ 2) Then
                            Return majorityValue
                        Else
                            Return centerVal
                        End If
                    Else
                        Return outNoData
                    End If
                End If
            End If

        Catch ex As Exception
            Return outNoData
        End Try

    End Function

    ''' <summary>
    ''' This returns a distance-weighted 3x3 mean. Missing neighbours are left out, not replaced.
    ''' </summary>
    Public Function ETR_CellSmooth3(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueIndex As Integer

        Dim curVal As Single

        'define template row and column index constants for
        'the various row combinations
        Dim row_m(7) As Integer
        row_m(0) = 1
        row_m(1) = 1
        row_m(2) = 1
        row_m(3) = 0
        row_m(4) = -1
        row_m(5) = -1
        row_m(6) = -1
        row_m(7) = 0

        Dim col_n(7) As Integer
        col_n(0) = -1
        col_n(1) = 0
        col_n(2) = 1
        col_n(3) = 1
        col_n(4) = 1
        col_n(5) = 0
        col_n(6) = -1
        col_n(7) = -1

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim tCellVal As Single

        Dim valueArray() As Single
        Dim valueMulArray() As Single

        Dim listsum As Double
        Dim listnum As Double

        Dim diagDist As Double
        Dim lineDist As Double

        Try
            ReDim valueArray(8 * 1 - 1)
            ReDim valueMulArray(8 * 1 - 1)

            diagDist = (4 / System.Math.Sqrt(2))
            lineDist = dCellSize * 8

            'get value of the cell
            valueIndex = x + y * blockW
            tCellVal = inData(valueIndex)

            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If tCellVal <> CSng(inNodata) Then

                'start with top-left cell and work clockwise around the array of neighbors...
                'get neighborhood of values
                For neighborLevelIndex = 0 To 7
                    curNeighborX = x + row_m(neighborLevelIndex)
                    curNeighborY = y + col_n(neighborLevelIndex)

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'otherwise, get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)

                            If curVal = CSng(inNodata) Then
                                valueArray(neighborLevelIndex) = 0
                                valueMulArray(neighborLevelIndex) = 0
                            Else
                                valueArray(neighborLevelIndex) = curVal
                                valueMulArray(neighborLevelIndex) = 1
                            End If
                        Else
                            'if index is out of bounds, then the neighbor is not used
                            valueArray(neighborLevelIndex) = 0
                            valueMulArray(neighborLevelIndex) = 0
                        End If
                    Else
                        valueArray(neighborLevelIndex) = 0
                        valueMulArray(neighborLevelIndex) = 0
                    End If
                Next neighborLevelIndex


                ' The weights are 4/sqrt(2), about 2.83, for diagonals, 4 for edge neighbours and
                ' 6 for the centre. A missing neighbour has both weight and value set to 0, so it
                ' drops out of the sum and the divisor alike. The centre always adds 6, so listnum
                ' is at least 6. Example: nine cells all equal to 10 give 10 * 33.31 / 33.31 = 10.
                listnum = ((valueMulArray(0) + valueMulArray(2) + valueMulArray(4) + valueMulArray(6)) * diagDist) + ((valueMulArray(1) + valueMulArray(3) + valueMulArray(5) + valueMulArray(7)) * 4) + 6
                listsum = ((valueArray(0) + valueArray(2) + valueArray(4) + valueArray(6)) * diagDist) + ((valueArray(1) + valueArray(3) + valueArray(5) + valueArray(7)) * 4) + (tCellVal * 6)
                If listnum = 0 Then
                    Return outNoData
                Else
                    Return listsum / listnum
                End If
            Else
                Return outNoData
            End If

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    ''' <summary>
    ''' This returns a 5x5 weighted mean. Missing neighbours are left out, not replaced.
    ''' </summary>
    Public Function ETR_CellSmooth5(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueIndex As Integer

        Dim curVal As Single

        'define template row and column index constants for
        'the various row combinations
        Dim row_m(23) As Integer
        ' The 24 entries cover the 5x5 window row by row. Entries 10 to 13 skip offset (0,0),
        ' because the centre is added before the loop.
        row_m(0) = -2
        row_m(1) = -1
        row_m(2) = 0
        row_m(3) = 1
        row_m(4) = 2
        row_m(5) = -2
        row_m(6) = -1
        row_m(7) = 0
        row_m(8) = 1
        row_m(9) = 2
        row_m(10) = -2
        row_m(11) = -1
        row_m(12) = 1
        row_m(13) = 2
        row_m(14) = -2
        row_m(15) = -1
        row_m(16) = 0
        row_m(17) = 1
        row_m(18) = 2
        row_m(19) = -2
        row_m(20) = -1
        row_m(21) = 0
        row_m(22) = 1
        row_m(23) = 2

        Dim col_n(23) As Integer
        col_n(0) = -2
        col_n(1) = -2
        col_n(2) = -2
        col_n(3) = -2
        col_n(4) = -2
        col_n(5) = -1
        col_n(6) = -1
        col_n(7) = -1
        col_n(8) = -1
        col_n(9) = -1
        col_n(10) = 0
        col_n(11) = 0
        col_n(12) = 0
        col_n(13) = 0
        col_n(14) = 1
        col_n(15) = 1
        col_n(16) = 1
        col_n(17) = 1
        col_n(18) = 1
        col_n(19) = 2
        col_n(20) = 2
        col_n(21) = 2
        col_n(22) = 2
        col_n(23) = 2

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim tCellVal As Single

        Dim valueArray() As Single

        Dim multiplier(23) As Integer

        Dim sum As Double
        Dim num As Double

        Dim diagDist As Double
        Dim lineDist As Double

        Try
            ' These are the 5x5 weights with the centre left out. The centre adds 41 separately,
            ' and the full total is 273. The array is local and refilled on every call, so zeroing
            ' an entry for a missing neighbour affects only this call.
            multiplier(0) = 1
            multiplier(1) = 4
            multiplier(2) = 7
            multiplier(3) = 4
            multiplier(4) = 1
            multiplier(5) = 4
            multiplier(6) = 16
            multiplier(7) = 26
            multiplier(8) = 16
            multiplier(9) = 4
            multiplier(10) = 7
            multiplier(11) = 26
            multiplier(12) = 26
            multiplier(13) = 7
            multiplier(14) = 4
            multiplier(15) = 16
            multiplier(16) = 26
            multiplier(17) = 16
            multiplier(18) = 4
            multiplier(19) = 1
            multiplier(20) = 4
            multiplier(21) = 7
            multiplier(22) = 4
            multiplier(23) = 1

            ReDim valueArray(24 * 1 - 1)

            diagDist = (4 / Math.Sqrt(2))
            lineDist = dCellSize * 8
            sum = 0
            num = 0

            'get value of the cell
            valueIndex = x + y * blockW
            tCellVal = inData(valueIndex)

            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If tCellVal <> CSng(inNodata) Then

                sum = sum + (tCellVal * 41)
                num = num + 41

                'get neighborhood of values
                For neighborLevelIndex = 0 To 23
                    curNeighborX = x + row_m(neighborLevelIndex)
                    curNeighborY = y + col_n(neighborLevelIndex)

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'otherwise, get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)

                            If curVal = CSng(inNodata) Then
                                valueArray(neighborLevelIndex) = 0
                                multiplier(neighborLevelIndex) = 0
                            Else
                                valueArray(neighborLevelIndex) = curVal
                                sum = sum + (curVal * multiplier(neighborLevelIndex))
                                num = num + multiplier(neighborLevelIndex)
                            End If
                        Else
                            'if index is out of bounds, then the neighbor is not used
                            valueArray(neighborLevelIndex) = 0
                            multiplier(neighborLevelIndex) = 0
                        End If
                    Else
                        valueArray(neighborLevelIndex) = 0
                        multiplier(neighborLevelIndex) = 0
                    End If
                Next neighborLevelIndex

                ' num always includes the centre weight of 41, so it is never zero here. Example:
                ' every cell equal to 5 gives 5 * 273 / 273 = 5.
                Return sum / num
            Else
                Return outNoData
            End If

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    ''' <summary>
    ''' This collects the valid values at the kernelList offsets around (x,y) and summarises them.
    ''' The centre value is stored as zVal but is included in the statistics only if the kernel has
    ''' offset (0,0). Nothing is returned for a NoData centre or any failure.
    ''' </summary>
    Public Function ETR_PointStats(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, _
                               ByVal kernelList As List(Of DormeRia.clsXY), _
                               ByVal inNodata As Double, _
                               ByVal bAddition As Boolean) As DormeRia.clsStats
        Dim valueArrayListFloat As New List(Of Single)

        Dim curNeighborVal As Single
        Dim valueIndex As Integer

        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim zVal As Single
        Dim dMajor, dMinor As Double
        Dim iVar As Integer
        Dim bSucc As Boolean
        Try
            'get value of the cell
            valueIndex = x + y * blockW
            curNeighborVal = inData(valueIndex)

            If curNeighborVal <> CSng(inNodata) Then
                zVal = curNeighborVal
                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curNeighborVal = inData(curNeighborX + curNeighborY * blockW)

                            If curNeighborVal <> CSng(inNodata) Then
                                valueArrayListFloat.Add(curNeighborVal)
                            End If
                        End If
                    End If
                Next neighborLevelIndex

                ' ETR_GetStats returns Nothing for an empty list. The next line then throws, so a
                ' cell whose neighbourhood holds no valid values also returns Nothing.
                Dim curStats As DormeRia.clsStats = ETR_GetStats(valueArrayListFloat)
                curStats.zVal = zVal

                If bAddition = True Then
                    bSucc = ETR_GetMinMajVar(valueArrayListFloat, dMajor, dMinor, iVar)
                    If bSucc = True Then
                        ' CInt rounds to the nearest integer, and halves go to the even one, so
                        ' 2.5 becomes 2 and 3.5 becomes 4.
                        curStats.major = CInt(dMajor)
                        curStats.minor = CInt(dMinor)
                        curStats.variety = iVar
                    End If
                End If


                Return curStats
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' This summarises the cells of one polygon zone inside a block that is already in memory. Each
    ''' line range gives a row and an inclusive column span relative to the block. A span outside
    ''' the block throws, and the zone then returns Nothing, as does a zone with no valid cells.
    ''' </summary>
    Public Function ETR_ZonalStats(ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, _
                               ByVal polyRange As DormeRia.clsPolyRange, _
                               ByVal inNodata As Double, _
                               ByVal bAddition As Boolean) As DormeRia.clsStats
        Dim valueArray As New List(Of Single)
        Dim valueIndex As Integer

        Dim curNeighborVal As Single

        Dim j, lineRange1, lineRange2, index_y As Integer
        Dim dMajor, dMinor As Double
        Dim iVar As Integer
        Dim bSucc As Boolean

        Try
            Dim lineRanges As List(Of DormeRia.clsRange) = polyRange.lineRanges

            ' StartX and EndX are inclusive.
            For Each curRange As DormeRia.clsRange In lineRanges
                index_y = curRange.Row
                lineRange1 = curRange.StartX
                lineRange2 = curRange.EndX

                For j = lineRange1 To lineRange2
                    'get value of the cell
                    valueIndex = j + index_y * blockW
                    curNeighborVal = inData(valueIndex)

                    If curNeighborVal <> CSng(inNodata) Then
                        valueArray.Add(curNeighborVal)
                    End If
                Next j
            Next

            Dim curStats As DormeRia.clsStats = ETR_GetStats(valueArray)

            If bAddition = True Then
                bSucc = ETR_GetMinMajVar(valueArray, dMajor, dMinor, iVar)
                If bSucc = True Then
                    curStats.major = CInt(dMajor)
                    curStats.minor = CInt(dMinor)
                    curStats.variety = iVar
                End If
            End If

            ' This forces a full garbage collection on every call, so its cost is paid once per
            ' zone.
            GC.Collect()

            Return curStats
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' This works like ETR_ZonalStats, but it reads the raster window at (xOffset, yOffset) strip
    ''' by strip instead of needing the whole block in memory.
    ''' </summary>
    Public Function ETR_ZonalStats2(ByRef inRaster As DormeRia.clsRaster, _
                               ByVal xOffset As Integer, ByVal yOffset As Integer, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, _
                               ByVal polyRange As DormeRia.clsPolyRange, _
                               ByVal inNodata As Double, _
                               ByVal bAddition As Boolean) As DormeRia.clsStats
        Dim valueArray As New List(Of Single)
        Dim valueIndex As Integer

        Dim lineRange1, lineRange2, index_y As Integer
        Dim dMajor, dMinor As Double
        Dim iVar As Integer
        Dim bSucc As Boolean
        Dim lineBuff() As Single = New Single(0) {}
        Dim bReady As Boolean

        Dim x, y As Integer
        Dim blockHUse, nInc, i, j As Integer
        Dim curNeighborVal As Single


        Try
            Dim lineRanges As List(Of DormeRia.clsRange) = polyRange.lineRanges

            ' Here x is the number of rows read per strip, not a column. The strip height is
            ' 4194304 \ (blockW * 2), and it is never less than 1. Example: blockW 1024 gives 2048
            ' rows per strip.
            x = 4194304 \ (blockW * 2)
            If x = 0 Then x = 1
            ' The loop runs nInc + 1 times so that the rows left after the last full strip are
            ' also read. Example: blockH 5000 with 2048-row strips gives strips starting at 0,
            ' 2048 and 4096, and the last strip is 904 rows tall.
            nInc = blockH \ x

            For i = 0 To nInc
                y = i * x
                blockHUse = x
                ' The last strip is cut short so that the read never goes past blockH.
                If y + blockHUse > blockH Then
                    blockHUse = blockH - y
                End If
                ' The buffer is resized before each read to blockW by blockHUse. If resizing
                ' fails, the whole zone returns Nothing.
                bReady = RasterFileTools.ETR_RedimSingle(lineBuff, blockW, blockHUse)
                If bReady = False Then
                    Return Nothing
                End If
                bSucc = inRaster.readBlock(xOffset, yOffset + y, blockW, blockHUse, lineBuff)

                For Each curRange As DormeRia.clsRange In lineRanges
                    index_y = curRange.Row
                    ' Row is counted from yOffset. Each strip handles only the line ranges whose
                    ' row it holds, so every range is read exactly once across all strips. Every
                    ' range is still tested in every strip.
                    If index_y >= y And index_y < y + blockHUse Then
                        lineRange1 = curRange.StartX
                        lineRange2 = curRange.EndX

                        For j = lineRange1 To lineRange2
                            'get value of the cell
                            valueIndex = j + (index_y - y) * blockW
                            curNeighborVal = lineBuff(valueIndex)

                            If curNeighborVal <> CSng(inNodata) Then
                                valueArray.Add(curNeighborVal)
                            End If
                        Next j
                    End If
                Next
            Next

            Dim curStats As DormeRia.clsStats = ETR_GetStats(valueArray)

            If bAddition = True Then
                bSucc = ETR_GetMinMajVar(valueArray, dMajor, dMinor, iVar)
                If bSucc = True Then
                    curStats.major = CInt(dMajor)
                    curStats.minor = CInt(dMinor)
                    curStats.variety = iVar
                End If
            End If

            GC.Collect()

            Return curStats
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' This selects the focal function by name, ignoring case. A name that matches no case leaves
    ''' CurrentFocalStats unchanged and still returns True.
    ''' </summary>
    Public Function defStats(ByVal sStatsType As String) As Boolean
        Try
            Select Case LCase(sStatsType)
                Case "sum"
                    CurrentFocalStats = AddressOf ETR_CellStatsSum
                Case "max"
                    CurrentFocalStats = AddressOf ETR_CellStatsMax
                Case "min"
                    CurrentFocalStats = AddressOf ETR_CellStatsMin
                Case "mean"
                    CurrentFocalStats = AddressOf ETR_CellStatsMean
                Case "median"
                    CurrentFocalStats = AddressOf ETR_CellStatsMedian
                Case "range"
                    CurrentFocalStats = AddressOf ETR_CellStatsRange
                Case "stdv"
                    CurrentFocalStats = AddressOf ETR_CellStatsStd
                Case "major"
                    CurrentFocalStats = AddressOf ETR_CellStatsMajor
                Case "minor"
                    CurrentFocalStats = AddressOf ETR_CellStatsMinor
                Case "variety"
                    CurrentFocalStats = AddressOf ETR_CellStatsVariety
            End Select
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' This returns the sum of the valid values at the kernel offsets. Values outside the block or
    ''' NoData are skipped.
    ''' </summary>
    Public Function ETR_CellStatsSum(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueIndex As Integer

        Dim curVal As Single

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        ' The sum is 0 when no neighbour is valid. The centre counts only if kernelList contains
        ' offset (0,0), and curVal is reused for neighbour values once the centre has been tested.
        Dim retVal As Double = 0
        Try

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)


            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                retVal += curVal
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                retVal = outNoData
            End If


            Return retVal

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    Public Function ETR_CellStatsMin(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueIndex As Integer

        Dim curVal As Single

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim retVal As Double
        Try
            ' This stays Double.MaxValue when no neighbour is valid.
            retVal = Double.MaxValue
            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)


            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                retVal = Math.Min(retVal, curVal)
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                retVal = outNoData
            End If


            Return retVal

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    Public Function ETR_CellStatsMax(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueIndex As Integer

        Dim curVal As Single

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim retVal As Double
        Try
            ' This stays Double.MinValue when no neighbour is valid.
            retVal = Double.MinValue
            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)


            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                retVal = Math.Max(retVal, curVal)
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                retVal = outNoData
            End If


            Return retVal

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    Public Function ETR_CellStatsMean(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueIndex As Integer

        Dim curVal As Single

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim retVal As Double = 0
        Dim cnt As Integer = 0
        Try
            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)


            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                retVal += curVal
                                cnt += 1
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                Return outNoData
            End If

            ' cnt is an Integer, but the division is in Double. With no valid neighbours the
            ' result is 0/0, which is NaN, and no exception is thrown.
            retVal /= cnt

            Return retVal

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    Public Function ETR_CellStatsRange(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueIndex As Integer

        Dim curVal As Single

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer
        Dim retVal As Double = 0
        Dim minVal, maxVal As Double
        Try
            minVal = Double.MaxValue
            maxVal = Double.MinValue

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)


            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                minVal = Math.Min(minVal, curVal)
                                maxVal = Math.Max(maxVal, curVal)
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                Return outNoData
            End If

            ' With no valid neighbours this becomes Double.MinValue - Double.MaxValue, which
            ' overflows to negative infinity.
            retVal = maxVal - minVal

            Return retVal

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    ''' <summary>
    ''' Only valid neighbour values go into the list passed to Median.
    ''' </summary>
    Public Function ETR_CellStatsMedian(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueIndex As Integer

        Dim curVal As Single

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim retVal As Double = 0
        Dim valueArrayList As New List(Of Single)

        Try

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)


            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                valueArrayList.Add(curVal)
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                Return outNoData
            End If

            retVal = ETR_GetStats(valueArrayList).dMedian

            Return retVal

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    Public Function ETR_CellStatsStd(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueIndex As Integer

        Dim curVal As Single

        'define kernel level index constants for 
        'the various row and column combinations
        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim retVal As Double = 0
        Dim valueArrayList As New List(Of Single)

        Try

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)


            'if the current value is NoData, then all outputs are also NoData 
            'and don't run the function
            If curVal <> CSng(inNodata) Then

                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                valueArrayList.Add(curVal)
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                Return outNoData
            End If

            retVal = ETR_GetStdv(valueArrayList)

            Return retVal

        Catch ex As Exception
            Return outNoData
        End Try

    End Function

    Public Function ETR_CellStatsMajor(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueArrayListFloat As New List(Of Single)

        Dim curVal As Single
        Dim valueIndex As Integer

        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim dMajor, dMinor As Double
        Dim iVar As Integer
        Dim bSucc As Boolean
        Try

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)

            If curVal <> CSng(inNodata) Then
                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                valueArrayListFloat.Add(curVal)
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                Return outNoData
            End If

            ' The success flag is not read. On an empty list, major, minor and variety all come
            ' back as 0, not outNoData.
            bSucc = ETR_GetMinMajVar(valueArrayListFloat, dMajor, dMinor, iVar)

            Return dMajor

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    Public Function ETR_CellStatsMinor(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueArrayListFloat As New List(Of Single)

        Dim curVal As Single
        Dim valueIndex As Integer

        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim dMajor, dMinor As Double
        Dim iVar As Integer
        Dim bSucc As Boolean
        Try

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)

            If curVal <> CSng(inNodata) Then
                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                valueArrayListFloat.Add(curVal)
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                Return outNoData
            End If

            bSucc = ETR_GetMinMajVar(valueArrayListFloat, dMajor, dMinor, iVar)

            Return dMinor

        Catch ex As Exception
            Return outNoData
        End Try

    End Function
    Public Function ETR_CellStatsVariety(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal kernelList As List(Of DormeRia.clsXY), ByVal inNodata As Double, ByVal outNoData As Double) As Double
        Dim valueArrayListFloat As New List(Of Single)

        Dim curVal As Single
        Dim valueIndex As Integer

        Dim neighborLevelIndex As Integer
        Dim curNeighborX, curNeighborY As Integer

        Dim dMajor, dMinor As Double
        Dim iVar As Integer
        Dim bSucc As Boolean
        Try

            'get value of the cell
            valueIndex = x + y * blockW
            curVal = inData(valueIndex)

            If curVal <> CSng(inNodata) Then
                'get neighborhood of values
                For neighborLevelIndex = 0 To kernelList.Count - 1
                    curNeighborX = x + kernelList(neighborLevelIndex).x
                    curNeighborY = y + kernelList(neighborLevelIndex).y

                    'make sure indices fit within bounds of the data
                    If curNeighborX >= 0 And curNeighborX <= (blockW - 1) Then
                        If curNeighborY >= 0 And curNeighborY <= (blockH - 1) Then
                            'get data value and use it in the calculations
                            curVal = inData(curNeighborX + curNeighborY * blockW)
                            If curVal <> CSng(inNodata) Then
                                valueArrayListFloat.Add(curVal)
                            End If
                        End If
                    End If
                Next neighborLevelIndex
            Else
                Return outNoData
            End If

            bSucc = ETR_GetMinMajVar(valueArrayListFloat, dMajor, dMinor, iVar)

            Return iVar

        Catch ex As Exception
            Return outNoData
        End Try

    End Function

    Public Function ETR_GetStdv(ByVal valueList As List(Of Single)) As Double
        Dim mean As Double
        Dim stdv As Double

        Dim sum As Double = 0
        Dim sumSqr As Double = 0

        Dim va As Single()

        Try

            va = valueList.ToArray
            For i As Integer = 0 To valueList.Count - 1
                sum = sum + valueList.Item(i)
            Next i

            mean = sum / valueList.Count

            For i As Integer = 0 To valueList.Count - 1
                sumSqr = sumSqr + ((valueList.Item(i) - mean) * (valueList.Item(i) - mean))
            Next i

            ' This is the population standard deviation. Example: 2,4,4,4,5,5,7,9 has a mean of 5
            ' and squared deviations summing to 32, giving sqrt(32/8) = 2. An empty list gives
            ' NaN, and an exception returns the default of 0 because the Catch returns nothing.
            stdv = Math.Sqrt((sumSqr / valueList.Count))

            Return stdv

        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' This returns the most frequent value, the least frequent value and the number of distinct
    ''' values. It sorts a copy, so the caller's list keeps its order.
    ''' </summary>
    Public Function ETR_GetMinMajVar(ByVal valueList As List(Of Single), ByRef dMajor As Double, ByRef dMinor As Double, ByRef iVar As Integer) As Boolean
        'http://www.ehow.com/how_6931917_calculate-mode.html
        Dim majorCount As Integer = 0
        Dim curCount As Integer
        ' It starts high so that the first finished run sets dMinor.
        Dim minorCount As Integer = 1000000000
        Dim majorValue As Double
        Dim curVal As Double
        Dim va As Single()

        Try
            va = valueList.ToArray
            Array.Sort(va)
            iVar = 0

            For i As Integer = 0 To UBound(va)
                ' Runs of equal values are counted in sorted order, and each finished run is
                ' compared with the best and worst counts so far. Ties keep the smaller value,
                ' because the comparisons are strict. Example: 1,1,2,3,3,3 gives major 3, minor 2
                ' and variety 3.
                curVal = va(i)
                If i = 0 Then
                    majorValue = curVal
                    curCount = 1
                    iVar = 1
                    Continue For
                End If

                If majorValue = curVal Then
                    curCount = curCount + 1
                Else
                    If curCount > majorCount Then
                        majorCount = curCount
                        dMajor = majorValue
                    End If
                    If curCount < minorCount Then
                        minorCount = curCount
                        dMinor = majorValue
                    End If
                    curCount = 1
                    iVar = iVar + 1
                    majorValue = curVal
                End If
            Next i

            ' The last run is never closed inside the loop, so it is compared here. On an empty
            ' list dMajor stays as passed in, dMinor becomes 0 and iVar stays 0.
            If curCount > majorCount Then
                dMajor = majorValue
            End If

            If curCount < minorCount Then
                dMinor = majorValue
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' This returns count, min, max, range, sum, mean, median and standard deviation for the list.
    ''' Sums are kept in Double.
    ''' </summary>
    Public Function ETR_GetStats(ByVal valueList As List(Of Single)) As DormeRia.clsStats
        'Values used in calculation of Standard Deviation
        Dim min As Double = Double.MaxValue
        Dim max As Double = Double.MinValue
        Dim sum As Double = 0
        Dim sumSqr As Double = 0
        Dim mean As Double
        Dim stdv As Double

        Dim va As Single()

        Dim seg As Double
        Dim med As Double
        Dim mid As Integer

        Try

            ' The sorted copy is used only for the median. Sum, min and max read the original
            ' list.
            va = valueList.ToArray
            Array.Sort(va)
            For i As Integer = 0 To valueList.Count - 1
                sum = sum + valueList.Item(i)
                min = Math.Min(min, valueList.Item(i))
                max = Math.Max(max, valueList.Item(i))
            Next i

            mean = sum / valueList.Count

            For i As Integer = 0 To valueList.Count - 1
                sumSqr = sumSqr + ((valueList.Item(i) - mean) * (valueList.Item(i) - mean))
            Next i

            ' This is the population standard deviation, because it divides by Count and not Count
            ' - 1.
            stdv = Math.Sqrt((sumSqr / valueList.Count))

            ' The median comes from the sorted copy. An even count averages the two middle values:
            ' 1,2,5,9 gives 3.5, and 1,2,5 gives 2. An empty list fails here on va(-1), so the
            ' function returns Nothing.
            seg = va.Length / 2
            mid = CInt(Math.Floor(seg))
            If va.Length Mod 2 = 0 Then
                med = (va(mid - 1) + va(mid)) / 2
            Else
                med = va(mid)
            End If

            ' The constructor arguments are in this order: count, min, max, range, sum, mean,
            ' median, standard deviation.
            Dim curStats As New DormeRia.clsStats(valueList.Count, min, max, max - min, sum, mean, med, stdv)

            Return curStats

        Catch ex As Exception
            Return Nothing
        End Try

    End Function
End Module
End Namespace
