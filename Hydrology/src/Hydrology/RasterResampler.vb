Imports DormeRia

Namespace Hydrology
Module RasterResampler


    ''' <summary>
    ''' Resamples by nearest cell: each output cell whose center lies inside the shared extent takes
    ''' the value of the input cell that center falls in. Returns False when the extents do not
    ''' overlap, when no output cell center lies inside the overlap, or on any exception.
    ''' </summary>
    Public Function ETR_ResampleRaster(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, _
                                ByVal resampleMethod As String, ByRef frmProg As frmRun) As Boolean

        'Resamples the input grid into the output grid over the intersection of the two
        Dim bOK As Boolean
        Dim j As Integer
        Dim progVal As Integer
        Dim iCol As Integer, iRow As Integer
        Dim oCell As Integer, iCell As Integer
        Dim outGridArray(0) As Single
        Dim inGridArray(0) As Single
        Dim iStart As Integer
        Dim oStart As Integer
        Dim progStart As Integer = 1
        Dim progScale As Integer = 0

        Try

            If Not (IsNothing(frmProg)) Then
                Call ETR_GetProgInfo(100, progVal, progStart)
                frmProg.initStep("Resample", "Output", 0, progVal, progStart)
                frmProg.Show()
                Application.DoEvents()
            End If

            'in and outrasters can be different sizes and extensions..just build in and out
            'Arrays that are the size of the intersection between the two
            'Then use the get/set value functions to read data in and out of the two arrays

            Dim inExtent As clsExtent = inRaster.getExtent
            Dim outExtent As clsExtent = outRaster.getExtent

            Dim intersection As clsExtent = outExtent.intersect(inExtent)

            If intersection Is Nothing Then
                Return False
            End If

            'These offset to the point just below (after) the start of the output extent
            'intersection minimum (so we start the loop with the point inside the intersection extent).
            Dim xOffset As Integer = Math.Floor((intersection.xMin - outRaster.xMin) / outRaster.cellSize)
            ' xOffset counts whole output cells from the output left edge; it moves right by one
            ' when that column's center falls left of the overlap, so only centers inside it are
            ' written.
            Dim xStart As Double = outRaster.xMin + xOffset * outRaster.cellSize + (0.5 * outRaster.cellSize)
            If xStart < intersection.xMin Then
                xOffset = xOffset + 1
            End If
            Dim xMin As Double
            Dim endx As Integer = CInt(Math.Floor((intersection.xMax - outRaster.xMin) / outRaster.cellSize))
            xMin = outRaster.xMin + endx * outRaster.cellSize + (0.5 * outRaster.cellSize)
            If xMin > intersection.xMax Then
                endx = endx - 1
            End If
            Dim yStart As Double
            ' Rows count downward from yMax, so the start row comes from the top edge of the
            ' overlap and moves down one when its center lies above that edge.
            Dim starty As Integer = Math.Floor((outRaster.yMax - intersection.yMax) / outRaster.cellSize)
            yStart = outRaster.yMax - starty * outRaster.cellSize - (0.5 * outRaster.cellSize)
            If yStart > intersection.yMax Then
                starty = starty + 1
            End If
            Dim yMin As Double
            Dim endy As Integer = CInt(Math.Floor((outRaster.yMax - intersection.yMin) / outRaster.cellSize))
            yMin = outRaster.yMax - endy * outRaster.cellSize - (0.5 * outRaster.cellSize)
            If yMin < intersection.yMin Then
                endy = endy - 1
            End If

            Dim numCols As Integer = endx - xOffset + 1
            Dim numRows As Integer = endy - starty + 1
            If (numCols < 1) Or (numRows < 1) Then
                Return False
            End If

            'The intersection needs to be broken up into strips so that we do not read in the entire
            'Intersection if it is a large grid.
            Dim stripHeight As Integer = 4194304 \ numCols
            ' Each strip holds about 4194304 output cells; for 2000 columns, stripHeight is 2097
            ' rows.
            Dim numStrips As Integer = (numRows - 1) \ stripHeight
            Dim stripCtr As Long = 0
            ' numStrips counts the strips before the last one, so the loop makes one more pass for
            ' the remaining rows.
            For z = 0 To numStrips

                If Not (IsNothing(frmProg)) Then
                    ' With a single pass there is no ratio to show, so progress is fixed at 50
                    ' percent.
                    If (numStrips) = 0 Then
                        j = 50
                    Else
                        j = ((stripCtr * 100) \ numStrips)
                    End If
                    ' Progress is redrawn only in steps of progStart percent, rounded down to a
                    ' multiple of it.
                    If (j - progScale >= progStart) Then
                        progScale = (j \ progStart) * progStart
                        frmProg.updateProgress("", progScale.ToString() & " percent complete", progScale)
                    End If
                End If

                Dim cVal As Integer = xOffset
                Dim cNum As Integer = numCols

                Dim rVal As Integer = starty + z * stripHeight
                Dim rNum As Integer = stripHeight
                If rVal + rNum > endy Then rNum = endy - rVal + 1

                ' These are what we need to read in from the grid
                xStart = outRaster.xMin + xOffset * outRaster.cellSize + (0.5 * outRaster.cellSize)
                yStart = outRaster.yMax - rVal * outRaster.cellSize - (0.5 * outRaster.cellSize)
                xMin = outRaster.xMin + endx * outRaster.cellSize + (0.5 * outRaster.cellSize)
                yMin = outRaster.yMax - (rVal + rNum) * outRaster.cellSize + (0.5 * outRaster.cellSize)

                ' Input block bounds come from the first and last output cell centers, so the
                ' block holds every input cell those centers land in.
                Dim iColStart As Integer = Math.Floor((xStart - inRaster.xMin) / inRaster.cellSize)
                Dim iRowStart As Integer = Math.Floor((inRaster.yMax - yStart) / inRaster.cellSize)
                Dim iColEnd As Integer = Math.Floor((xMin - inRaster.xMin) / inRaster.cellSize)
                Dim iRowEnd As Integer = Math.Floor((inRaster.yMax - yMin) / inRaster.cellSize)

                Dim iCols As Integer = iColEnd - iColStart + 1
                Dim iRows As Integer = iRowEnd - iRowStart + 1

                ReDim outGridArray(cNum * rNum - 1)
                ReDim inGridArray(iCols * iRows - 1)

                bOK = outRaster.readBlock(cVal, rVal, cNum, rNum, outGridArray)
                bOK = inRaster.readBlock(iColStart, iRowStart, iCols, iRows, inGridArray)
                If Not (bOK) Then Exit For

                'set the values of the output grid from the input grid
                Dim kernelRows As Double = outRaster.cellSize / inRaster.cellSize
                'Get a multiplier to find the corresponding row and col in the input grid
                Dim colFp, rowFp, colPos As Double
                'Get the fractional start point of the center of the upper left r,c of the small raster
                'in the intput raster grid
                colFp = ((xStart - inRaster.xMin) / inRaster.cellSize) - CDbl(iColStart)
                ' colFp and rowFp place the first output center in input cells from the block's
                ' upper-left corner; flooring them picks the input cell.
                rowFp = ((inRaster.yMax - yStart) / inRaster.cellSize) - CDbl(iRowStart)

                For iRow = 0 To rNum - 1
                    iCell = CInt(Math.Floor(rowFp))
                    colPos = colFp
                    For iCol = 0 To cNum - 1
                        oCell = CInt(Math.Floor(colPos))
                        iStart = (iCell * iCols) + oCell
                        oStart = (iRow * cNum) + iCol
                        outGridArray(oStart) = inGridArray(iStart)
                        colPos = colPos + kernelRows
                    Next
                    rowFp = rowFp + kernelRows
                Next

                bOK = outRaster.writeBlock(cVal, rVal, cNum, rNum, outGridArray)
                ' A failed write stops the loop, and bOK then carries False to the caller.
                If Not (bOK) Then Exit For

                stripCtr = stripCtr + 1
            Next z

            ' Stats are computed over the whole output once, after the last strip, even when a
            ' write failed.
            outRaster.ComputeStats()
            Return bOK
        Catch Err As Exception
            Return False
        End Try

    End Function

End Module
End Namespace
