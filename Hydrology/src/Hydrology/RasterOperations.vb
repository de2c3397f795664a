' Raster analysis routines built on GDAL bands and OGR layers: per-cell terrain and neighbourhood
' filters, band inversion and nodata conversion, point and zonal statistics written into vector
' attribute fields, cell-by-cell arithmetic, and a cut/fill volume workflow. Most grid functions
' first try to hold the whole band in memory. When RasterFileTools.ETR_RedimSingle reports False,
' they read the band in horizontal blocks of rows, with extra halo rows so neighbourhood results
' at block edges still see real neighbours. The cut/fill path chains ETR_RasterMath or
' ETR_RasterValueMath, ETR_CreateMask, ETR_DefineRegions with ETR_FloodZonesInteger,
' ETR_MergeRasters and ETR_CreateCutFillVat. Each function logs exceptions through
' ETR_WriteLogEntry and then returns False or Nothing; most also drive an optional frmRun progress
' form.
Imports DormeRia
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace Hydrology
''' <summary>
''' Module members are shared, and the only module-level state is the resampling constant, so no
''' function carries state from one call to the next.
''' </summary>
Module RasterOperations
    ''' <summary>
    ''' The resampling used when two rasters must be brought onto one grid.
    ''' </summary>
    Private Const CONST_DEFSAMP As String = "Nearest Neighbour"
#Region "Slope functions"
    '' function ETR_Slope
    '' creates a slope raster for given terrain
    ''
    Public Function ETR_Slope(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByVal bDegrees As Boolean, ByRef frmProg As frmRun) As Boolean
        ' Computes a slope value for every cell of band 0 by calling RasterCellOps.ETR_CellSlope
        ' with either the whole grid or a halo-padded block of rows, and writes the results as
        ' Single to band 0 of outRaster. bDegrees, the input nodata and the output nodata are
        ' handed to the cell function unchanged, so that function decides how nodata cells and
        ' raster edges are treated. Returns False when a read or a block write fails, or after an
        ' exception is logged.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim i As Integer
        Dim j As Integer
        Dim inData(0) As Single
        Dim iPos As Integer
        Dim dSlope As Double
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try

            ' The progress form is optional; with frmProg Nothing, every progress step below is
            ' skipped. GetProgressSteps supplies the bar maximum and the step size that throttles
            ' updates, and DoEvents lets the form paint before the long loop starts.
            If frmProg IsNot Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initBar("Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim cellSize As Double = inRaster.cellSize
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim noDataOut As Double = outRaster.bandList(0).noDataValue
            ' Tries to size both buffers for the full grid, numX times numY cells. If either
            ' attempt reports False, the in-memory path is abandoned and control moves to the
            ' block-by-block path at UseSlow.
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)

            Dim outData(0) As Single
            If bRes Then
                bRes = RasterFileTools.ETR_RedimSingle(outData, numX, numY)
            End If

            If Not bRes Then
                GoTo UseSlow
            End If

            ' Fast path: all rows of band 0 are read in one call into a row-major array, so cell
            ' (i, j) sits at index i + j * numX.
            bRes = inRaster.readBlock(0, 0, numX, numY, inData)
            If Not bRes Then
                ETR_Slope = False
                Exit Function
            End If

            Dim lastVal As Long = 0
            For j = 0 To numY - 1
                If Not frmProg Is Nothing Then
                    ' Progress is the share of rows done, e.g. 250 of 1000 rows gives 25. An
                    ' update is sent only when it has moved at least iStep since the last one, and
                    ' iProg is snapped down to a multiple of iStep: with iStep 5 and iProgress 13,
                    ' iProg becomes 10.
                    iProgress = CInt(lastVal * 100 \ numY)
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                For i = 0 To numX - 1
                    ' The cell function receives the full buffer and its dimensions, so it can
                    ' look up the neighbours of (i, j) itself.
                    dSlope = RasterCellOps.ETR_CellSlope(i, j, inData, numX, numY, cellSize, noData, noDataOut, bDegrees)
                    iPos = i + j * numX
                    outData(iPos) = CSng(dSlope)
                Next
                lastVal = lastVal + 1
            Next

            ' WriteFloatBlock stores the whole output buffer in one call; control then jumps past
            ' the block path.
            bRes = outRaster.WriteFloatBlock(outData)
            GoTo FinishUp

UseSlow:
            ' Both buffers are shrunk back to one element, so no large array from the failed
            ' sizing attempt is held while the blocks are read.
            ReDim inData(0)
            ReDim outData(0)

            'read line by line
            Dim nLinesAtTime As Integer
            Dim numTimes As Integer
            Dim rest As Integer
            Dim minJ As Integer
            Dim maxJ As Integer
            Dim blockSize As Integer
            Dim readBegin As Integer
            Dim readEnd As Integer
            Dim countRows As Integer
            Dim offSet As Integer
            Dim kk As Integer, k As Integer

            ' Rows per block are 4194304 integer-divided by the width, so a block never holds more
            ' than 4194304 cells. Example: numX 1000 gives 4194 rows; numY 10000 gives numTimes 2,
            ' and k runs 0 to 2 over rows 0-4193, 4194-8387 and 8388-9999, the last block trimmed
            ' to 1612 rows. A width above 4194304 gives zero rows per block, and the division by
            ' zero raises an exception that the Catch logs.
            nLinesAtTime = 4194304 \ numX
            numTimes = numY \ nLinesAtTime
            lastVal = 0

            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    ' With a single pass, progress cannot be a share of passes, so a fixed 50 is
                    ' shown.
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                minJ = k * nLinesAtTime
                blockSize = nLinesAtTime
                ' offSet is the halo row read above the block; the first block starts at row 0 and
                ' has none.
                If minJ = 0 Then
                    offSet = 0
                Else
                    offSet = 1
                End If
                ' rest is the halo row below the block; the block that reaches the last raster row
                ' gets none, since no row lies beyond it.
                If minJ + blockSize >= numY Then
                    blockSize = numY - minJ
                    rest = 0
                Else
                    rest = 1
                End If
                ' Example: minJ 4194 with 4194 rows and both halos gives readBegin 4193 and
                ' countRows 4196, so the cell function sees one real neighbour row on each side of
                ' the block.
                readBegin = minJ - offSet
                countRows = blockSize + offSet + rest
                ' inData holds the block plus its halos; outData holds only the block's own rows,
                ' because the halo rows belong to the neighbouring blocks and are written by them.
                ReDim inData(numX * countRows - 1)
                ReDim outData(numX * blockSize - 1)
                bRes = inRaster.readBlock(0, readBegin, numX, countRows, inData)
                If Not bRes Then
                    ETR_Slope = False
                    Exit Function
                End If

                For j = 0 To blockSize - 1
                    For i = 0 To numX - 1
                        ' Block row j is row j + offSet in the halo-padded buffer. countRows is
                        ' passed as the height, so neighbour lookups stay inside the rows that
                        ' were actually read.
                        dSlope = RasterCellOps.ETR_CellSlope(i, j + offSet, inData, numX, countRows, cellSize, noData, noDataOut, bDegrees)
                        iPos = i + j * numX
                        outData(iPos) = CSng(dSlope)
                    Next
                Next
                ' Results land at row minJ of the output, which is the first non-halo row of this
                ' block.
                bRes = outRaster.writeBlock(0, minJ, numX, blockSize, outData)
                If Not bRes Then
                    ETR_Slope = False
                    Exit Function
                End If
                lastVal = lastVal + 1
            Next

FinishUp:
            ETR_Slope = bRes
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_Slope", False)
            ETR_Slope = False
        End Try
    End Function

    '' function ETR_Aspect
    '' creates an aspect raster for a terrain raster
    ''
    Public Function ETR_Aspect(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        ' Same two-path layout as ETR_Slope, computing aspect through
        ' RasterCellOps.ETR_CellAspect, which takes no unit flag. Returns False on a failed read
        ' or block write, or after a logged exception.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim i As Integer
        Dim j As Integer
        Dim inData(0) As Single
        Dim outData(0) As Single
        Dim iPos As Integer
        Dim dAspect As Double
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If frmProg IsNot Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Processing...", "Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim inGrid As OSGeo.GDAL.Band = inRaster.bandList(0).band
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim cellSize As Double = inRaster.cellSize
            Dim noDataOut As Double = outRaster.bandList(0).noDataValue

            ' Full-grid buffers are tried first; a False from either sizing call sends control to
            ' the block path.
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)
            If bRes Then
                bRes = RasterFileTools.ETR_RedimSingle(outData, numX, numY)
            End If

            If Not bRes Then
                GoTo UseSlow
            End If
            bRes = inRaster.readBlock(0, 0, numX, numY, inData)
            If Not bRes Then
                ETR_Aspect = False
                Exit Function
            End If

            Dim lastVal As Long = 0
            For j = 0 To numY - 1
                If Not frmProg Is Nothing Then
                    iProgress = CInt(lastVal * 100 \ numY)
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                For i = 0 To numX - 1
                    ' The cell function reads the neighbours of (i, j) from the full grid and
                    ' receives both nodata values, so edge and nodata handling are decided there.
                    dAspect = RasterCellOps.ETR_CellAspect(i, j, inData, numX, numY, cellSize, noData, noDataOut)
                    iPos = i + j * numX
                    outData(iPos) = CSng(dAspect)
                Next
                lastVal = lastVal + 1
            Next
            bRes = outRaster.WriteFloatBlock(outData)
            GoTo FinishUp

UseSlow:
            ReDim inData(0)
            ReDim outData(0)

            'read line by line
            Dim nLinesAtTime As Integer
            Dim numTimes As Integer
            Dim rest As Integer
            Dim minJ As Integer
            Dim maxJ As Integer
            Dim blockSize As Integer
            Dim readBegin As Integer
            Dim readEnd As Integer
            Dim countRows As Integer
            Dim offSet As Integer
            Dim kk As Integer, k As Integer

            ' Same block sizing as ETR_Slope: 4194304 \ numX rows per block and numTimes + 1
            ' passes, the last pass trimmed to the rows that remain.
            nLinesAtTime = 4194304 \ numX
            numTimes = numY \ nLinesAtTime
            lastVal = 0

            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                minJ = k * nLinesAtTime
                blockSize = nLinesAtTime
                ' One halo row above every block except the first and one below every block except
                ' the last, so aspect at block edges uses real neighbouring rows.
                If minJ = 0 Then
                    offSet = 0
                Else
                    offSet = 1
                End If
                If minJ + blockSize >= numY Then
                    blockSize = numY - minJ
                    rest = 0
                Else
                    rest = 1
                End If
                readBegin = minJ - offSet
                countRows = blockSize + offSet + rest
                ReDim inData(numX * countRows - 1)
                ReDim outData(numX * blockSize - 1)
                bRes = inRaster.readBlock(0, readBegin, numX, countRows, inData)
                If Not bRes Then
                    ETR_Aspect = False
                    Exit Function
                End If

                For j = 0 To blockSize - 1
                    For i = 0 To numX - 1
                        ' Rows are shifted by offSet into the halo-padded buffer, whose height
                        ' countRows bounds the neighbour search.
                        dAspect = RasterCellOps.ETR_CellAspect(i, j + offSet, inData, numX, countRows, cellSize, noData, noDataOut)
                        iPos = i + j * numX
                        outData(iPos) = CSng(dAspect)
                    Next
                Next
                bRes = outRaster.writeBlock(0, minJ, numX, blockSize, outData)
                If Not bRes Then
                    ETR_Aspect = False
                    Exit Function
                End If
                lastVal = lastVal + 1
            Next
FinishUp:
            ETR_Aspect = bRes
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_Aspect", False)
            ETR_Aspect = False
        End Try
    End Function

    '' function ETR_Hillshade
    '' creates a hillshade map for terrain data
    ''
    Public Function ETR_Hillshade(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByVal dAz As Double, ByVal dAlt As Double, ByRef frmProg As frmRun) As Boolean
        ' Same structure as ETR_Slope using RasterCellOps.ETR_CellHillshade. dAz and dAlt are
        ' passed to every cell call unchanged, so their units and valid ranges are whatever that
        ' function expects; nothing here checks them.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim i As Integer
        Dim j As Integer
        Dim inData(0) As Single
        Dim outData(0) As Single
        Dim iPos As Integer
        Dim dHillshade As Double
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If frmProg IsNot Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Processing...", "Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim inGrid As OSGeo.GDAL.Band = inRaster.bandList(0).band
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim cellSize As Double = inRaster.cellSize
            Dim noDataOut As Double = outRaster.bandList(0).noDataValue

            ' A False from either full-grid sizing call switches to the block path at UseSlow.
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)
            If bRes Then
                bRes = RasterFileTools.ETR_RedimSingle(outData, numX, numY)
            End If
            If Not bRes Then
                GoTo UseSlow
            End If

            bRes = inRaster.readBlock(0, 0, numX, numY, inData)
            If Not bRes Then
                ETR_Hillshade = False
                Exit Function
            End If

            Dim lastVal As Long = 0
            For j = 0 To numY - 1
                If Not frmProg Is Nothing Then
                    iProgress = CInt(lastVal * 100 \ numY)
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                For i = 0 To numX - 1
                    ' Each output cell depends on the input neighbourhood of (i, j), which is why
                    ' the whole grid, or a halo-padded block, has to be in memory.
                    dHillshade = RasterCellOps.ETR_CellHillshade(i, j, inData, numX, numY, cellSize, noData, noDataOut, dAz, dAlt)
                    iPos = i + j * numX
                    outData(iPos) = CSng(dHillshade)
                Next
                lastVal = lastVal + 1
            Next

            bRes = outRaster.WriteFloatBlock(outData)
            GoTo FinishUp

UseSlow:
            ReDim inData(0)
            ReDim outData(0)
            'read line by line
            Dim nLinesAtTime As Integer
            Dim numTimes As Integer
            Dim rest As Integer
            Dim minJ As Integer
            Dim maxJ As Integer
            Dim blockSize As Integer
            Dim readBegin As Integer
            Dim readEnd As Integer
            Dim countRows As Integer
            Dim offSet As Integer
            Dim kk As Integer, k As Integer

            ' Block sizing and halo rules match ETR_Slope: one extra row above and below each
            ' block where such a row exists.
            nLinesAtTime = 4194304 \ numX
            numTimes = numY \ nLinesAtTime
            lastVal = 0

            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                minJ = k * nLinesAtTime
                blockSize = nLinesAtTime
                ' The first block starts at raster row 0 and so cannot have a halo above it.
                If minJ = 0 Then
                    offSet = 0
                Else
                    offSet = 1
                End If
                If minJ + blockSize >= numY Then
                    blockSize = numY - minJ
                    rest = 0
                Else
                    rest = 1
                End If
                readBegin = minJ - offSet
                countRows = blockSize + offSet + rest
                ReDim inData(numX * countRows - 1)
                ReDim outData(numX * blockSize - 1)
                bRes = inRaster.readBlock(0, readBegin, numX, countRows, inData)
                If Not bRes Then
                    ETR_Hillshade = False
                    Exit Function
                End If

                For j = 0 To blockSize - 1
                    For i = 0 To numX - 1
                        ' The shifted row index and the padded height keep neighbour lookups
                        ' inside the buffer read for this block.
                        dHillshade = RasterCellOps.ETR_CellHillshade(i, j + offSet, inData, numX, countRows, cellSize, noData, noDataOut, dAz, dAlt)
                        iPos = i + j * numX
                        outData(iPos) = CSng(dHillshade)
                    Next
                Next
                bRes = outRaster.writeBlock(0, minJ, numX, blockSize, outData)
                If Not bRes Then
                    ETR_Hillshade = False
                    Exit Function
                End If
                lastVal = lastVal + 1
            Next

FinishUp:
            ETR_Hillshade = bRes
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_Hillshade", False)
            ETR_Hillshade = False
        End Try
    End Function

    '' function ETR_RasterCurvature
    '' creates a curvature raster for a terrain raster
    ''
    Public Function ETR_RasterCurvature(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByVal sOp As String, ByRef frmProg As frmRun) As Boolean
        ' Curvature counterpart of ETR_Slope. sOp is handed to RasterCellOps.ETR_CellCurvature for
        ' every cell, and this function does not check it. Returns False on a failed read or block
        ' write, or after a logged exception.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim i As Integer
        Dim j As Integer
        Dim inData(0) As Single
        Dim outData(0) As Single
        Dim iPos As Integer
        Dim dCurvature As Double
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Processing...", "Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim cellSize As Double = inRaster.cellSize
            Dim noDataOut As Double = outRaster.bandList(0).noDataValue

            ' Both buffers must fit for the in-memory path; otherwise the block path runs.
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)
            If bRes Then
                bRes = RasterFileTools.ETR_RedimSingle(outData, numX, numY)
            End If
            If Not bRes Then
                GoTo UseSlow
            End If

            bRes = inRaster.readBlock(0, 0, numX, numY, inData)
            If Not bRes Then
                ETR_RasterCurvature = False
                Exit Function
            End If

            Dim lastVal As Long = 0
            For j = 0 To numY - 1
                If Not frmProg Is Nothing Then
                    iProgress = CInt(lastVal * 100 \ numY)
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                For i = 0 To numX - 1
                    ' The cell function receives the grid size, cell size and both nodata values
                    ' along with sOp, so spacing and nodata handling happen inside it.
                    dCurvature = RasterCellOps.ETR_CellCurvature(i, j, inData, numX, numY, cellSize, noData, noDataOut, sOp)
                    iPos = i + j * numX
                    outData(iPos) = CSng(dCurvature)
                Next
                lastVal = lastVal + 1
            Next
            bRes = outRaster.WriteFloatBlock(outData)
            GoTo FinishUp

UseSlow:
            ReDim inData(0)
            ReDim outData(0)
            'read line by line
            Dim nLinesAtTime As Integer
            Dim numTimes As Integer
            Dim rest As Integer
            Dim minJ As Integer
            Dim maxJ As Integer
            Dim blockSize As Integer
            Dim readBegin As Integer
            Dim readEnd As Integer
            Dim countRows As Integer
            Dim offSet As Integer
            Dim kk As Integer, k As Integer

            ' Rows per block are 4194304 \ numX, so the block path processes numTimes + 1
            ' horizontal strips in turn.
            nLinesAtTime = 4194304 \ numX
            numTimes = numY \ nLinesAtTime
            lastVal = 0

            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                minJ = k * nLinesAtTime
                blockSize = nLinesAtTime
                ' The one-row halos on both sides give the curvature function the rows just
                ' outside the block.
                If minJ = 0 Then
                    offSet = 0
                Else
                    offSet = 1
                End If
                If minJ + blockSize >= numY Then
                    blockSize = numY - minJ
                    rest = 0
                Else
                    rest = 1
                End If
                readBegin = minJ - offSet
                countRows = blockSize + offSet + rest
                ReDim inData(numX * countRows - 1)
                ReDim outData(numX * blockSize - 1)
                bRes = inRaster.readBlock(0, readBegin, numX, countRows, inData)
                If Not bRes Then
                    ETR_RasterCurvature = False
                    Exit Function
                End If

                For j = 0 To blockSize - 1
                    For i = 0 To numX - 1
                        ' The row index is shifted into the padded buffer, and countRows stands in
                        ' for the raster height there.
                        dCurvature = RasterCellOps.ETR_CellCurvature(i, j + offSet, inData, numX, countRows, cellSize, noData, noDataOut, sOp)
                        iPos = i + j * numX
                        outData(iPos) = CSng(dCurvature)
                    Next
                Next
                bRes = outRaster.writeBlock(0, minJ, numX, blockSize, outData)
                If Not bRes Then
                    ETR_RasterCurvature = False
                    Exit Function
                End If
                lastVal = lastVal + 1
            Next
FinishUp:
            ETR_RasterCurvature = bRes

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_RasterCurvature", False)
            ETR_RasterCurvature = False
        End Try
    End Function
#End Region '------------------------------------------------------

    '' function ETR_RasterInvert
    '' replaces the max value in each band with a min value and vice versa
    ''
    Public Function ETR_RasterInvert(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        ' Reflects each band's values about the middle of its range, one row at a time, using the
        ' minimum and maximum that getStatValues reports for that band. Cells equal to band 0's
        ' input nodata become band 0's output nodata, and these two values are applied to every
        ' band. Returns False when statistics are missing or a row read or write fails.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim inData(0) As Single
        Dim curVal As Double
        Dim invVal As Double
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Processing...", "Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim cellSize As Double = inRaster.cellSize
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim noDataOut As Double = outRaster.bandList(0).noDataValue
            Dim minVal As Double
            Dim maxVal As Double
            Dim dMean As Double
            Dim dStDev As Double

            ' A one-row buffer is enough, because each output cell depends only on the input cell
            ' at the same position.
            ReDim inData(numX - 1)
            Dim i As Integer, j As Integer, count As Integer
            For j = 0 To inRaster.numBands - 1
                ' Statistics must already be available. A failed lookup, or a minimum and maximum
                ' that are both 0, is treated as missing, logged, and ends the function with
                ' False.
                bRes = inRaster.getStatValues(minVal, maxVal, dMean, dStDev, j)
                If Not bRes Then
                    Call ETR_WriteLogEntry(
                        "No statistics available for input raster", "ETR_RasterInvert", False)
                    Return False
                End If
                If minVal = 0 And maxVal = 0 Then
                    Call ETR_WriteLogEntry(
                        "No statistics available for input raster", "ETR_RasterInvert", False)
                    Return False
                End If

                Dim lastVal As Long = 0
                For i = 0 To numY - 1
                    If Not frmProg Is Nothing Then
                        iProgress = CInt(lastVal * 100 \ numY)
                        If iProgress - iProg >= iStep Then
                            iProg = (iProgress \ iStep) * iStep
                            frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                        End If
                    End If

                    ' read from raster
                    bRes = inRaster.readBlock(0, i, numX, 1, j, inData)
                    If Not bRes Then
                        Return False
                    End If

                    ' The row buffer is inverted in place and then written back out to the same
                    ' row and band of outRaster.
                    For count = 0 To numX - 1
                        curVal = inData(count)
                        If curVal = noData Then
                            invVal = noDataOut
                        Else
                            ' This is max + min - value: with min 10 and max 50, 10 becomes 50, 50
                            ' becomes 10 and 30 stays 30.
                            invVal = ((curVal - maxVal) * -1) + minVal
                        End If
                        inData(count) = CSng(invVal)
                    Next

                    ' write to raster
                    bRes = outRaster.writeBlock(0, i, numX, 1, j, inData)
                    If Not bRes Then
                        Return False
                    End If
                    lastVal = lastVal + 1
                Next
            Next

            ' Reached only after every row of every band was read and written, so bRes holds the
            ' last write's result; with zero bands it was never set and stays False.
            Return bRes
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_RasterInvert", False)
            ETR_RasterInvert = False
        End Try
    End Function

#Region "Functions for coarsening rasters"

    '' function ETR_RasterCleanBoundaries
    '' cleans the boundaries in the raster
    ''
    Public Function ETR_RasterCleanBoundaries(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        ' Replaces each cell with the value RasterCellOps.ETR_CellMajority returns for its
        ' neighbourhood, using the same whole-grid or halo-block paths as the terrain functions.
        ' The result is stored as the Single the cell function returns, without the CSng step used
        ' elsewhere.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim i As Integer
        Dim j As Integer
        Dim inData(0) As Single
        Dim outData(0) As Single
        Dim iPos As Integer
        Dim fMajority As Single
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Processing...", "Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim cellSize As Double = inRaster.cellSize
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim noDataOut As Double = outRaster.bandList(0).noDataValue
            ' Full-grid buffers are attempted first; a False from either sizing call switches to
            ' row blocks.
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)
            If bRes Then
                bRes = RasterFileTools.ETR_RedimSingle(outData, numX, numY)
            End If
            If Not bRes Then
                GoTo UseSlow
            End If

            bRes = inRaster.readBlock(0, 0, numX, numY, inData)
            If Not bRes Then
                ETR_RasterCleanBoundaries = False
                Exit Function
            End If

            Dim lastVal As Long = 0
            For j = 0 To numY - 1
                If Not frmProg Is Nothing Then
                    iProgress = CInt(lastVal * 100 \ numY)
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If

                For i = 0 To numX - 1
                    ' The majority is taken over the neighbours of (i, j) in the full grid, using
                    ' both nodata values.
                    fMajority = RasterCellOps.ETR_CellMajority(i, j, inData, numX, numY, cellSize, noData, noDataOut)
                    iPos = i + j * numX
                    outData(iPos) = fMajority
                Next
                lastVal = lastVal + 1
            Next
            ' The whole output is written as a single block starting at row 0.
            bRes = outRaster.writeBlock(0, 0, numX, numY, outData)
            GoTo FinishUp

UseSlow:
            ReDim inData(0)
            ReDim outData(0)

            'read line by line
            Dim nLinesAtTime As Integer
            Dim numTimes As Integer
            Dim rest As Integer
            Dim minJ As Integer
            Dim maxJ As Integer
            Dim blockSize As Integer
            Dim readBegin As Integer
            Dim readEnd As Integer
            Dim countRows As Integer
            Dim offSet As Integer
            Dim kk As Integer, k As Integer

            nLinesAtTime = 4194304 \ numX
            numTimes = numY \ nLinesAtTime
            lastVal = 0

            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                minJ = k * nLinesAtTime
                blockSize = nLinesAtTime
                ' Halo rows follow the same rules as ETR_Slope: none above the first block and
                ' none below the block that reaches the last row.
                If minJ = 0 Then
                    offSet = 0
                Else
                    offSet = 1
                End If
                If minJ + blockSize >= numY Then
                    blockSize = numY - minJ
                    rest = 0
                Else
                    rest = 1
                End If
                readBegin = minJ - offSet
                countRows = blockSize + offSet + rest
                ReDim inData(numX * countRows - 1)
                ReDim outData(numX * blockSize - 1)
                bRes = inRaster.readBlock(0, readBegin, numX, countRows, inData)
                If Not bRes Then
                    ETR_RasterCleanBoundaries = False
                    Exit Function
                End If

                For j = 0 To blockSize - 1
                    For i = 0 To numX - 1
                        ' The shifted row index and padded height give the majority function the
                        ' rows just outside the block.
                        fMajority = RasterCellOps.ETR_CellMajority(i, j + offSet, inData, numX, countRows, cellSize, noData, noDataOut)
                        iPos = i + j * numX
                        outData(iPos) = fMajority
                    Next
                Next
                bRes = outRaster.writeBlock(0, minJ, numX, blockSize, outData)
                If Not bRes Then
                    ETR_RasterCleanBoundaries = False
                    Exit Function
                End If
                lastVal = lastVal + 1
            Next
FinishUp:
            ETR_RasterCleanBoundaries = bRes

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_RasterCleanBoundaries", False)
            ETR_RasterCleanBoundaries = False
        End Try
    End Function
#End Region

#Region "Smooth the values in the given raster"
    '' function ETR_RasterSmooth
    '' coarsen the values in the given raster
    Public Function ETR_RasterSmooth(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByVal filterSize As Integer, ByRef frmProg As frmRun) As Boolean
        ' Applies a 3 by 3 or 5 by 5 smoothing filter through RasterCellOps.ETR_CellSmooth3 or
        ' ETR_CellSmooth5. filterSize chooses the cell function on both paths and also sets the
        ' halo depth on the block path.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim i As Integer
        Dim j As Integer
        Dim inData(0) As Single
        Dim outData(0) As Single
        Dim iPos As Integer
        Dim iOffset As Integer
        Dim dSmooth As Double
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If frmProg IsNot Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initBar("Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim cellSize As Double = inRaster.cellSize
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim noDataOut As Double = outRaster.bandList(0).noDataValue

            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)
            If bRes Then
                bRes = RasterFileTools.ETR_RedimSingle(outData, numX, numY)
            End If
            If Not bRes Then
                GoTo UseSlow
            End If

            bRes = inRaster.readBlock(0, 0, numX, numY, inData)
            If Not bRes Then
                ETR_RasterSmooth = False
                Exit Function
            End If

            Dim lastVal As Long = 0
            For j = 0 To numY - 1
                If Not frmProg Is Nothing Then
                    iProgress = CInt(lastVal * 100 \ numY)
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If

                For i = 0 To numX - 1
                    ' Only sizes 3 and 5 select a cell function.
                    If filterSize = 3 Then
                        dSmooth = RasterCellOps.ETR_CellSmooth3(i, j, inData, numX, numY, cellSize, noData, noDataOut)
                    Else
                        Select Case filterSize
                            Case 5
                                dSmooth = RasterCellOps.ETR_CellSmooth5(i, j, inData, numX, numY, cellSize, noData, noDataOut)
                        End Select
                    End If
                    iPos = i + j * numX
                    outData(iPos) = CSng(dSmooth)
                Next
                lastVal = lastVal + 1
            Next
            ' The whole smoothed grid is written in one block from row 0.
            bRes = outRaster.writeBlock(0, 0, numX, numY, outData)
            GoTo FinishUp

UseSlow:
            ReDim inData(0)
            ReDim outData(0)

            'read line by line
            Dim nLinesAtTime As Integer
            Dim numTimes As Integer
            Dim rest As Integer
            Dim minJ As Integer
            Dim maxJ As Integer
            Dim blockSize As Integer
            Dim readBegin As Integer
            Dim readEnd As Integer
            Dim countRows As Integer
            Dim offSet As Integer
            Dim kk As Integer, k As Integer

            nLinesAtTime = 4194304 \ numX
            numTimes = numY \ nLinesAtTime

            ' The halo depth is the filter radius: 1 row for size 3 and 2 rows for size 5, so a 5
            ' by 5 window centred on a block's edge row still finds both rows beyond it.
            If filterSize = 3 Then
                iOffset = 1
            ElseIf filterSize = 5 Then
                iOffset = 2
            End If
            lastVal = 0

            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                minJ = k * nLinesAtTime
                blockSize = nLinesAtTime
                If minJ = 0 Then
                    offSet = 0
                Else
                    offSet = iOffset
                End If
                ' A block is trimmed here only when it would run past the last row. A block ending
                ' exactly at numY therefore keeps rest and asks for rows beyond the raster, and
                ' the clamp below cuts countRows back to the rows that exist.
                If minJ + blockSize > numY Then
                    blockSize = numY - minJ
                    rest = 0
                Else
                    rest = iOffset
                End If
                readBegin = minJ - offSet
                countRows = blockSize + offSet + rest
                ' Example: nLinesAtTime 5000, numY 10000, k 1 and filter size 5 give minJ 5000,
                ' readBegin 4998 and countRows 5004; since 4998 + 5004 = 10002 exceeds 10000,
                ' countRows becomes 5002.
                If readBegin + countRows > numY Then
                    countRows = numY - readBegin
                End If
                ReDim inData(numX * countRows - 1)
                ReDim outData(numX * blockSize - 1)
                bRes = inRaster.readBlock(0, readBegin, numX, countRows, inData)
                If Not bRes Then
                    ETR_RasterSmooth = False
                    Exit Function
                End If

                For j = 0 To blockSize - 1
                    For i = 0 To numX - 1
                        If filterSize = 3 Then
                            ' The row index is shifted by the halo depth, and the padded height
                            ' stands in for numY.
                            dSmooth = RasterCellOps.ETR_CellSmooth3(i, j + offSet, inData, numX, countRows, cellSize, noData, noDataOut)
                        Else
                            Select Case filterSize
                                Case 5
                                    dSmooth = RasterCellOps.ETR_CellSmooth5(i, j + offSet, inData, numX, countRows, cellSize, noData, noDataOut)
                            End Select
                        End If
                        iPos = i + j * numX
                        outData(iPos) = CSng(dSmooth)
                    Next
                Next
                bRes = outRaster.writeBlock(0, minJ, numX, blockSize, outData)
                If Not bRes Then
                    ETR_RasterSmooth = False
                    Exit Function
                End If
                lastVal = lastVal + 1
            Next
FinishUp:
            ETR_RasterSmooth = bRes
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_RasterSmooth", False)
            ETR_RasterSmooth = False
        End Try

    End Function
#End Region

#Region "Compute a focal statistics values in a given raster with a specified kernel"
    '' function ETR_FocalStatistics
    '' focal statistics on a given raster within a neighborhood specified by a kernel
    ''
    Public Function ETR_FocalStatistics(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByVal sStatsType As String,
                                        ByVal sNeighborhoodType As String, ByVal iFilterSize As Integer, ByRef frmProg As frmRun) As Boolean
        ' Runs the neighbourhood statistic named by sStatsType over a kernel built from
        ' iFilterSize and sNeighborhoodType, writing one Single per cell to outRaster. The work
        ' for each cell is done by whatever RasterCellOps.CurrentFocalStats refers to, invoked
        ' with the cell, the buffer and its size, and the kernel list.
        Dim bRes As Boolean
        Dim iProgress As Integer

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim jOffset As Integer

        Dim inData(0) As Single
        Dim outData(0) As Single
        Dim iPos As Integer
        Dim dVal As Double
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If frmProg IsNot Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Processing...", "Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim cellSize As Double = inRaster.cellSize
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim noDataOut As Double = outRaster.bandList(0).noDataValue
            Dim x1 As Integer = 0

            ' set neighborhood
            Dim setNeighbor As List(Of clsXY) = RasterFileTools.ETR_GetKernel(iFilterSize, sNeighborhoodType)
            ' kernelOffset is the kernel radius, e.g. 5 gives 2; it sets the halo depth on the
            ' block path.
            Dim kernelOffset As Integer = iFilterSize \ 2

            ' statistics
            bRes = RasterCellOps.defStats(sStatsType)
            ' defStats runs before any raster is read; a False result ends the function before the
            ' loops that invoke RasterCellOps.CurrentFocalStats.
            If Not bRes Then
                ETR_FocalStatistics = False
                Exit Function
            End If

            ' The in-memory path needs both full-grid buffers; otherwise each strip is read with
            ' halos of kernelOffset rows.
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)
            If bRes Then
                bRes = RasterFileTools.ETR_RedimSingle(outData, numX, numY)
            End If
            If Not bRes Then
                GoTo UseSlow
            End If

            bRes = inRaster.readBlock(0, 0, numX, numY, inData)
            If Not bRes Then
                ETR_FocalStatistics = False
                Exit Function
            End If

            Dim lastVal As Long = 0
            For j = 0 To numY - 1
                If Not frmProg Is Nothing Then
                    iProgress = CInt(lastVal * 100 \ numY)
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                For i = 0 To numX - 1
                    ' setNeighbor is the same list for every cell, built once above.
                    dVal = RasterCellOps.CurrentFocalStats.Invoke(i, j, inData, numX, numY, cellSize, setNeighbor, noData, noDataOut)
                    iPos = i + j * numX
                    outData(iPos) = CSng(dVal)
                Next
                lastVal = lastVal + 1
            Next
            bRes = outRaster.writeBlock(0, 0, numX, numY, outData)
            GoTo FinishUp

UseSlow:
            ReDim inData(0)
            ReDim outData(0)
            'read line by line
            Dim nLinesAtTime As Integer
            Dim numTimes As Integer
            Dim rest As Integer
            Dim minJ As Integer
            Dim maxJ As Integer
            Dim blockSize As Integer
            Dim readBegin As Integer
            Dim readEnd As Integer
            Dim countRows As Integer
            Dim offSet As Integer
            Dim kk As Integer

            nLinesAtTime = 4194304 \ numX
            numTimes = numY \ nLinesAtTime

            lastVal = 0
            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                minJ = k * nLinesAtTime
                blockSize = nLinesAtTime
                If minJ = 0 Then
                    offSet = 0
                Else
                    ' Halos are kernelOffset rows deep, so the whole kernel around a block's edge
                    ' row lies inside the buffer.
                    offSet = kernelOffset
                End If
                If minJ + blockSize > numY Then
                    blockSize = numY - minJ
                    rest = 0
                Else
                    rest = kernelOffset
                End If
                readBegin = minJ - offSet
                ' readBegin can only go negative when the radius exceeds minJ. The read is then
                ' pinned at row 0 and offSet shrunk, so row j + offSet still maps block row j to
                ' its raster row. Example: minJ 3 with radius 5 gives readBegin 0 and offSet 3.
                If readBegin < 0 Then
                    readBegin = 0
                    offSet = minJ - readBegin
                End If
                countRows = blockSize + offSet + rest
                ' Rows past the end of the raster are dropped from the read, as in
                ' ETR_RasterSmooth.
                If readBegin + countRows > numY Then
                    countRows = numY - readBegin
                End If
                ReDim inData(numX * countRows - 1)
                ReDim outData(numX * blockSize - 1)
                bRes = inRaster.readBlock(0, readBegin, numX, countRows, inData)
                If Not bRes Then
                    ETR_FocalStatistics = False
                    Exit Function
                End If

                For j = 0 To blockSize - 1
                    For jOffset = 0 To numX - 1
                        ' get the cell value
                        dVal = RasterCellOps.CurrentFocalStats.Invoke(jOffset, j + offSet, inData, numX, countRows, cellSize,
                                   setNeighbor, noData, noDataOut)
                        ' jOffset is the column index in this loop, so the output index is column
                        ' plus row times numX.
                        iPos = jOffset + j * numX
                        outData(iPos) = CSng(dVal)
                    Next
                    x1 = x1 + 1
                Next
                bRes = outRaster.writeBlock(0, minJ, numX, blockSize, outData)
                If Not bRes Then
                    ETR_FocalStatistics = False
                    Exit Function
                End If
                lastVal = lastVal + 1
            Next
FinishUp:
            ETR_FocalStatistics = bRes
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_FocalStatistics", False)
            ETR_FocalStatistics = False
        End Try
    End Function
#End Region

#Region "Point statistics"
    '' function ETR_PointStatistics
    '' gets the statistics at every point in the given layer
    ''
    Public Function ETR_PointStatistics(ByRef inRaster As clsRaster, ByRef outLayer As clsLayer, ByVal sKernelType As String,
        ByVal iFilterSize As Integer, ByVal sPrefix As String, ByRef frmProg As frmRun) As Boolean

        ' Writes neighbourhood statistics of band 0 into attribute fields of each point feature in
        ' outLayer, reading features with GetNextFeature and storing them with SetFeature. Field
        ' names are sPrefix plus a suffix, e.g. prefix EL gives EL_VALUE and EL_MEAN. Values come
        ' from RasterCellOps.ETR_PointStats over the kernel from ETR_GetKernel. Only point and
        ' 2.5D point layers are processed; for other layer types the fields are added and the
        ' layer is synced.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim j As Integer
        Dim x As Integer
        Dim y As Integer
        Dim startX As Integer
        Dim endX As Integer
        Dim startY As Integer
        Dim endY As Integer
        Dim iPos As Integer
        Dim aXY As List(Of clsXY)
        Dim dResults As New clsStats(0.0)
        Dim inData(0) As Single
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0
        Dim bFieldAdded As Boolean = False

        Try
            If frmProg IsNot Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Processing...", "Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim cellSize As Double = inRaster.cellSize
            Dim dType As DataType = inRaster.rasDataType
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim noDataOut As Integer = 0
            aXY = RasterFileTools.ETR_GetKernel(iFilterSize, sKernelType)
            ' Offset is the kernel radius; the last fallback uses it to size the window read
            ' around each point.
            Dim Offset As Integer = iFilterSize \ 2
            Dim pointFX As Double
            Dim pointFY As Double
            Dim iFid As Integer
            Dim onVals As Boolean

            Dim sMean As String
            Dim sMajor As String
            Dim sStd As String
            Dim sMinor As String
            Dim sMax As String
            Dim sRange As String
            Dim sVarity As String
            Dim sMin As String
            Dim sValue As String
            Dim sCount As String
            Dim sSum As String
            Dim sMedian As String

            sValue = sPrefix & "_VALUE"
            sCount = sPrefix & "_COUNT"
            sSum = sPrefix & "_SUM"
            sMin = sPrefix & "_MIN"
            sMax = sPrefix & "_MAX"
            sRange = sPrefix & "_RANGE"
            sMean = sPrefix & "_MEAN"
            sMedian = sPrefix & "_MEDIAN"
            sStd = sPrefix & "_STD"
            sMajor = sPrefix & "_MAJORITY"
            sMinor = sPrefix & "_MINORITY"
            sVarity = sPrefix & "_VARIETY"

            onVals = False
            ' In GDAL's DataType enumeration, values 1 to 5 are Byte, UInt16, Int16, UInt32 and
            ' Int32, so majority, minority and variety are produced only for integer rasters.
            If dType > 0 And dType < 6 Then onVals = True

            ' Rewinds the feature cursor so the GetNextFeature loops below start at the first
            ' feature.
            outLayer.hLayer.ResetReading()

            ' Fields are added before any feature is read so SetField can find them by name. The
            ' majority, minority and variety fields exist only when onVals is set, and they are
            ' only set in that case.
            bFieldAdded = outLayer.addField(sValue, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sCount, FieldType.OFTInteger)
            bFieldAdded = outLayer.addField(sSum, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sMin, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sMax, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sRange, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sMean, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sMedian, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sStd, FieldType.OFTReal)
            If onVals Then
                bFieldAdded = outLayer.addField(sMajor, FieldType.OFTInteger)
                bFieldAdded = outLayer.addField(sMinor, FieldType.OFTInteger)
                bFieldAdded = outLayer.addField(sVarity, FieldType.OFTInteger)
            End If

            Dim pointDefn As FeatureDefn = outLayer.hLayer.GetLayerDefn
            ' GetPoint fills x, y and z, hence three elements; only x and y are used.
            Dim pointCoord(2) As Double
            ' The raster extent serves both for the inside test and for converting map coordinates
            ' to cell indices.
            Dim outExt As clsExtent = inRaster.getExtent
            ' Fast path: the whole band in one buffer shared by all points. If it cannot be sized,
            ' the windowed reads at UseSlow are used instead.
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)
            If Not bRes Then
                GoTo UseSlow
            End If

            bRes = inRaster.readBlock(0, 0, numX, numY, inData)
            If Not bRes Then
                ETR_PointStatistics = False
                Exit Function
            End If

            If outLayer.geometryType = wkbGeometryType.wkbPoint Or outLayer.geometryType = wkbGeometryType.wkbPoint25D Then
                Dim pointFeature4 As OSGeo.OGR.Feature = outLayer.hLayer.GetNextFeature
                ' The feature count only scales the progress bar; the loop runs until
                ' GetNextFeature returns Nothing.
                Dim numFeatures As Integer = outLayer.hLayer.GetFeatureCount(0)
                Dim curFeat As Long = 0
                Dim gmPoint3 As OSGeo.OGR.Geometry
                Do While Not pointFeature4 Is Nothing
                    If Not frmProg Is Nothing Then
                        iProgress = CInt(curFeat * 100 \ numFeatures)
                        If iProgress - iProg >= iStep Then
                            iProg = (iProgress \ iStep) * iStep
                            frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                        End If
                    End If
                    gmPoint3 = pointFeature4.GetGeometryRef
                    gmPoint3.GetPoint(0, pointCoord)
                    pointFX = pointCoord(0)
                    pointFY = pointCoord(1)

                    ' Points outside the raster extent get 0 in the VALUE field and keep whatever
                    ' the other fields held.
                    If pointFX >= outExt.xMin And pointFX <= outExt.xMax And pointFY >= outExt.yMin And pointFY <= outExt.yMax Then
                        ' Columns count from xMin and rows from the top. Example: xMin 0, yMin 0,
                        ' cellSize 10, sizeY 100 and point (25, 995) give x = 2 and y = 100 - 99 -
                        ' 1 = 0.
                        x = CInt(System.Math.Floor((pointFX - outExt.xMin) / inRaster.cellSize))
                        y = CInt(inRaster.sizeY - System.Math.Floor(((pointFY - outExt.yMin) / inRaster.cellSize))) - 1

                        ' The statistic set is computed around (x, y) over the kernel list; onVals
                        ' tells the function whether to produce the integer-only statistics.
                        dResults = RasterCellOps.ETR_PointStats(x, y, inData, numX, numY, cellSize,
                                       aXY, noData, onVals)
                        If dResults IsNot Nothing Then
                            pointFeature4.SetField(sValue, dResults.zVal)
                            pointFeature4.SetField(sCount, dResults.count)
                            pointFeature4.SetField(sSum, dResults.dSum)
                            pointFeature4.SetField(sMin, dResults.dMin)
                            pointFeature4.SetField(sMax, dResults.dMax)
                            pointFeature4.SetField(sRange, dResults.dRange)
                            pointFeature4.SetField(sMean, dResults.dMean)
                            pointFeature4.SetField(sMedian, dResults.dMedian)
                            pointFeature4.SetField(sStd, dResults.dStd)

                            If onVals Then
                                pointFeature4.SetField(sMajor, dResults.major)
                                pointFeature4.SetField(sMinor, dResults.minor)
                                pointFeature4.SetField(sVarity, dResults.variety)
                            End If
                        Else
                            ' A Nothing result from ETR_PointStats also sets VALUE to 0 and leaves
                            ' the other fields untouched.
                            pointFeature4.SetField(sValue, 0)
                        End If
                    Else
                        pointFeature4.SetField(sValue, 0)
                    End If

                    ' SetFeature writes the changed fields back to the layer. The feature is
                    ' disposed before the next one is fetched, so only one feature object is alive
                    ' at a time.
                    iFid = outLayer.hLayer.SetFeature(pointFeature4)

                    pointFeature4.Dispose()
                    pointFeature4 = outLayer.hLayer.GetNextFeature
                    curFeat = curFeat + 1
                Loop
            End If
            GoTo FinishUp

UseSlow:
            ' get extent of the point layer
            Dim extOut As clsExtent = outLayer.getExtent
            ' The point layer's extent is widened by half the kernel width on each side, so
            ' kernels around edge points stay inside the window, and then intersected with the
            ' raster extent. Example: iFilterSize 3 and cellSize 10 widen each side by 15.
            Dim offX As Double = CDbl(iFilterSize) * cellSize / 2
            extOut.xMin = extOut.xMin - offX
            extOut.xMax = extOut.xMax + offX
            extOut.yMin = extOut.yMin - offX
            extOut.yMax = extOut.yMax + offX
            Dim extInt As clsExtent = extOut.intersect(outExt)

            ' The intersection becomes a cell window: columns count from the raster's xMin, rows
            ' from its yMax downward. Floor on the start and ceiling on the end keep partly
            ' covered cells. Example: cellSize 10, raster xMin 0, window xMin 34 and xMax 71 give
            ' startX 3, endX 8 and countX 5.
            startX = CInt(Math.Floor((extInt.xMin - outExt.xMin) / cellSize))
            startY = CInt(Math.Floor((outExt.yMax - extInt.yMax) / cellSize))
            endX = CInt(Math.Ceiling((extInt.xMax - outExt.xMin) / cellSize))
            endY = CInt(Math.Ceiling((outExt.yMax - extInt.yMin) / cellSize))

            Dim countX As Integer = endX - startX
            Dim countY As Integer = endY - startY

            ' If a buffer for the window alone can be sized, it is read once and shared by all
            ' points; otherwise each point reads its own small window in the Else branch.
            bRes = RasterFileTools.ETR_RedimSingle(inData, countX, countY)
            If bRes Then
                bRes = inRaster.readBlock(startX, startY, countX, countY, inData)
                ' inExt2 is the window snapped to whole cells, so point positions map to indices
                ' inside the window buffer rather than the full raster.
                Dim inExt2 As New clsExtent(outExt.xMin + startX * cellSize,
                                      outExt.xMin + endX * cellSize,
                                      outExt.yMax - endY * cellSize,
                                      outExt.yMax - startY * cellSize)
                If Not bRes Then
                    ETR_PointStatistics = False
                    Exit Function
                End If
                ' get the point feature at the given coordinate
                If outLayer.geometryType = wkbGeometryType.wkbPoint Or outLayer.geometryType = wkbGeometryType.wkbPoint25D Then
                    Dim pointFeature As OSGeo.OGR.Feature = outLayer.hLayer.GetNextFeature
                    Dim numFeatures As Integer = outLayer.hLayer.GetFeatureCount(0)
                    Dim curFeat As Long = 0
                    Dim gmPoint As OSGeo.OGR.Geometry

                    Do While Not pointFeature Is Nothing
                        If Not frmProg Is Nothing Then
                            iProgress = CInt(curFeat * 100 \ numFeatures)
                            If iProgress - iProg >= iStep Then
                                iProg = (iProgress \ iStep) * iStep
                                frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                            End If
                        End If
                        gmPoint = pointFeature.GetGeometryRef
                        gmPoint.GetPoint(0, pointCoord)
                        pointFX = pointCoord(0)
                        pointFY = pointCoord(1)

                        ' Points outside the snapped window get 0 in VALUE, as on the fast path.
                        If pointFX >= inExt2.xMin And pointFX <= inExt2.xMax And pointFY >= inExt2.yMin And pointFY <= inExt2.yMax Then
                            x = CInt(Math.Floor((pointFX - inExt2.xMin) / cellSize))
                            ' Row index within the window, counted from its top: countY minus the
                            ' number of rows from the window's bottom edge, minus 1.
                            y = CInt(countY - Math.Floor(((pointFY - inExt2.yMin) / cellSize))) - 1
                            dResults = RasterCellOps.ETR_PointStats(x, y, inData, countX, countY, cellSize,
                                           aXY, noData, onVals)
                            If dResults IsNot Nothing Then
                                pointFeature.SetField(sValue, dResults.zVal)
                                pointFeature.SetField(sCount, dResults.count)
                                pointFeature.SetField(sSum, dResults.dSum)
                                pointFeature.SetField(sMin, dResults.dMin)
                                pointFeature.SetField(sMax, dResults.dMax)
                                pointFeature.SetField(sRange, dResults.dRange)
                                pointFeature.SetField(sMean, dResults.dMean)
                                pointFeature.SetField(sMedian, dResults.dMedian)
                                pointFeature.SetField(sStd, dResults.dStd)

                                If onVals Then
                                    pointFeature.SetField(sMajor, dResults.major)
                                    pointFeature.SetField(sMinor, dResults.minor)
                                    pointFeature.SetField(sVarity, dResults.variety)
                                End If
                            Else
                                pointFeature.SetField(sValue, 0)
                            End If
                        Else
                            pointFeature.SetField(sValue, 0)
                        End If

                        iFid = outLayer.hLayer.SetFeature(pointFeature)

                        pointFeature.Dispose()
                        pointFeature = outLayer.hLayer.GetNextFeature
                        curFeat = curFeat + 1
                    Loop
                End If
            Else
                ' Final fallback: a buffer of iFilterSize by iFilterSize cells, refilled for every
                ' point.
                Dim sizeX As Integer = iFilterSize
                Dim sizeY As Integer = iFilterSize
                bRes = RasterFileTools.ETR_RedimSingle(inData, sizeX, sizeY)
                If Not (outLayer.geometryType = wkbGeometryType.wkbPoint Or outLayer.geometryType = wkbGeometryType.wkbPoint25D) Then
                    GoTo FinishUp
                End If
                ' get the point feature at the given coordinate
                Dim pointFeature2 As OSGeo.OGR.Feature = outLayer.hLayer.GetNextFeature
                Dim numFeatures As Integer = outLayer.hLayer.GetFeatureCount(0)

                Dim curFeat As Long = 0
                Dim gmPoint2 As OSGeo.OGR.Geometry

                Do While Not pointFeature2 Is Nothing
                    If Not frmProg Is Nothing Then
                        iProgress = CInt(curFeat * 100 \ numFeatures)
                        If iProgress - iProg >= iStep Then
                            iProg = (iProgress \ iStep) * iStep
                            frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                        End If
                    End If
                    gmPoint2 = pointFeature2.GetGeometryRef
                    gmPoint2.GetPoint(0, pointCoord)
                    pointFX = pointCoord(0)
                    pointFY = pointCoord(1)

                    If pointFX >= outExt.xMin And pointFX <= outExt.xMax And pointFY >= outExt.yMin And pointFY <= outExt.yMax Then
                        x = CInt(System.Math.Floor((pointFX - outExt.xMin) / inRaster.cellSize))
                        y = CInt(inRaster.sizeY - System.Math.Floor(((pointFY - outExt.yMin) / inRaster.cellSize))) - 1

                        ' read out the cells from indata
                        startX = Math.Max(x - Offset, 0)
                        ' The per-point window is the kernel square clipped to the raster, so near
                        ' an edge it is smaller. Example: Offset 1 and x 0 give startX 0, endX 1
                        ' and countX 2.
                        endX = Math.Min(x + Offset, numX - 1)

                        startY = Math.Max(y - Offset, 0)
                        endY = Math.Min(y + Offset, numY - 1)
                        countX = endX - startX + 1
                        countY = endY - startY + 1

                        ' The point's index inside this small window is x - startX and y - startY,
                        ' which is what ETR_PointStats receives.
                        bRes = inRaster.readBlock(startX, startY, countX, countY, inData)
                        ' calculate point stats
                        dResults = RasterCellOps.ETR_PointStats(x - startX, y - startY, inData, countX, countY, cellSize,
                                  aXY, noData, onVals)
                        If dResults IsNot Nothing Then
                            pointFeature2.SetField(sValue, dResults.zVal)
                            pointFeature2.SetField(sCount, dResults.count)
                            pointFeature2.SetField(sSum, dResults.dSum)
                            pointFeature2.SetField(sMin, dResults.dMin)
                            pointFeature2.SetField(sMax, dResults.dMax)
                            pointFeature2.SetField(sRange, dResults.dRange)
                            pointFeature2.SetField(sMean, dResults.dMean)
                            pointFeature2.SetField(sMedian, dResults.dMedian)
                            pointFeature2.SetField(sStd, dResults.dStd)

                            If onVals Then
                                pointFeature2.SetField(sMajor, dResults.major)
                                pointFeature2.SetField(sMinor, dResults.minor)
                                pointFeature2.SetField(sVarity, dResults.variety)
                            End If
                        Else
                            pointFeature2.SetField(sValue, 0)
                        End If
                    Else
                        pointFeature2.SetField(sValue, 0)
                    End If

                    iFid = outLayer.hLayer.SetFeature(pointFeature2)

                    pointFeature2.Dispose()
                    pointFeature2 = outLayer.hLayer.GetNextFeature
                    curFeat = curFeat + 1

                Loop
            End If

FinishUp:
            ' Both the layer and its data source are synced so the values written through
            ' SetFeature reach storage; the returned codes are discarded into x.
            x = outLayer.hLayer.SyncToDisk
            x = outLayer.DataSource.SyncToDisk

            ' bRes carries the result of the last read or buffer sizing, and is False if the
            ' whole-grid read failed.
            ETR_PointStatistics = bRes

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_PointStatistics", False)
            ETR_PointStatistics = False
        End Try
    End Function
#End Region

#Region "Zonal statistics"
    '' function ETR_ZonalStatistics
    '' get statistics of a raster within the polygon zones in the given layer
    ''
    Public Function ETR_ZonalStatistics(ByRef inRaster As clsRaster, ByRef outLayer As clsLayer, ByVal sPrefix As String,
            ByRef frmProg As frmRun) As Boolean
        ' Writes statistics of band 0 over the cells covered by each polygon into that polygon's
        ' attribute fields, named as in ETR_PointStatistics but without a VALUE field. Polygons
        ' become row ranges through VectorRasterizer.ETR_PolygonToRanges and are summarised by
        ' RasterCellOps.ETR_ZonalStats. Only polygon and 2.5D polygon layers are processed.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim dimVal As Integer
        Dim inData(0) As Single
        Dim dResults As New clsStats(0.0)
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0
        Dim bFieldAdded As Boolean = False

        Try
            If frmProg IsNot Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Processing...", "Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim cellSize As Double = inRaster.cellSize
            Dim dType As OSGeo.GDAL.DataType = inRaster.rasDataType
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim iFid As Integer = 0
            Dim sMean As String
            Dim sMajor As String
            Dim sStd As String
            Dim sMinor As String
            Dim sMax As String
            Dim sRange As String
            Dim sVarity As String
            Dim sMin As String
            Dim sValue As String
            Dim sCount As String
            Dim sSum As String
            Dim sMedian As String

            sValue = sPrefix & "_VALUE"
            sCount = sPrefix & "_COUNT"
            sSum = sPrefix & "_SUM"
            sMin = sPrefix & "_MIN"
            sMax = sPrefix & "_MAX"
            sRange = sPrefix & "_RANGE"
            sMean = sPrefix & "_MEAN"
            sMedian = sPrefix & "_MEDIAN"
            sStd = sPrefix & "_STD"
            sMajor = sPrefix & "_MAJORITY"
            sMinor = sPrefix & "_MINORITY"
            sVarity = sPrefix & "_VARIETY"

            Dim onVals As Boolean = False
            ' Integer raster types enable the majority, minority and variety fields, as in
            ' ETR_PointStatistics.
            If dType > 0 And dType < 6 Then onVals = True

            outLayer.hLayer.ResetReading()

            bFieldAdded = outLayer.addField(sCount, FieldType.OFTInteger)
            bFieldAdded = outLayer.addField(sSum, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sMin, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sMax, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sRange, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sMean, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sMedian, FieldType.OFTReal)
            bFieldAdded = outLayer.addField(sStd, FieldType.OFTReal)
            If onVals Then
                bFieldAdded = outLayer.addField(sMajor, FieldType.OFTInteger)
                bFieldAdded = outLayer.addField(sMinor, FieldType.OFTInteger)
                bFieldAdded = outLayer.addField(sVarity, FieldType.OFTInteger)
            End If

            Dim outExt As clsExtent = inRaster.getExtent
            ' The whole-grid path is tried first; if the buffer cannot be sized, each polygon is
            ' handled in its own window below.
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)
            If Not bRes Then
                GoTo UseSlow
            End If

            bRes = inRaster.readBlock(0, 0, numX, numY, inData)
            If Not bRes Then
                ETR_ZonalStatistics = False
                Exit Function
            End If

            If outLayer.geometryType = wkbGeometryType.wkbPolygon Or outLayer.geometryType = wkbGeometryType.wkbPolygon25D Then
                Dim pointFeature4 As OSGeo.OGR.Feature = outLayer.hLayer.GetNextFeature
                Dim pointGeometry4 As OSGeo.OGR.Geometry
                Dim numFeat As Integer = outLayer.hLayer.GetFeatureCount(0)
                Dim pointRanges As clsPolyRange
                Dim curFeat As Long = 0
                Do While Not pointFeature4 Is Nothing
                    If Not frmProg Is Nothing Then
                        iProgress = CInt(curFeat * 100 \ numFeat)
                        If iProgress - iProg >= iStep Then
                            iProg = (iProgress \ iStep) * iStep
                            frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                        End If
                    End If
                    pointGeometry4 = pointFeature4.GetGeometryRef
                    ' Ranges are computed against the full raster grid, matching the full inData
                    ' buffer they index.
                    pointRanges = VectorRasterizer.ETR_PolygonToRanges(pointGeometry4, inRaster, 0.0F)

                    ' The summary covers only the cells inside the ranges and skips the input
                    ' nodata.
                    dResults = RasterCellOps.ETR_ZonalStats(inData, numX, numY, cellSize, pointRanges, noData, onVals)
                    If dResults IsNot Nothing Then
                        pointFeature4.SetField(sCount, dResults.count)
                        pointFeature4.SetField(sSum, dResults.dSum)
                        pointFeature4.SetField(sMin, dResults.dMin)
                        pointFeature4.SetField(sMax, dResults.dMax)
                        pointFeature4.SetField(sRange, dResults.dRange)
                        pointFeature4.SetField(sMean, dResults.dMean)
                        pointFeature4.SetField(sMedian, dResults.dMedian)
                        pointFeature4.SetField(sStd, dResults.dStd)
                        If onVals Then
                            pointFeature4.SetField(sMajor, dResults.major)
                            pointFeature4.SetField(sMinor, dResults.minor)
                            pointFeature4.SetField(sVarity, dResults.variety)
                        End If
                        ' A feature is written back only when statistics were produced; otherwise
                        ' it is left unchanged.
                        iFid = outLayer.hLayer.SetFeature(pointFeature4)
                    End If

                    pointFeature4.Dispose()
                    pointFeature4 = outLayer.hLayer.GetNextFeature
                    curFeat = curFeat + 1
                Loop
                ' All polygons are done at this point, so the windowed path is skipped.
                GoTo FinishUp
            End If

UseSlow:
            If outLayer.geometryType = wkbGeometryType.wkbPolygon Or outLayer.geometryType = wkbGeometryType.wkbPolygon25D Then
                Dim pointFeature3 As OSGeo.OGR.Feature = outLayer.hLayer.GetNextFeature
                Dim numFeat As Integer = outLayer.hLayer.GetFeatureCount(0)
                Dim pointGeo3 As OSGeo.OGR.Geometry
                Dim pointRanges As clsPolyRange
                Dim curFeat As Long = 0
                Dim outLayerExt As clsExtent
                Dim inRasterExt As clsExtent
                Dim envpP As OSGeo.OGR.Envelope
                Dim startX As Integer
                Dim endX As Integer
                Dim startY As Integer
                Dim endY As Integer
                Dim countX As Integer
                Dim countY As Integer

                Do While Not pointFeature3 Is Nothing
                    If Not frmProg Is Nothing Then
                        iProgress = CInt(curFeat * 100 \ numFeat)
                        If iProgress - iProg >= iStep Then
                            iProg = (iProgress \ iStep) * iStep
                            frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                        End If
                    End If
                    ' A collection is forced before each polygon so the previous window's buffer
                    ' can be reclaimed before the next one is sized.
                    System.GC.Collect()
                    pointGeo3 = pointFeature3.GetGeometryRef
                    envpP = New OSGeo.OGR.Envelope
                    pointGeo3.GetEnvelope(envpP)
                    ' The polygon's envelope intersected with the raster extent is the area to
                    ' read; a Nothing intersection skips the feature unchanged.
                    outLayerExt = New clsExtent(envpP.MinX, envpP.MaxX, envpP.MinY, envpP.MaxY)
                    inRasterExt = outLayerExt.intersect(outExt)
                    If inRasterExt Is Nothing Then
                        pointFeature3.Dispose()
                        pointFeature3 = outLayer.hLayer.GetNextFeature
                        curFeat = curFeat + 1
                        GoTo nextPointFeat3
                    End If

                    ' Envelope to cell window, rows counted down from the raster's top, with floor
                    ' on the start and ceiling on the end as in ETR_PointStatistics.
                    startX = CInt(Math.Floor((inRasterExt.xMin - outExt.xMin) / cellSize))
                    startY = CInt(Math.Floor((outExt.yMax - inRasterExt.yMax) / cellSize))
                    endX = CInt(Math.Ceiling((inRasterExt.xMax - outExt.xMin) / cellSize))
                    endY = CInt(Math.Ceiling((outExt.yMax - inRasterExt.yMin) / cellSize))

                    countX = endX - startX
                    countY = endY - startY
                    ' The extent is snapped to the chosen cell edges so the ranges computed next
                    ' line up with the window buffer.
                    inRasterExt.xMin = outExt.xMin + startX * cellSize
                    inRasterExt.xMax = outExt.xMin + endX * cellSize
                    inRasterExt.yMin = outExt.yMax - endY * cellSize
                    inRasterExt.yMax = outExt.yMax - startY * cellSize

                    ' This overload takes the window's extent, size and cell size instead of a
                    ' raster, so the ranges are relative to the window.
                    pointRanges = VectorRasterizer.ETR_PolygonToRanges(pointGeo3, inRasterExt, countX, countY, cellSize, 0.0F)

                    ' If no buffer for the window can be sized, statistics are gathered at
                    ' callMeth without one.
                    bRes = RasterFileTools.ETR_RedimSingle(inData, countX, countY)
                    If Not bRes Then
                        GoTo callMeth
                    End If

                    ' read in the data
                    bRes = inRaster.readBlock(startX, startY, countX, countY, inData)
                    If Not bRes Then
                        ETR_ZonalStatistics = False
                        Exit Function
                    End If

                    ' get the statistics
                    dResults = RasterCellOps.ETR_ZonalStats(inData, countX, countY, cellSize, pointRanges, noData, onVals)
                    ' When the in-memory summary yields Nothing, the buffer is released and
                    ' ETR_ZonalStats2 is called with inRaster and the same window position and
                    ' size.
                    If dResults Is Nothing Then
                        bRes = True
                        ReDim inData(0)
                        System.GC.Collect()
                        dResults = RasterCellOps.ETR_ZonalStats2(inRaster, startX, startY, countX, countY,
                                                        cellSize, pointRanges, noData, onVals)
                    End If
                    If dResults IsNot Nothing Then
                        pointFeature3.SetField(sCount, dResults.count)
                        pointFeature3.SetField(sSum, dResults.dSum)
                        pointFeature3.SetField(sMin, dResults.dMin)
                        pointFeature3.SetField(sMax, dResults.dMax)
                        pointFeature3.SetField(sRange, dResults.dRange)
                        pointFeature3.SetField(sMean, dResults.dMean)
                        pointFeature3.SetField(sMedian, dResults.dMedian)
                        pointFeature3.SetField(sStd, dResults.dStd)
                        If onVals Then
                            pointFeature3.SetField(sMajor, dResults.major)
                            pointFeature3.SetField(sMinor, dResults.minor)
                            pointFeature3.SetField(sVarity, dResults.variety)
                        End If

                        iFid = outLayer.hLayer.SetFeature(pointFeature3)
                    End If

                    pointFeature3.Dispose()
                    pointFeature3 = outLayer.hLayer.GetNextFeature
                    curFeat = curFeat + 1
                    GoTo nextPointFeat3

' Reached when no buffer for the window could be sized: statistics come from ETR_ZonalStats2 with
' the window's position and size.
callMeth:
                    ' get the statistics
                    bRes = True
                    ReDim inData(0)
                    System.GC.Collect()
                    dResults = RasterCellOps.ETR_ZonalStats2(inRaster, startX, startY, countX, countY,
                                               cellSize, pointRanges, noData, onVals)
                    If dResults IsNot Nothing Then
                        pointFeature3.SetField(sCount, dResults.count)
                        pointFeature3.SetField(sSum, dResults.dSum)
                        pointFeature3.SetField(sMin, dResults.dMin)
                        pointFeature3.SetField(sMax, dResults.dMax)
                        pointFeature3.SetField(sRange, dResults.dRange)
                        pointFeature3.SetField(sMean, dResults.dMean)
                        pointFeature3.SetField(sMedian, dResults.dMedian)
                        pointFeature3.SetField(sStd, dResults.dStd)
                        If onVals Then
                            pointFeature3.SetField(sMajor, dResults.major)
                            pointFeature3.SetField(sMinor, dResults.minor)
                            pointFeature3.SetField(sVarity, dResults.variety)
                        End If

                        iFid = outLayer.hLayer.SetFeature(pointFeature3)
                    End If

                    pointFeature3.Dispose()
                    pointFeature3 = outLayer.hLayer.GetNextFeature
                    curFeat = curFeat + 1

nextPointFeat3:
                Loop
            End If
FinishUp:
            outLayer.hLayer.SyncToDisk()
            dimVal = outLayer.DataSource.SyncToDisk
            ' Returns True once the loops end; only a failed read or an exception gives False.
            Return True

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_ZonalStatistics", False)
            ETR_ZonalStatistics = False
        End Try
    End Function
#End Region

#Region "Change the band data type in the given raster"
    '' function ETR_RasterChangeDataType
    '' change the raster data type of the given raster
    Public Function ETR_RasterChangeDataType(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        ' Copies every band of inRaster into outRaster, replacing cells equal to the input nodata
        ' with the output nodata; band 0's nodata values are applied to all bands. Values pass
        ' through a Single buffer either way. Whole bands are moved when a full-grid buffer fits,
        ' otherwise one row of every band at a time.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim j As Integer
        Dim nx As Integer
        Dim inData(0) As Single
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Processing...", "Please wait...", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim inGrid As OSGeo.GDAL.Band = inRaster.bandList(0).band
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim cellSize As Double = inRaster.cellSize
            Dim noDataOut As Double = outRaster.bandList(0).noDataValue
            Dim rowCount As Long = 0
            Dim rowCount2 As Integer
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, numY)
            Dim i As Integer

            If bRes Then
                For j = 0 To inRaster.numBands - 1
                    'read from raster
                    bRes = inRaster.readBlock(0, 0, numX, numY, j, inData)
                    rowCount = 0
                    For rowCount2 = 0 To inData.Length - 1
                        If Not frmProg Is Nothing Then
                            ' Progress here counts cells of the current band.
                            iProgress = CInt(rowCount * 100 \ inData.Length)
                            If iProgress - iProg >= iStep Then
                                iProg = (iProgress \ iStep) * iStep
                                frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                            End If
                        End If
                        ' Compared as Single because the buffer holds Single. Example: input
                        ' nodata -9999 and output nodata -32768 turn every -9999 cell into -32768.
                        If inData(rowCount2) = CSng(noData) Then
                            inData(rowCount2) = CSng(noDataOut)
                        End If
                        rowCount = rowCount + 1
                    Next
                    If bRes Then
                        Call outRaster.writeBlock(0, 0, numX, numY, j, inData)
                    Else
                        ETR_RasterChangeDataType = False
                        Exit Function
                    End If
                Next
                ' Jumps past the row path once all bands are done.
                GoTo doneSlow
            End If

            ' Row fallback: a one-row buffer reused for every band of every row.
            bRes = RasterFileTools.ETR_RedimSingle(inData, numX, 1)
            If bRes Then
                Dim lastVal As Long = 0
                For i = 0 To numY - 1
                    If Not frmProg Is Nothing Then
                        iProgress = CInt(lastVal * 100 \ numY)
                        If iProgress - iProg >= iStep Then
                            iProg = (iProgress \ iStep) * iStep
                            frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                        End If
                    End If

                    For j = 0 To inRaster.numBands - 1
                        bRes = inRaster.readBlock(0, i, numX, 1, j, inData)
                        For nx = 0 To inData.Length - 1
                            If inData(nx) = CSng(noData) Then
                                inData(nx) = CSng(noDataOut)
                            End If
                        Next

                        If bRes Then
                            bRes = outRaster.writeBlock(0, i, numX, 1, j, inData)
                        Else
                            ETR_RasterChangeDataType = False
                            Exit Function
                        End If
                    Next
                    lastVal = lastVal + 1
                Next
            End If
doneSlow:
            ETR_RasterChangeDataType = True
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_RasterChangeDataType", False)
            ETR_RasterChangeDataType = False
        End Try
    End Function
#End Region

#Region "Compute volumes between two rasters"
    '' function ETR_RasterVolume
    '' computes the volume between two rasters
    Public Function ETR_RasterVolume(ByVal inRaster As clsRaster, ByRef outRaster As clsRaster,
                                     ByVal sRasterOut As String, ByVal afterRaster As clsRaster, ByVal sOption As String,
                                     ByVal dLevel As Double, ByRef frmProg As frmRun) As Boolean
        ' Builds a zone raster of cut and fill regions between inRaster and either afterRaster or,
        ' when afterRaster is Nothing, the flat level dLevel, and attaches per-zone area and
        ' volume through ETR_CreateCutFillVat. Intermediate rasters go to uniquely named files in
        ' the temporary directory and are deleted at CleanUp. The return value is that of
        ' ETR_CreateCutFillVat; any earlier failure jumps to CleanUp with it still False.
        Dim bRes As Boolean

        ' iZone is passed by reference to each ETR_DefineRegions call, so in the BOTH case the
        ' second call continues numbering after the first and the merged zones never share
        ' numbers. Example: three cut regions take 1 to 3, and fill regions then start at 4.
        Dim iZone As Short = 1
        Dim iZones(0, 0) As Short
        Dim tempRaster1 As clsRaster = Nothing
        Dim tempRaster2 As clsRaster = Nothing
        Dim tempRaster3 As clsRaster = Nothing
        Dim tempRaster4 As clsRaster = Nothing
        Dim tempRaster5 As clsRaster = Nothing
        Dim sTempFile As String
        Dim sTempPath As String
        Dim binit(0) As Boolean

        Try

            If frmProg IsNot Nothing Then
                frmProg.initOne("Computing Volumes...", "Deriving DEM Difference", 0, 4, 1, 1)
            End If

            ' get the difference between the two
            Dim tempPath As String = GetTempDirectory()

            Dim bOk As Boolean = False
            ' check on the size
            If Not afterRaster Is Nothing Then
                Dim rastExt1 As clsExtent = inRaster.getExtent
                Dim cellSize As Double = inRaster.cellSize
                Dim prjStr1 As String = inRaster.dataProj
                Dim dt1 As DataType = inRaster.bandList(0).dataType
                Dim dNull1 As Double = inRaster.bandList(0).noDataValue
                Dim rastExt2 As clsExtent = afterRaster.getExtent
                Dim cellSize2 As Double = afterRaster.cellSize
                Dim prjStr2 As String = afterRaster.dataProj
                Dim dt2 As DataType = afterRaster.bandList(0).dataType
                Dim dNull2 As Double = afterRaster.bandList(0).noDataValue
                ' The rasters are compared by cell size and extent; any difference resamples both
                ' onto one common grid before subtracting.
                If Not cellSize = cellSize2 Or Not rastExt1.isEqual(rastExt2) Then
                    ' different sizes. Resample.
                    Dim rastExt3 As clsExtent
                    ' The common grid is the overlap of the two extents, or the first extent when
                    ' only the cell sizes differ, at inRaster's cell size.
                    If Not rastExt1.isEqual(rastExt2) Then
                        rastExt3 = rastExt1.intersect(rastExt2)
                    Else
                        rastExt3 = rastExt1
                    End If
                    sTempFile = RasterFileTools.ETR_GetTempRasterName("va", "")
                    sTempPath = tempPath & "\" & sTempFile
                    tempRaster4 = New clsRaster
                    ' Each resampling target is a single-band raster with its source's data type
                    ' and nodata, but both take inRaster's projection.
                    bRes = tempRaster4.createRaster(sTempPath, 1, rastExt3, cellSize, dt1, prjStr1, dNull1)
                    If Not bRes Then GoTo CleanUp
                    ' tempRaster4 receives inRaster resampled onto the common grid; a failure
                    ' jumps to CleanUp.
                    bRes = RasterResampler.ETR_ResampleRaster(inRaster, tempRaster4, CONST_DEFSAMP, frmProg)
                    If Not bRes Then GoTo CleanUp
                    ' From here inRaster refers to the resampled temporary raster. Both are taken
                    ' ByVal, so the caller's variables keep the rasters that it opened and closes.
                    inRaster = tempRaster4
                    sTempFile = RasterFileTools.ETR_GetTempRasterName("va", "")
                    sTempPath = tempPath & "\" & sTempFile
                    tempRaster5 = New clsRaster
                    bRes = tempRaster5.createRaster(sTempPath, 1, rastExt3, cellSize, dt2, prjStr1, dNull2)
                    If Not bRes Then GoTo CleanUp
                    bRes = RasterResampler.ETR_ResampleRaster(afterRaster, tempRaster5, CONST_DEFSAMP, frmProg)
                    If Not bRes Then GoTo CleanUp

                    ' get again
                    afterRaster = tempRaster5
                End If
            End If
            Dim numx0 As Integer, numy0 As Integer
            numx0 = inRaster.sizeX
            numy0 = inRaster.sizeY
            Dim band0 As OSGeo.GDAL.Band = inRaster.bandList(0).band
            Dim bType As OSGeo.GDAL.DataType
            Dim vMin As Double

            outRaster = New clsRaster
            ' Zone rasters are Int16 with -32768 as nodata, the same type and nodata that
            ' ETR_DefineRegions writes.
            bType = DataType.GDT_Int16
            vMin = Int16.MinValue

            sTempFile = RasterFileTools.ETR_GetTempRasterName("va", "")
            sTempPath = tempPath & "\" & sTempFile
            If frmProg IsNot Nothing Then
                frmProg.initOne("Computing Cut/Fill Volume...", "Deriving DEM Difference", 0, 4, 1, 2)
            End If
            If afterRaster Is Nothing Then
                ' The difference is inRaster minus the other surface, e.g. an elevation of 105
                ' over a level of 100 gives 5.
                tempRaster2 = ETR_RasterValueMath(inRaster, dLevel, sTempPath, "Minus", frmProg)
            Else
                tempRaster2 = ETR_RasterMath(inRaster, afterRaster, sTempPath, "Minus", frmProg)
            End If

            If frmProg IsNot Nothing Then
                frmProg.initOne("Defining Regions...", "Deriving DEM Difference", 0, 4, 1, 3)
            End If
            ' CUTFILL writes zones of positive differences straight to sRasterOut and FILLCUT
            ' zones of negative differences. BOTH builds each in a temporary raster and merges
            ' them into a new output, the CUTFILL zones taking precedence where both hold data.
            Select Case sOption
                Case "CUTFILL"
                    bRes = ETR_DefineRegions(tempRaster2, outRaster, sRasterOut, "CUTFILL", iZone, frmProg)
                    If Not bRes Then GoTo CleanUp

                Case "FILLCUT"
                    bRes = ETR_DefineRegions(tempRaster2, outRaster, sRasterOut, "FILLCUT", iZone, frmProg)
                    If Not bRes Then GoTo CleanUp

                Case "BOTH"
                    sTempFile = RasterFileTools.ETR_GetTempRasterName("va", "")
                    sTempPath = tempPath & "\" & sTempFile
                    tempRaster1 = New clsRaster
                    bRes = ETR_DefineRegions(tempRaster2, tempRaster1, sTempPath, "CUTFILL", iZone, frmProg)
                    If Not bRes Then GoTo CleanUp
                    sTempFile = RasterFileTools.ETR_GetTempRasterName("va", "")
                    sTempPath = tempPath & "\" & sTempFile
                    tempRaster3 = New clsRaster
                    bRes = ETR_DefineRegions(tempRaster2, tempRaster3, sTempPath, "FILLCUT", iZone, frmProg)
                    If Not bRes Then GoTo CleanUp

                    ' The merged output copies inRaster's grid with one Int16 band whose nodata is
                    ' -32768.
                    bRes = outRaster.createFromRaster(sRasterOut, inRaster, 1, vMin, bType)
                    If Not bRes Then GoTo CleanUp

                    bRes = ETR_MergeRasters(tempRaster1, tempRaster3, outRaster, frmProg)
                    If Not bRes Then GoTo CleanUp
            End Select

            If frmProg IsNot Nothing Then
                frmProg.initOne("Creating Statistics...", "Deriving DEM Difference", 0, 4, 1, 4)
            End If
            ' create statistic table and symbology
            bOk = ETR_CreateCutFillVat(outRaster, tempRaster2, frmProg)

CleanUp:
            ' Each temporary raster's dataset is disposed before its file is deleted; temporaries
            ' that were never created are skipped.
            If tempRaster4 IsNot Nothing AndAlso tempRaster4.dataset IsNot Nothing Then
                tempRaster4.dataset.Dispose()
                bRes = tempRaster4.deleteRaster()
            End If
            If tempRaster5 IsNot Nothing AndAlso tempRaster5.dataset IsNot Nothing Then
                tempRaster5.dataset.Dispose()
                tempRaster5.deleteRaster()
            End If
            If Not tempRaster2 Is Nothing Then
                tempRaster2.dataset.Dispose()
                bRes = tempRaster2.deleteRaster()
            End If
            If tempRaster1 IsNot Nothing AndAlso tempRaster1.dataset IsNot Nothing Then
                tempRaster1.dataset.Dispose()
                bRes = tempRaster1.deleteRaster()
            End If
            If tempRaster3 IsNot Nothing AndAlso tempRaster3.dataset IsNot Nothing Then
                tempRaster3.dataset.Dispose()
                bRes = tempRaster3.deleteRaster()
            End If
            Return bOk

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_RasterVolume", False)
            ' On an exception the partly built output is closed and its file deleted.
            If outRaster IsNot Nothing Then
                bRes = outRaster.CloseDataset()
                bRes = outRaster.deleteRaster()
            End If
            Return False
        End Try
    End Function
#End Region

#Region "Cut-fill analysis between two rasters"
    '' function ETR_CutFillRasterPg
    '' computes the cut fill from sample points
    ''
    Public Function ETR_CutFillRasterPg(ByRef inLayer As clsLayer, ByRef inRaster As clsRaster,
                                      ByRef outRaster As clsRaster,
                                      ByVal sRasterOut As String, ByVal sElField As String,
                                      ByRef frmProg As frmRun) As Boolean

        ' Cut/fill between inRaster and the features of inLayer. The features are burned by
        ' RasterConversions.ETR_FeaturesToRaster into a temporary raster on inRaster's grid, which
        ' is subtracted from inRaster; positive and negative differences become numbered regions
        ' that are merged into outRaster at sRasterOut and given an attribute table. Returns True
        ' only when every step before the table has succeeded and the table step has run.
        Dim bRes As Boolean
        Dim nx As Integer, ny As Integer
        Dim iZone As Short = 1
        Dim iZones(0, 0) As Short
        Dim tempRaster1 As clsRaster = Nothing
        Dim tempRaster2 As clsRaster = Nothing
        Dim tempRaster3 As clsRaster = Nothing
        Dim tempRaster4 As clsRaster = Nothing
        Dim tempRaster5 As clsRaster = Nothing
        Dim sTempFile As String
        Dim sTempPath As String
        Dim binit(0) As Boolean
        Dim noData As Double
        Dim bOk As Boolean = False

        Try

            If Not frmProg Is Nothing Then
                frmProg.initOne("Computing Cut/Fill Raster...", "Deriving Elevation Raster", 0, 5, 1, 1)
            End If

            nx = inRaster.sizeX : ny = inRaster.sizeY
            Dim band0 As OSGeo.GDAL.Band = inRaster.bandList(0).band
            Dim bType As OSGeo.GDAL.DataType
            Dim vMin As Double
            bType = DataType.GDT_Int16
            vMin = Int16.MinValue
            ' get the difference between the two
            Dim tempPath As String = GetTempDirectory()
            sTempFile = RasterFileTools.ETR_GetTempRasterName("va", "")
            sTempPath = tempPath & "\" & sTempFile
            tempRaster1 = New clsRaster
            Dim sPath As String
            ' The burn raster takes the data type of the sElField field; GDT_Unknown ends the
            ' function before any file is created.
            Dim dt1 As DataType = inLayer.getDataType(sElField)
            If dt1 = DataType.GDT_Unknown Then
                Return False
            End If
            ' Nodata is the smallest value of that type, e.g. -32768 for Int16.
            If dt1 = DataType.GDT_Float32 Then
                noData = Single.MinValue
            ElseIf dt1 = DataType.GDT_Int16 Then
                noData = Int16.MinValue
            ElseIf dt1 = DataType.GDT_Int32 Then
                noData = Integer.MinValue
            End If
            bRes = tempRaster1.createFromRaster(sTempPath, inRaster, 1, noData, dt1)
            If Not bRes Then Return False

            bRes = RasterConversions.ETR_FeaturesToRaster(inLayer, tempRaster1, False, frmProg)
            If Not bRes Then GoTo CleanUp

            If Not frmProg Is Nothing Then
                frmProg.initOne("Determine elevation difference...", "Deriving Elevation Raster", 0, 5, 1, 2)
            End If

            sTempFile = RasterFileTools.ETR_GetTempRasterName("va", "")
            sPath = tempPath & "\" & sTempFile
            ' Cells where either raster is nodata become nodata in the difference.
            tempRaster2 = ETR_RasterMath(inRaster, tempRaster1, sPath, "Minus", frmProg)

            If Not frmProg Is Nothing Then
                frmProg.initOne("Defining Regions...", "Deriving Elevation Raster", 0, 5, 1, 3)
            End If
            sTempFile = RasterFileTools.ETR_GetTempRasterName("va", "")
            sPath = tempPath & "\" & sTempFile
            tempRaster3 = New clsRaster
            ' The same iZone variable goes to both region calls, so FILLCUT zones are numbered
            ' after the CUTFILL ones.
            bRes = ETR_DefineRegions(tempRaster2, tempRaster3, sPath, "CUTFILL", iZone, frmProg)
            If Not bRes Then GoTo CleanUp
            tempRaster3.ComputeStats()

            sTempFile = RasterFileTools.ETR_GetTempRasterName("va", "")
            sPath = tempPath & "\" & sTempFile
            tempRaster4 = New clsRaster
            bRes = ETR_DefineRegions(tempRaster2, tempRaster4, sPath, "FILLCUT", iZone, frmProg)
            If Not bRes Then GoTo CleanUp
            tempRaster4.ComputeStats()

            If Not frmProg Is Nothing Then
                frmProg.initOne("Finding Cut/Fill...", "Deriving Elevation Raster", 0, 5, 1, 4)
            End If
            outRaster = New clsRaster
            bRes = outRaster.createFromRaster(sRasterOut, inRaster, 1, vMin, bType)
            If Not bRes Then GoTo CleanUp
            ' CUTFILL zones take precedence over FILLCUT zones wherever both hold data.
            bRes = ETR_MergeRasters(tempRaster3, tempRaster4, outRaster, frmProg)
            If Not bRes Then GoTo CleanUp

            If Not frmProg Is Nothing Then
                frmProg.initOne("Creating Statistics...", "Deriving Elevation Raster", 0, 5, 1, 5)
            End If
            ' create statistic table and symbology
            bRes = ETR_CreateCutFillVat(outRaster, tempRaster2, frmProg)
            bOk = True
CleanUp:

            ' Temporaries are disposed and deleted on both success and failure, since every
            ' failure jumps here.
            If tempRaster1 IsNot Nothing Then
                tempRaster1.dataset.Dispose()
                bRes = tempRaster1.deleteRaster()
            End If
            If tempRaster2 IsNot Nothing Then
                tempRaster2.dataset.Dispose()
                tempRaster2.deleteRaster()
            End If
            If tempRaster3 IsNot Nothing AndAlso tempRaster3.dataset IsNot Nothing Then
                tempRaster3.dataset.Dispose()
                bRes = tempRaster3.deleteRaster()
            End If
            If tempRaster4 IsNot Nothing AndAlso tempRaster4.dataset IsNot Nothing Then
                tempRaster4.dataset.Dispose()
                bRes = tempRaster4.deleteRaster()
            End If
            Return bOk

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_CutFillRasterPg", False)
            ETR_CutFillRasterPg = False
        End Try
    End Function
#End Region

    '' function ETR_CreateCutFillVat
    '' creates the color-coded Value-attribute-table
    ''
    Public Function ETR_CreateCutFillVat(ByVal inRaster As clsRaster, ByVal difRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        ' Sums the cell count and the negated difference for each zone of inRaster's band 0 and
        ' stores them, with area and volume, as the band's default raster attribute table.
        ' difRaster must share inRaster's grid, because both are read over the same rows and
        ' columns. Table rows are indexed by zone value.
        Dim colorVals(0) As Short
        Dim difVals(0) As Single
        Dim pixelVal As Single
        Dim iZone As Short
        Dim iProgress As Integer
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        ' get the boundaries of the region grid

        ' for every zone in the region grid, fill in the volume statistics in the output volume file
        Try
            If frmProg IsNot Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initBar("Please wait...", 0, iMax, iStep)
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            ' Rows per block are 4194304 \ numX, as in the other block loops.
            Dim blockSize As Integer = 4194304 \ numX
            Dim numTimes As Integer = numY \ blockSize

            Dim rBand As OSGeo.GDAL.Band = inRaster.bandList(0).band
            Dim rBandDif As OSGeo.GDAL.Band = difRaster.bandList(0).band
            Dim minVal As Double, maxVal As Double
            Dim hasVal As Integer

            ' The zone range comes from the band's stored minimum and maximum, which the region
            ' and merge functions compute with ComputeStats before this function is reached.
            rBand.GetMinimum(minVal, hasVal)
            rBand.GetMaximum(maxVal, hasVal)

            Dim cellSize As Double = inRaster.cellSize
            Dim cellArea As Double = cellSize * cellSize

            ' numZones is max - min + 1, and the arrays get numZones + 1 elements indexed directly
            ' by zone value. Example: zones 1 to 7 give numZones 7 and indices 0 to 7, so zone 7
            ' fits.
            Dim numZones As Integer = CInt(maxVal - minVal) + 1
            Dim zoneCount(numZones) As Integer
            Dim zoneVolume(numZones) As Single

            Dim lastVal As Long = 0
            Dim k As Integer, rowVal As Integer
            Dim minJ As Integer
            Dim rowCount As Integer
            Dim i As Integer, j As Integer
            Dim iPos As Integer
            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                minJ = k * blockSize
                rowCount = blockSize
                If minJ + rowCount > numY Then
                    rowCount = numY - minJ
                End If
                ReDim colorVals(numX * rowCount - 1)
                ReDim difVals(numX * rowCount - 1)
                ' Zone values are read as Short and differences as Single over the same rows.
                rBand.ReadRaster(0, minJ, numX, rowCount, colorVals, numX, rowCount, 0, 0)
                rBandDif.ReadRaster(0, minJ, numX, rowCount, difVals, numX, rowCount, 0, 0)

                For j = 0 To rowCount - 1
                    For i = 0 To numX - 1
                        ' get the pixel value of the zone grid and the cut-fill grid
                        '   cut is negative, fill is positive
                        iPos = i + j * numX
                        iZone = colorVals(iPos)
                        pixelVal = difVals(iPos)
                        ' Only positive zone values are counted; cells outside any zone hold
                        ' -32768 in the zone raster.
                        If iZone > 0 Then
                            zoneCount(iZone) = zoneCount(iZone) + 1
                            ' The difference is subtracted, so a zone whose surface lies above the
                            ' reference gets a negative volume.
                            zoneVolume(iZone) = zoneVolume(iZone) - pixelVal
                        End If
                    Next
                Next
                lastVal = lastVal + 1
            Next

            ' save to raster attribute table
            Dim savRat As New OSGeo.GDAL.RasterAttributeTable
            rowVal = savRat.CreateColumn("VALUE", OSGeo.GDAL.RATFieldType.GFT_Integer, OSGeo.GDAL.RATFieldUsage.GFU_MinMax)
            rowVal = savRat.CreateColumn("COUNT", OSGeo.GDAL.RATFieldType.GFT_Integer, OSGeo.GDAL.RATFieldUsage.GFU_PixelCount)
            savRat.CreateColumn("AREA", OSGeo.GDAL.RATFieldType.GFT_Real, OSGeo.GDAL.RATFieldUsage.GFU_Generic)
            savRat.CreateColumn("VOLUME", OSGeo.GDAL.RATFieldType.GFT_Real, OSGeo.GDAL.RATFieldUsage.GFU_Generic)
            rowVal = savRat.CreateColumn("CUT/FILL", OSGeo.GDAL.RATFieldType.GFT_String, OSGeo.GDAL.RATFieldUsage.GFU_Generic)
            savRat.SetRowCount(numZones + 1)

            rowVal = savRat.GetRowCount()
            Dim zCount As Integer, zArea As Double, zVol As Double
            For rowCount = 0 To numZones
                ' Example: a zone of 3 cells, each with difference 2.0, at cellSize 5 gives
                ' zoneVolume -6, area 3 × 25 = 75 and volume -150, labelled Cut.
                zCount = zoneCount(rowCount) : zVol = zoneVolume(rowCount) * cellArea : zArea = zCount * cellArea
                savRat.SetValueAsInt(rowCount, 0, rowCount)
                savRat.SetValueAsInt(rowCount, 1, zCount)
                savRat.SetValueAsDouble(rowCount, 2, zArea)
                savRat.SetValueAsDouble(rowCount, 3, zVol)
                ' A zero volume leaves the label empty.
                If zVol > 0 Then
                    savRat.SetValueAsString(rowCount, 4, "Fill")
                Else
                    If zVol < 0 Then
                        savRat.SetValueAsString(rowCount, 4, "Cut")
                    End If
                End If
            Next

            ' The table becomes the zone band's default attribute table; the status code is
            ' discarded into rowVal.
            rowVal = rBand.SetDefaultRAT(savRat)

            Return True
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_CreateCutFillVat", False)
            ETR_CreateCutFillVat = False
        End Try
    End Function

#Region "Merging rasters together"
    '' function ETR_MergeRasters
    '' merges grids together
    ''
    Public Function ETR_MergeRasters(ByRef aboveRaster As clsRaster, ByRef belowRaster As clsRaster,
                                        ByRef finalRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        ' Combines band 0 of two Int16 rasters into finalRaster block by block: a cell takes
        ' aboveRaster's value where it has data, otherwise belowRaster's, otherwise keeps
        ' finalRaster's current value. All three rasters are read over finalRaster's size, so they
        ' must share its grid.
        Dim bRes As Boolean
        Dim hband1 As OSGeo.GDAL.Band
        Dim hband2 As OSGeo.GDAL.Band
        Dim hband3 As OSGeo.GDAL.Band
        Dim nx As Integer
        Dim iProgress As Integer
        Dim minJ As Integer
        Dim rowCount As Integer
        Dim elevVals(0) As Short
        Dim oldVals(0) As Short
        Dim newVals(0) As Short
        Dim oVal As Short
        Dim pixVal As Double
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        ' finalRaster's nodata is used to test both source rasters, so all three are expected to
        ' share it, as the Int16 region rasters here do.
        Dim noData As Double = finalRaster.bandList(0).noDataValue

        Try
            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initBar("Please wait...", 0, iMax, iStep)
            End If

            Dim numX As Integer = finalRaster.sizeX
            Dim numY As Integer = finalRaster.sizeY
            ' Rows per block are 4194304 \ numX, as elsewhere.
            Dim blockSize As Integer = 4194304 \ numX
            Dim numTimes As Integer = numY \ blockSize

            hband1 = aboveRaster.bandList(0).band
            hband2 = belowRaster.bandList(0).band
            hband3 = finalRaster.bandList(0).band
            Dim lastVal As Long = 0
            For nx = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                minJ = nx * blockSize
                rowCount = blockSize
                If minJ + rowCount > numY Then
                    rowCount = numY - minJ
                End If
                ' finalRaster's current values are read too, so a cell with no data in either
                ' source keeps what finalRaster already holds.
                ReDim elevVals(numX * rowCount - 1), oldVals(numX * rowCount - 1), newVals(numX * rowCount - 1)
                hband1.ReadRaster(0, minJ, numX, rowCount, elevVals, numX, rowCount, 0, 0)
                hband2.ReadRaster(0, minJ, numX, rowCount, oldVals, numX, rowCount, 0, 0)
                hband3.ReadRaster(0, minJ, numX, rowCount, newVals, numX, rowCount, 0, 0)
                Dim jVal As Integer, iVal As Integer, iPos As Integer
                For jVal = 0 To rowCount - 1
                    For iVal = 0 To numX - 1
                        iPos = iVal + jVal * numX
                        pixVal = elevVals(iPos)
                        ' Example with nodata -32768: above -32768 and below 4 gives 4; above 2
                        ' and below 4 gives 2.
                        If pixVal <> noData Then
                            newVals(iPos) = elevVals(iPos)
                        Else
                            oVal = oldVals(iPos)
                            If oVal <> noData Then
                                newVals(iPos) = oldVals(iPos)
                            End If
                        End If
                    Next
                Next
                bRes = finalRaster.writeBlock(0, minJ, numX, rowCount, newVals)
                If Not bRes Then Return False
                lastVal = lastVal + 1
            Next

            ' Statistics are refreshed so later readers of the band's minimum and maximum, such as
            ' ETR_CreateCutFillVat, see the merged zones.
            Call finalRaster.ComputeStats()

            Return True

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_MergeRasters", False)
            ETR_MergeRasters = False
        End Try
    End Function
#End Region

    '' function ETR_DefineRegions
    '' defines cut-fill regions for the merged rasters to obtain the volumes
    '' should be used in conjunction with the cell statistics option
    ''                 - a region becomes a cut or fill based on what it was first
    Public Function ETR_DefineRegions(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByVal sRasterOut As String, ByVal sOption As String,
    ByRef iZone As Short, ByRef frmProg As frmRun) As Boolean
        ' Turns a difference raster into numbered regions: ETR_CreateMask marks cells of the sign
        ' sOption names, ETR_FloodZonesInteger numbers each connected group, and the numbers are
        ' written to a new Int16 raster at sRasterOut. iZone is read and advanced by reference, so
        ' numbering can continue across calls.
        Dim bRes As Boolean
        Dim iProgress As Integer
        Dim maskGrid(0, 0) As Short
        Dim i As Integer
        Dim j As Integer
        Dim iMax As Integer
        Dim inData(0) As Short
        Dim iStep As Integer = 1
        Dim iProg2 As Integer = 0
        Dim iPos As Integer

        Try
            ' A new clsRaster replaces the caller's object, since outRaster is passed by
            ' reference.
            outRaster = New clsRaster

            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initBar("Please wait...", 0, iMax, iStep)
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY

            ' create the mask grid
            bRes = ETR_CreateMask(inRaster, maskGrid, sOption, frmProg)
            ' maskGrid comes back sized columns by rows, with -1 on cells matching sOption and 0
            ' elsewhere.
            If Not bRes Then Return False
            Dim bType As DataType = DataType.GDT_Int16
            Dim vMin As Double = Int16.MinValue
            Dim bVals As Boolean = False

            ' create output raster
            bRes = outRaster.createFromRaster(sRasterOut, inRaster, 1, vMin, bType)
            ' The output copies inRaster's grid with one Int16 band and -32768 as nodata.
            If Not bRes Then Return False

            ' flood the grid and assign zone numbers to all regions of contiguous cells
            For i = 0 To numY - 1
                For j = 0 To numX - 1
                    ' Each cell still holding -1 starts a flood with the current iZone, after
                    ' which iZone is incremented, so each flood gets its own number and iZone ends
                    ' one past the last used. Example: starting at 1 with three floods leaves
                    ' iZone at 4. The flood takes column j first, then row i.
                    If maskGrid(j, i) = -1 Then
                        ' do flooding algorithm
                        bRes = ETR_FloodZonesInteger(maskGrid, j, i, iZone, -1)
                        iZone = CShort(iZone + 1)
                    End If
                Next
            Next

            ' A whole-grid Short buffer is used if it can be sized, otherwise the grid is written
            ' in row blocks.
            bRes = RasterFileTools.ETR_RedimShort(inData, numX, numY)
            If bRes Then
                Dim lastVal As Long = 0
                For i = 0 To numY - 1
                    If Not frmProg Is Nothing Then
                        iProgress = CInt(lastVal * 100 \ numY)
                        If iProgress - iProg2 >= iStep Then
                            iProg2 = (iProgress \ iStep) * iStep
                            frmProg.updateProgress("", iProg2.ToString() & " %", iProg2)
                        End If
                    End If
                    For j = 0 To numX - 1
                        iPos = j + i * numX
                        ' Zone numbers above 0 are written; every other cell, including unflooded
                        ' 0 cells, becomes -32768.
                        If maskGrid(j, i) > 0 Then
                            inData(iPos) = maskGrid(j, i)
                            bVals = True
                        Else
                            inData(iPos) = CShort(vMin)
                        End If
                    Next
                    lastVal = lastVal + 1
                Next
                bRes = outRaster.WriteShortBlock(inData)

            Else
                Dim blockSize As Integer = 4194304 \ numX
                Dim numTimes As Integer = numY \ blockSize
                Dim k As Integer, minJ As Integer, rowCount As Integer
                Dim lastVal As Long = 0

                For k = 0 To numTimes
                    If Not frmProg Is Nothing Then
                        If numTimes = 0 Then
                            iProgress = 50
                        Else
                            iProgress = CInt(lastVal * 100 \ numTimes)
                        End If
                        If iProgress - iProg2 >= iStep Then
                            iProg2 = (iProgress \ iStep) * iStep
                            frmProg.updateProgress("", iProg2.ToString() & " %", iProg2)
                        End If
                    End If
                    minJ = k * blockSize
                    rowCount = blockSize
                    If minJ + rowCount > numY Then
                        rowCount = numY - minJ
                    End If

                    ReDim inData(numX * rowCount - 1)

                    For i = minJ To minJ + rowCount - 1
                        For j = 0 To numX - 1
                            iPos = j + (i - minJ) * numX

                            If maskGrid(j, i) > 0 Then
                                inData(iPos) = maskGrid(j, i)
                                bVals = True
                            Else
                                inData(iPos) = CShort(vMin)
                            End If
                        Next
                    Next
                    bRes = outRaster.writeBlock(0, minJ, numX, rowCount, inData)
                    lastVal = lastVal + 1
                Next
            End If
            ' Statistics are computed only when at least one zone was written.
            If bVals Then
                bRes = outRaster.ComputeStats()
            End If

            Return True
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_DefineRegions", False)
            ETR_DefineRegions = False
        End Try
    End Function

    '' function ETR_FloodZonesInteger
    '' generates contiguous regions in the masking grid by flooding
    ''
    Public Function ETR_FloodZonesInteger(ByRef maskGrid(,) As Short, ByRef i As Integer, ByRef j As Integer, ByVal iZone As Short, ByVal iValue As Integer) As Boolean
        ' Span flood over maskGrid starting at column i, row j. ETR_SetCells returns the clsRange
        ' run of the starting cell, with Row, StartX and EndX, and each queued run checks every
        ' one of its columns in the rows above and below for cells still equal to iValue, queuing
        ' the runs ETR_SetCells returns for them. The queue is a List taken from index 0, so runs
        ' are handled in the order found.
        Dim qCell As New List(Of clsRange)
        Dim newCell As clsRange
        Dim thisCell As clsRange
        ' numY is the last row index of the grid, not a count, hence the <= test for the row
        ' below.
        Dim numY As Integer = UBound(maskGrid, 2)

        Try
            ' get the specifics for the given cell i, j
            thisCell = RasterFileTools.ETR_SetCells(maskGrid, i, j, iZone, iValue)

            ' add the current cell as a clsRange type to the queue
            If Not thisCell Is Nothing Then
                qCell.Add(thisCell)
            End If

            ' loop through the queue until everything has been processed
            Dim k As Integer
            Dim tempCell As clsRange
            Dim leftI As Integer, rightI As Integer

            Do While qCell.Count > 0
                ' get the coordinates for the current cell (top of the queue)
                tempCell = qCell(0)
                leftI = tempCell.Row - 1
                rightI = tempCell.Row + 1
                Dim leftJ As Integer = tempCell.StartX
                Dim rightJ As Integer = tempCell.EndX

                ' process the row above the cell
                For k = leftJ To rightJ

                    ' The row above exists only when leftI is at least 0.
                    If leftI >= 0 Then
                        If maskGrid(k, leftI) = iValue Then
                            newCell = RasterFileTools.ETR_SetCells(maskGrid, k, leftI, iZone, iValue)
                            If Not newCell Is Nothing Then : qCell.Add(newCell) : End If
                        End If
                    End If

                    ' process the row below the cell
                    If rightI <= numY Then
                        If maskGrid(k, rightI) = iValue Then
                            newCell = RasterFileTools.ETR_SetCells(maskGrid, k, rightI, iZone, iValue)
                            If Not newCell Is Nothing Then
                                qCell.Add(newCell)
                            End If
                        End If
                    End If
                Next

                ' remove the item at the top of the queue
                qCell.RemoveAt(0)
            Loop

            Return True
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_FloodZonesInteger", False)
            ETR_FloodZonesInteger = False
        End Try
    End Function

#Region "Raster math"
    '' function ETR_RasterValueMath
    '' Adds a value to a raster or subtracts it depending on the operator
    Public Function ETR_RasterValueMath(ByRef inRaster As clsRaster, ByVal dValue As Double, ByVal sRasterPath As String,
                                   ByVal op As String, ByRef frmProg As frmRun) As clsRaster
        ' Creates a Float32 raster at sRasterPath on inRaster's grid and fills it, block by block,
        ' with band 0 plus or minus dValue. Input nodata cells become Single.MinValue, the
        ' output's nodata. Returns the new raster after its statistics are computed, or Nothing
        ' after a logged exception.
        Dim bRes As Boolean
        Dim lastVal As Long
        Dim iProgress As Integer
        Dim cellValue As Single
        Dim difRast As New clsRaster
        Dim inData(0) As Single
        Dim outData(0) As Single
        Dim iPos As Integer
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initBar("Please wait...", 0, iMax, iStep)
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim hBand As OSGeo.GDAL.Band = inRaster.bandList(0).band
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim dataType As OSGeo.GDAL.DataType = OSGeo.GDAL.DataType.GDT_Float32
            Dim noDataOut As Double = Single.MinValue
            bRes = difRast.createFromRaster(sRasterPath, inRaster, 1, noDataOut, dataType)

            Dim blockSize As Integer = 4194304 \ numX
            Dim numTimes As Integer = numY \ blockSize

            Dim readBegin As Integer
            Dim rowCount As Integer
            Dim i As Integer, j As Integer, k As Integer
            lastVal = 0
            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                readBegin = k * blockSize
                rowCount = blockSize
                If readBegin + rowCount > numY Then
                    rowCount = numY - readBegin
                End If

                ReDim inData(numX * rowCount - 1), outData(numX * rowCount - 1)
                hBand.ReadRaster(0, readBegin, numX, rowCount,
                                    inData, numX, rowCount, 0, 0)
                For j = 0 To rowCount - 1
                    For i = 0 To numX - 1
                        iPos = i + j * numX
                        cellValue = inData(iPos)
                        ' Example: op Minus with dValue 100 turns 105 into 5. Only Add and Minus
                        ' are recognised; any other op leaves the cell at the buffer's initial 0.
                        If cellValue <> noData Then
                            If op = "Add" Then
                                outData(iPos) = CSng(inData(iPos) + dValue)
                            Else
                                If op = "Minus" Then
                                    outData(iPos) = CSng(inData(iPos) - dValue)
                                End If
                            End If
                        Else
                            outData(iPos) = CSng(noDataOut)
                        End If
                    Next
                Next

                ' Each block is written at the same rows it was read from.
                bRes = difRast.writeBlock(0, readBegin, numX, rowCount, outData)
                lastVal = lastVal + 1
            Next
            Call difRast.ComputeStats()
            ETR_RasterValueMath = difRast

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_RasterValueMath", False)
            ETR_RasterValueMath = Nothing
        End Try
    End Function

    '' function ETR_RasterMath
    '' gets the difference between two rasters given the subtraction raster. Also adds two rasters
    Public Function ETR_RasterMath(ByRef inRaster As clsRaster, ByRef subtractRaster As clsRaster, ByVal sRasterPath As String,
                                   ByVal op As String, ByRef frmProg As frmRun) As clsRaster
        ' Creates a Float32 raster at sRasterPath on inRaster's grid holding band 0 of inRaster
        ' plus or minus band 0 of subtractRaster, cell by cell. Both bands are read at the same
        ' rows and columns, so subtractRaster must be at least inRaster's size, with cells
        ' aligned.
        Dim bRes As Boolean
        Dim hBand As OSGeo.GDAL.Band
        Dim hBand2 As OSGeo.GDAL.Band
        Dim lastVal As Long
        Dim iProgress As Integer
        Dim numX As Integer
        Dim numY As Integer
        Dim obsVal As Single
        Dim subtractVal As Single
        Dim difRast As New clsRaster
        Dim inData(0) As Single, inData2(0) As Single, outData(0) As Single
        Dim iPos As Integer
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0
        Dim dataType As OSGeo.GDAL.DataType

        Try
            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initBar("Please wait...", 0, iMax, iStep)
            End If

            numX = inRaster.sizeX
            numY = inRaster.sizeY
            hBand = inRaster.bandList(0).band
            hBand2 = subtractRaster.bandList(0).band
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim noData2 As Double = subtractRaster.bandList(0).noDataValue
            dataType = OSGeo.GDAL.DataType.GDT_Float32
            Dim noDataOut As Double
            noDataOut = Single.MinValue
            bRes = difRast.createFromRaster(sRasterPath, inRaster, 1, noDataOut, dataType)

            Dim blockSize As Integer = 4194304 \ numX
            Dim numTimes As Integer = numY \ blockSize
            Dim i As Integer
            Dim j As Integer, k As Integer
            Dim rowCount As Integer
            Dim readBegin As Integer
            lastVal = 0
            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                readBegin = k * blockSize
                rowCount = blockSize
                If readBegin + rowCount > numY Then
                    rowCount = numY - readBegin
                End If

                ReDim inData(numX * rowCount - 1), inData2(numX * rowCount - 1), outData(numX * rowCount - 1)
                hBand.ReadRaster(0, readBegin, numX, rowCount,
                                    inData, numX, rowCount, 0, 0)
                hBand2.ReadRaster(0, readBegin, numX, rowCount,
                                         inData2, numX, rowCount, 0, 0)

                For j = 0 To rowCount - 1
                    For i = 0 To numX - 1
                        iPos = i + j * numX
                        obsVal = inData(iPos) : subtractVal = inData2(iPos)
                        ' A cell is computed only when neither input is nodata; otherwise it gets
                        ' Single.MinValue. Example: 105 minus 100 gives 5, while 105 minus a
                        ' nodata cell gives the output nodata.
                        If obsVal <> noData And subtractVal <> noData2 Then
                            If op = "Add" Then
                                outData(iPos) = inData(iPos) + inData2(iPos)
                            Else
                                If op = "Minus" Then
                                    outData(iPos) = inData(iPos) - inData2(iPos)
                                End If
                            End If
                        Else
                            outData(iPos) = CSng(noDataOut)
                        End If
                    Next
                Next
                bRes = difRast.writeBlock(0, readBegin, numX, rowCount, outData)
                lastVal = lastVal + 1
            Next
            ' Statistics are computed so later steps that read the band's range see this result.
            Call difRast.ComputeStats()
            ETR_RasterMath = difRast

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_RasterMath", False)
            ETR_RasterMath = Nothing
        End Try
    End Function
#End Region

    '' function ETR_RasterDiv
    '' either gets the ratio or the product of two rasters
    Public Function ETR_RasterDiv(ByRef inRaster As clsRaster, ByRef divRaster As clsRaster, ByVal op As String, ByRef frmProg As frmRun) As Boolean
        ' Divides or multiplies band 0 of inRaster by band 0 of divRaster and writes the result
        ' back into inRaster in place, block by block. outData holds the divisor values here
        ' rather than output. The input nodata is kept as the result's nodata. Returns the result
        ' of the last block write.
        Dim bRes As Boolean
        Dim rowCount As Integer
        Dim numTimes As Integer
        Dim i As Integer
        Dim j As Integer
        Dim nx As Integer
        Dim iProgress As Integer
        Dim readBegin As Integer
        Dim iPos As Integer
        Dim inData(0) As Single
        Dim outData(0) As Single
        Dim obsVal As Single
        Dim divVal As Single
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initStep("Performing Operation on two rasters", "Getting ratio or product of both rasters", 0, iMax, iStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            Dim noData As Double = inRaster.bandList(0).noDataValue
            Dim noData3 As Double = divRaster.bandList(0).noDataValue
            Dim noDataOut As Double = noData
            Dim blockSize As Integer = 4194304 \ numX
            numTimes = numY \ blockSize

            Dim lastVal As Long = 0
            For nx = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                readBegin = nx * blockSize
                rowCount = blockSize
                If readBegin + rowCount > numY Then
                    rowCount = numY - readBegin
                End If

                ReDim inData(numX * rowCount - 1), outData(numX * rowCount - 1)
                bRes = inRaster.readBlock(0, readBegin, numX, rowCount, inData)
                bRes = divRaster.readBlock(0, readBegin, numX, rowCount, outData)
                For j = 0 To rowCount - 1
                    For i = 0 To numX - 1
                        iPos = i + j * numX
                        obsVal = inData(iPos) : divVal = outData(iPos)
                        If obsVal <> noData And divVal <> noData3 Then
                            If op = "Ratio" Then
                                ' A zero divisor skips the cell, so it keeps its original value;
                                ' e.g. 6 over 3 gives 2, while 6 over 0 stays 6.
                                If divVal = 0 Then
                                    Continue For
                                End If
                                inData(iPos) = obsVal / divVal
                            Else
                                If op = "Product" Then
                                    inData(iPos) = obsVal * divVal
                                End If
                            End If
                        Else
                            inData(iPos) = CSng(noDataOut)
                        End If
                    Next
                Next

                ' The block overwrites the rows of inRaster it was read from.
                bRes = inRaster.writeBlock(0, readBegin, numX, rowCount, inData)
                lastVal = lastVal + 1
            Next
            ETR_RasterDiv = bRes

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_RasterDiv", False)
            ETR_RasterDiv = False
        End Try
    End Function

    '' function ETR_CreateMask
    '' create the mask grid for the current zone raster data
    '' the input raster grid MUST be a sample grid
    Public Function ETR_CreateMask(ByRef inRaster As clsRaster, ByRef maskGrid(,) As Short, ByVal sOption As String,
                               ByRef frmProg As frmRun) As Boolean
        ' Fills maskGrid, sized columns by rows, with -1 on cells whose difference value has the
        ' sign sOption asks for and 0 elsewhere; nodata cells stay 0. The band is read in row
        ' blocks, where rowCount is the first row of a block and offSet its height.
        Dim bRes As Boolean
        Dim rowCount As Integer
        Dim offSet As Integer
        Dim jOff As Integer
        Dim curCell As Single
        Dim iProgress As Integer
        Dim elevVals(0) As Single
        Dim jVal As Integer
        Dim iPos As Integer
        Dim dVal As Double
        Dim iMax As Integer
        Dim iStep As Integer = 1
        Dim iProg As Integer = 0

        Try
            If Not frmProg Is Nothing Then
                Call GetProgressSteps(100, iMax, iStep)
                frmProg.initBar("Please wait...", 0, iMax, iStep)
            End If

            Dim hBand As OSGeo.GDAL.Band
            Dim numX As Integer = inRaster.sizeX
            Dim numY As Integer = inRaster.sizeY
            ReDim maskGrid(numX - 1, numY - 1)
            hBand = inRaster.bandList(0).band
            Dim noDataVal As Double = inRaster.bandList(0).noDataValue

            Dim blockSize As Integer = 4194304 \ numX
            Dim numTimes As Integer = numY \ blockSize
            Dim lastVal As Long = 0
            Dim i As Integer, k As Integer
            For k = 0 To numTimes
                If Not frmProg Is Nothing Then
                    If numTimes = 0 Then
                        iProgress = 50
                    Else
                        iProgress = CInt(lastVal * 100 \ numTimes)
                    End If
                    If iProgress - iProg >= iStep Then
                        iProg = (iProgress \ iStep) * iStep
                        frmProg.updateProgress("", iProg.ToString() & " %", iProg)
                    End If
                End If
                ' Example: numX 1000 gives blocks of 4194 rows, so k 1 reads rows 4194 to 8387.
                rowCount = k * blockSize
                offSet = blockSize
                If rowCount + offSet > numY Then : offSet = numY - rowCount : End If

                ReDim elevVals(numX * offSet - 1)
                hBand.ReadRaster(0, rowCount, numX, offSet,
                                        elevVals, numX, offSet, 0, 0)
                jVal = rowCount * numX
                For jOff = 0 To offSet - 1
                    For i = 0 To numX - 1
                        iPos = i + jOff * numX
                        curCell = elevVals(iPos) : dVal = curCell
                        ' Select Case with the nodata value as the first case: a value equal to it
                        ' skips to the next column.
                        Select Case dVal
                            Case noDataVal
                                ' current value is noData
                                Continue For

                            Case Else
                                ' point value
                                If sOption = "CUTFILL" Then
                                    ' get Cut grid ( depth below current topog )
                                    If curCell > 0 Then
                                        ' CUTFILL marks positive differences and FILLCUT negative
                                        ' ones, so a zero difference is never marked. Example:
                                        ' values 3, -2 and 0 under CUTFILL give -1, 0 and 0.
                                        maskGrid(i, rowCount + jOff) = -1
                                    End If
                                ElseIf sOption = "FILLCUT" Then
                                    If curCell < 0 Then
                                        maskGrid(i, rowCount + jOff) = -1
                                    End If
                                End If
                        End Select
                    Next
                Next
                lastVal = lastVal + 1
            Next
            Return True

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & GetStackTrace(), "ETR_CreateMask", False)
            ETR_CreateMask = False
        End Try
    End Function

End Module
End Namespace
