' Finds cells with no lower neighbour in an elevation raster and builds a depression-filled copy
' of it. ETR_NoFlowAreas and ETR_InitElevation read the input raster, apply a per-cell function
' (ETR_CellNoFlow or ETR_CellInitElevation) over the eight neighbours given by the shared offset
' tables, and write one value per cell. ETR_FillDepressions first runs ETR_InitElevation into the
' output raster and reads that surface back. It then keeps lowering raised cells toward a
' neighbour plus a small slope-based drop, sweeping in eight alternating scan orders until a sweep
' changes nothing. The three raster routines work on the whole grid in memory when RasterFileTools
' can size the arrays. Otherwise they work on strips of at most 4194304 core cells, with one
' overlap line or column on each side where the grid continues.
Option Explicit On
Imports DormeRia

Namespace Hydrology
Module RasterFlowTools

    ''' <summary>
    ''' Column and row offsets of the eight neighbours, read together by index: entry 0 is east (+1,
    ''' 0), then clockwise through south-east, south, south-west, west, north-west, north and
    ''' north-east (+1, -1), with row numbers growing southward. Even indices are edge neighbours
    ''' and odd indices are diagonals, which is the pattern s_dblDistances follows, so these two
    ''' tables and s_dblDistances must be reordered together or not at all.
    ''' </summary>
    Private s_lColIndices() As Integer = New Integer() {1, 1, 0, -1, -1, -1, 0, 1}
    Private s_lRowIndices() As Integer = New Integer() {0, 1, 1, 1, 0, -1, -1, -1}

    ''' <summary>
    ''' Must stay above s_dblDistances: module field initialisers run in declaration order, so
    ''' moving this line below would leave it at 0.0 when the distance table is built and make every
    ''' diagonal distance zero.
    ''' </summary>
    Private s_dblDiagonal As Double = Math.Sqrt(2.0)
    ''' <summary>
    ''' Centre-to-centre distance to each neighbour in cell units, matching the offset tables: 1 for
    ''' the four edge neighbours and about 1.41421 for the four diagonals. ETR_FillDepressions
    ''' multiplies these by the cell size when it builds its per-direction minimum drop.
    ''' </summary>
    Private s_dblDistances() As Double = New Double() {1.0, s_dblDiagonal, 1.0, s_dblDiagonal, 1.0, s_dblDiagonal, 1.0, s_dblDiagonal}

    ''' <summary>
    ''' Starting value ETR_CellInitElevation gives every interior valid cell, so such cells begin
    ''' higher than any real elevation and can only be lowered by ETR_FillDepressions. Adding a drop
    ''' of well under one unit to Single.MaxValue rounds back to Single.MaxValue, so a neighbour
    ''' still at this value never lowers a cell.
    ''' </summary>
    Private s_fltMaximumElevationDrop As Single = Single.MaxValue
    ''' <summary>
    ''' Converts the slope angle in degrees used in ETR_FillDepressions into radians for Math.Tan.
    ''' </summary>
    Private s_dblDegreesToRadians As Double = Math.PI / 180.0

    ''' <summary>
    ''' Writes a flag per cell to outRaster: 1 where no neighbour is lower but one is level with the
    ''' cell, 2 where all eight are strictly higher, and outRaster's no-data value elsewhere. The
    ''' return counts flagged cells, not connected regions, so each cell of a level patch without a
    ''' lower exit adds 1. It returns -1 when a read or a strip write fails or an exception is
    ''' caught. frmProg may be Nothing, and then no progress is shown.
    ''' </summary>
    Public Function ETR_NoFlowAreas(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Integer
        'return number of no flow areas in DEM
        Dim lNumberOfNoFlowAreas As Integer = 0
        Dim lPercentDone As Integer
        Dim lOldPercentDone As Integer = 0
        Dim lPercentStep As Integer = 1
        ' lTarget is first handed to the progress setup and later reused as the strip counter of
        ' the fallback path, so its progress meaning does not carry into that path.
        Dim lTarget, lMultiplier As Integer
        Dim dblCellSize, dblInNoData, dblOutNoData As Double
        Dim bSuccess As Boolean
        Dim lInData(0) As Single
        Dim lOutData(0) As Integer
        Dim lValue As Integer
        Dim lIndex As Integer
        Dim lSizeX, lSizeY As Integer
        Dim lX, lY As Integer
        Dim lLinesRead As Long
        Dim fltNoDataValue As Single
        Dim lBlockHeight, lBlocksY As Integer
        Dim lBlocksRead As Long

        Try
            ' Progress display is optional: every later progress update is guarded by the same
            ' Nothing test. The multiplier of 100, lTarget and lPercentStep go to
            ' setProgMultiplier and then on to initStep, and DoEvents lets the form paint before
            ' the long per-cell loop starts.
            If Not frmProg Is Nothing Then
                lMultiplier = 100
                LogWriter.setProgMultiplier(lMultiplier, lTarget, lPercentStep)
                frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, lTarget, lPercentStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            ' Grid shape and cell size come from the input raster, and the no-data values come
            ' from band 0 of each raster. outRaster must match inRaster's size, since results are
            ' written with inRaster's width and height.
            lSizeX = inRaster.sizeX
            lSizeY = inRaster.sizeY
            dblCellSize = inRaster.cellSize
            dblInNoData = inRaster.bandList(0).noDataValue
            dblOutNoData = outRaster.bandList(0).noDataValue
            fltNoDataValue = Single.MaxValue

            ' Tries to size both arrays for the whole grid. If either sizing fails, the GoTo
            ' switches to the strip-by-strip path below, which holds only one strip at a time. The
            ' output array is Integer because it only stores the flags and the no-data value.
            bSuccess = RasterFileTools.ETR_RedimSingle(lInData, lSizeX, lSizeY)
            If bSuccess Then bSuccess = RasterFileTools.ETR_RedimInteger(lOutData, lSizeX, lSizeY)
            If Not bSuccess Then
                GoTo Err_RedimNoFlowAreas
            End If

            ' One read of the entire band into lInData in row-major order, so cell (x, y) sits at
            ' x + y * lSizeX, the layout ETR_CellNoFlow indexes.
            bSuccess = inRaster.readBlock(0, 0, lSizeX, lSizeY, lInData)
            If Not bSuccess Then
                ETR_NoFlowAreas = -1
                Exit Function
            End If

            ' lLinesRead tracks lY and feeds only the progress share.
            lLinesRead = 0
            For lY = 0 To lSizeY - 1
                If Not frmProg Is Nothing Then
                    ' Progress is the share of rows done. Example with lPercentStep 5 and an old
                    ' value of 10: at 13% nothing is redrawn; at 17% the bar moves and
                    ' lOldPercentDone snaps down to 15, the largest multiple of the step not above
                    ' the current percent.
                    lPercentDone = CInt(lLinesRead * 100 \ lSizeY)
                    If lPercentDone - lOldPercentDone >= lPercentStep Then
                        lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                        frmProg.updateProgress("", lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                    End If
                End If
                For lX = 0 To lSizeX - 1
                    'find if any grid cell adjacent to the current cell has a lower elevation
                    lValue = ETR_CellNoFlow(lX, lY, lInData, lSizeX, lSizeY, dblCellSize, dblInNoData, dblOutNoData)
                    lIndex = lX + (lY * lSizeX)

                    ' ETR_CellNoFlow returns CInt(dblOutNoData) for every cell that drains,
                    ' touches an edge or no-data, or cannot be judged, so any other value (1 or 2)
                    ' is a flagged cell and raises the count.
                    If lValue <> CInt(dblOutNoData) Then
                        lNumberOfNoFlowAreas = lNumberOfNoFlowAreas + 1
                    End If
                    lOutData(lIndex) = lValue
                Next
                lLinesRead = lLinesRead + 1
            Next

            ' The whole-grid result is written in one block at the origin, and the count is
            ' returned after it.
            bSuccess = outRaster.writeBlock(0, 0, lSizeX, lSizeY, lOutData)
            ETR_NoFlowAreas = lNumberOfNoFlowAreas
            Exit Function

Err_RedimNoFlowAreas:
            ' Drops the arrays that could not be sized before strip-sized buffers are allocated
            ' per strip.
            ReDim lInData(0)
            ReDim lOutData(0)
            ' Strip height keeps one strip's core at most 4194304 cells. Example: lSizeX 10000
            ' gives lBlockHeight 419, and lSizeY 1000 then gives lBlocksY 2. A width above 4194304
            ' makes lBlockHeight 0, the integer division on the next line throws, and the Catch
            ' returns -1.
            lBlockHeight = 4194304 \ lSizeX
            lBlocksY = lSizeY \ lBlockHeight
            lBlocksRead = 0

            ' Runs lBlocksY + 1 times so the remainder strip left by the integer division is
            ' covered. In the example above the strips start at rows 0, 419 and 838, and the last
            ' holds 162 rows.
            For lTarget = 0 To lBlocksY
                If Not frmProg Is Nothing Then
                    ' With a single strip lBlocksY is 0 and the share would divide by zero, so a
                    ' fixed 50% is shown instead. Otherwise the bar reaches 100% as the last strip
                    ' starts, since lBlocksRead then equals lBlocksY.
                    If lBlocksY = 0 Then
                        lPercentDone = 50
                    Else
                        lPercentDone = CInt(lBlocksRead * 100 \ lBlocksY)
                    End If

                    If lPercentDone - lOldPercentDone >= lPercentStep Then
                        lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                        frmProg.updateProgress("", lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                    End If
                End If

                ' First grid row of this strip's core. lBlockNumberLines is trimmed below when the
                ' strip reaches the bottom of the grid.
                Dim lBlockFirstLine As Integer = lTarget * lBlockHeight
                Dim lBlockNumberLines As Integer = lBlockHeight
                Dim lOffsetForDEMRead As Integer
                Dim lOffsetForDEMWrite As Integer
                Dim lDEMLinesToRead As Integer
                Dim lEnd As Integer

                ' description of what to do on block read
                If lBlockFirstLine <> 0 Then
                    ' A strip that does not start at row 0 also reads the row above its core.
                    ' Cells on its first core row then see their real northern neighbours instead
                    ' of being judged as grid-edge cells.
                    lOffsetForDEMWrite = 1
                Else
                    lOffsetForDEMWrite = 0
                End If

                ' The last strip is cut to the rows that remain and reads no row below, because
                ' none exists. Every other strip reads one extra row below its core for the same
                ' neighbour reason.
                If lBlockFirstLine + lBlockNumberLines >= lSizeY Then
                    lBlockNumberLines = lSizeY - lBlockFirstLine
                    lEnd = 0
                Else
                    lEnd = 1
                End If

                ' Worked example with lBlockHeight 419 and lSizeY 1000: the middle strip has core
                ' rows 419..837, starts reading at row 418 and reads 421 rows. The last strip has
                ' core rows 838..999, starts at row 837 and reads 163 rows.
                lOffsetForDEMRead = lBlockFirstLine - lOffsetForDEMWrite
                lDEMLinesToRead = lBlockNumberLines + lOffsetForDEMWrite + lEnd

                ' The input buffer holds the core plus its overlap rows. The output buffer holds
                ' only core rows, because only those are written.
                ReDim lInData(lSizeX * lDEMLinesToRead - 1)
                ReDim lOutData(lSizeX * lBlockNumberLines - 1)

                'read a block of the input file
                bSuccess = inRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lInData)
                ' A failed read stops at once with -1, and strips already written stay in
                ' outRaster.
                If Not bSuccess Then
                    ETR_NoFlowAreas = -1
                    Exit Function
                End If

                ' lY counts core rows, and adding lOffsetForDEMWrite maps it to the matching row
                ' of lInData. Passing lDEMLinesToRead as the height lets ETR_CellNoFlow treat only
                ' the true top and bottom of the grid as edges, so strip results match whole-grid
                ' results.
                For lY = 0 To lBlockNumberLines - 1
                    For lX = 0 To lSizeX - 1
                        'find if any grid cell adjacent to the current cell has a lower elevation
                        lValue = ETR_CellNoFlow(lX, lY + lOffsetForDEMWrite, lInData, lSizeX, lDEMLinesToRead, dblCellSize, dblInNoData, dblOutNoData)
                        ' The output index uses core-row numbering with no overlap offset, because
                        ' lOutData holds core rows only.
                        lIndex = lX + (lY * lSizeX)

                        If lValue <> CInt(dblOutNoData) Then
                            lNumberOfNoFlowAreas = lNumberOfNoFlowAreas + 1
                        End If
                        lOutData(lIndex) = lValue
                    Next
                Next

                ' Core rows go back to their own place in the grid, and the overlap rows read from
                ' the input are never written.
                bSuccess = outRaster.writeBlock(0, lBlockFirstLine, lSizeX, lBlockNumberLines, lOutData)
                If Not bSuccess Then
                    ETR_NoFlowAreas = -1
                    Exit Function
                End If
                ' Counted only after a successful write, so the progress shown at the start of a
                ' strip reflects finished strips.
                lBlocksRead = lBlocksRead + 1
            Next

            ETR_NoFlowAreas = lNumberOfNoFlowAreas
        Catch excep As Exception
            ' Any exception, such as an index out of range or the division by a zero strip height,
            ' is logged with the caller's stack trace and reported as -1.
            Dim bLogged As Boolean = LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetCallerStackTrace(), EmbeddedResources.GetString(14800), False)
            ETR_NoFlowAreas = -1
        End Try
    End Function

    'determine if there are no flow areas in DEM
    Public Function ETR_CellNoFlow(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double) As Integer
        ' Classifies one cell of a row-major buffer blockW wide and blockH tall. The result is
        ' CInt(outNoData) when the cell is no-data, any neighbour is no-data or outside the
        ' buffer, or some neighbour is strictly lower. Otherwise all eight neighbours are at least
        ' as high, and the result is 1 if one is level with the cell or 2 if all are higher.
        Dim lResult As Integer
        Dim lPosition As Integer
        Dim fltCellValue As Single
        Dim dblDistance As Double = Math.Sqrt(2.0)

        Try
            ' x and y are buffer coordinates, not grid coordinates, so callers working on a strip
            ' must add their overlap offset to y.
            lPosition = x + (y * blockW) 'collapse 2D index to 1D index
            fltCellValue = inData(lPosition)

            'verify that cell does not have nodata value
            If fltCellValue <> CSng(inNodata) Then
                Dim lColumn, lRow As Integer
                ' Tracks the largest value of cell minus neighbour. Only neighbours that are not
                ' lower get here, so every difference is zero or negative, and starting at
                ' Single.MinValue makes the first difference replace it.
                Dim fltMinimumElevationDrop As Single = Single.MinValue
                Dim fltValue As Single

                ' Visits neighbours in the east-then-clockwise order of the offset tables and
                ' leaves at the first neighbour that settles the answer as no-data, so later
                ' neighbours are not read.
                For lCell As Integer = 0 To 7
                    lColumn = x + s_lColIndices(lCell)
                    lRow = y + s_lRowIndices(lCell)
                    'skip cell if next to edge
                    If lColumn >= 0 And lColumn <= blockW - 1 Then
                        ' A neighbour outside the buffer on either axis makes this an edge cell,
                        ' and an edge cell is never flagged. For strip callers the buffer edge is
                        ' only the grid edge, because of the overlap rows.
                        If lRow >= 0 And lRow <= blockH - 1 Then
                            fltValue = inData(lColumn + (lRow * blockW))

                            ' A no-data neighbour also disqualifies the cell, the same case in
                            ' which ETR_CellInitElevation keeps a cell at its own elevation as an
                            ' outlet.
                            If fltValue = CSng(inNodata) Then
                                lResult = CInt(outNoData)
                                Exit For
                            End If

                            ' A strictly lower neighbour means the cell drains, so it is not a
                            ' no-flow cell. Equal neighbours fall through to the Else and are
                            ' remembered through the drop value.
                            If fltCellValue > fltValue Then
                                lResult = CInt(outNoData)
                                Exit For
                            Else
                                ' Example: a cell of 10 with neighbours 10, 11 and 12 gives
                                ' differences 0, -1 and -2, so the maximum ends at 0.
                                fltMinimumElevationDrop = Math.Max(fltCellValue - fltValue, fltMinimumElevationDrop)
                            End If
                        Else
                            lResult = CInt(outNoData)
                            Exit For
                        End If
                    Else
                        lResult = CInt(outNoData)
                        Exit For
                    End If
                Next

                ' lResult keeps its initial 0 when all eight neighbours pass, while every early
                ' exit set it to CInt(outNoData). This test tells the two cases apart as long as
                ' that value is not 0.
                If lResult <> outNoData Then
                    'no neighbor is lower than the cell, so assign a no-flow flag
                    If fltMinimumElevationDrop = 0.0F Then
                        ' A maximum difference of exactly 0 means at least one neighbour is level
                        ' with the cell: a flat with no lower exit gets 1. A cell of 10 with all
                        ' neighbours 11 or more ends at -1 and gets 2, a single-cell pit.
                        lResult = 1
                    Else
                        lResult = 2
                    End If
                End If
            Else
                ' A no-data input cell maps straight to the output no-data value without looking
                ' at its neighbours.
                lResult = CInt(outNoData)
            End If

            ETR_CellNoFlow = lResult
        Catch excep As Exception
            ' Any exception, such as an index outside inData, yields the no-data value, so the
            ' caller's scan carries on.
            ETR_CellNoFlow = CInt(outNoData)
        End Try
    End Function

    'function to initialize the elevations from DEM
    Public Function ETR_InitElevation(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        ' Writes the starting surface for depression filling to outRaster, one value per cell from
        ' ETR_CellInitElevation. Returns True when the final write succeeds, and False on a failed
        ' read or write or on an exception. ETR_FillDepressions calls this first and then reads
        ' the result back, so outRaster must be both writable and readable.
        Dim lPercentDone As Integer
        Dim lOldPercentDone As Integer = 0
        Dim lPercentStep As Integer = 1
        Dim lTarget, lMultiplier As Integer
        Dim dblCellSize, dblInNoData, dblOutNoData As Double
        Dim bSuccess As Boolean
        Dim lInData(0) As Single
        Dim fltValue As Single
        Dim lIndex As Integer
        Dim lSizeX, lSizeY As Integer
        Dim lX, lY As Integer
        Dim lLinesRead As Long
        Dim fltNoDataValue As Single
        Dim fltOutData(0) As Single
        Dim lBlockHeight, lBlocksY As Integer
        Dim lBlocksRead As Long

        Try
            If Not frmProg Is Nothing Then
                lMultiplier = 100
                LogWriter.setProgMultiplier(lMultiplier, lTarget, lPercentStep)
                frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, lTarget, lPercentStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            ' Uses the same sizes and no-data sources as ETR_NoFlowAreas. The output is Single
            ' here because interior cells hold Single.MaxValue.
            lSizeX = inRaster.sizeX
            lSizeY = inRaster.sizeY
            dblCellSize = inRaster.cellSize
            dblInNoData = inRaster.bandList(0).noDataValue
            dblOutNoData = outRaster.bandList(0).noDataValue
            fltNoDataValue = Single.MaxValue

            ' Both buffers are Single. A failed sizing jumps to the strip path, which gives the
            ' same values using input buffers that are lDEMLinesToRead rows tall.
            bSuccess = RasterFileTools.ETR_RedimSingle(lInData, lSizeX, lSizeY)
            If bSuccess Then bSuccess = RasterFileTools.ETR_RedimSingle(fltOutData, lSizeX, lSizeY)
            If Not bSuccess Then
                GoTo Err_RedimInitElevation
            End If

            ' A failed read returns False before anything is written.
            bSuccess = inRaster.readBlock(0, 0, lSizeX, lSizeY, lInData)
            If Not bSuccess Then
                ETR_InitElevation = False
                Exit Function
            End If

            lLinesRead = 0
            For lY = 0 To lSizeY - 1
                If Not frmProg Is Nothing Then
                    lPercentDone = CInt(lLinesRead * 100 \ lSizeY)
                    If lPercentDone - lOldPercentDone >= lPercentStep Then
                        lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                        frmProg.updateProgress("", lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                    End If
                End If
                For lX = 0 To lSizeX - 1
                    'initial elevation of the cell
                    fltValue = ETR_CellInitElevation(lX, lY, lInData, lSizeX, lSizeY, dblCellSize, dblInNoData, dblOutNoData)
                    ' Row-major index into the whole-grid output. Input and output share one
                    ' layout here, so lIndex equals the position ETR_CellInitElevation reads for
                    ' this cell.
                    lIndex = lX + (lY * lSizeX)
                    fltOutData(lIndex) = fltValue
                Next
                lLinesRead = lLinesRead + 1
            Next

            ' The write result becomes the return value, so a failed write is reported as False.
            bSuccess = outRaster.writeBlock(0, 0, lSizeX, lSizeY, fltOutData)
            ETR_InitElevation = bSuccess
            Exit Function

Err_RedimInitElevation:
            ReDim lInData(0)
            ReDim fltOutData(0)
            ' Strip fallback with the same sizing as ETR_NoFlowAreas; the worked example there
            ' shows how the strips and their overlap rows are laid out.
            lBlockHeight = 4194304 \ lSizeX
            lBlocksY = lSizeY \ lBlockHeight
            lBlocksRead = 0

            ' lBlocksY + 1 passes cover the remainder strip. Progress uses the same single-strip
            ' 50% rule as ETR_NoFlowAreas.
            For lTarget = 0 To lBlocksY
                If Not frmProg Is Nothing Then
                    If lBlocksY = 0 Then
                        lPercentDone = 50
                    Else
                        lPercentDone = CInt(lBlocksRead * 100 \ lBlocksY)
                    End If

                    If lPercentDone - lOldPercentDone >= lPercentStep Then
                        lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                        frmProg.updateProgress("", lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                    End If
                End If

                ' The overlap rows above and below the core keep a cell on a strip seam from being
                ' taken for a border cell. Without them every seam row would keep its own
                ' elevation and act as an outlet in ETR_FillDepressions.
                Dim lBlockFirstLine As Integer = lTarget * lBlockHeight
                Dim lBlockNumberLines As Integer = lBlockHeight
                Dim lOffsetForDEMRead As Integer
                Dim lOffsetForDEMWrite As Integer
                Dim lDEMLinesToRead As Integer
                Dim lEnd As Integer

                ' description of what to do on block read
                If lBlockFirstLine <> 0 Then
                    lOffsetForDEMWrite = 1
                Else
                    lOffsetForDEMWrite = 0
                End If

                If lBlockFirstLine + lBlockNumberLines >= lSizeY Then
                    lBlockNumberLines = lSizeY - lBlockFirstLine
                    lEnd = 0
                Else
                    lEnd = 1
                End If

                ' Example with lBlockHeight 419 and lSizeY 1000: the first strip has no row above,
                ' so it reads rows 0..419 (420 rows) for a core of rows 0..418.
                lOffsetForDEMRead = lBlockFirstLine - lOffsetForDEMWrite
                lDEMLinesToRead = lBlockNumberLines + lOffsetForDEMWrite + lEnd

                ' The input includes the overlap rows. The output holds only the core rows that
                ' writeBlock puts back at lBlockFirstLine.
                ReDim lInData(lSizeX * lDEMLinesToRead - 1)
                ReDim fltOutData(lSizeX * lBlockNumberLines - 1)

                'read a block of the input file
                bSuccess = inRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lInData)
                If Not bSuccess Then
                    ETR_InitElevation = False
                    Exit Function
                End If

                ' Core row lY is row lY + lOffsetForDEMWrite of lInData. The buffer height passed
                ' on is lDEMLinesToRead, so real overlap rows count as neighbours.
                For lY = 0 To lBlockNumberLines - 1
                    For lX = 0 To lSizeX - 1
                        'initial elevation of the cell
                        fltValue = ETR_CellInitElevation(lX, lY + lOffsetForDEMWrite, lInData, lSizeX, lDEMLinesToRead, dblCellSize, dblInNoData, dblOutNoData)
                        lIndex = lX + (lY * lSizeX)
                        fltOutData(lIndex) = fltValue
                    Next
                Next

                ' A failed strip write returns False at once, leaving earlier strips written and
                ' later ones untouched.
                bSuccess = outRaster.writeBlock(0, lBlockFirstLine, lSizeX, lBlockNumberLines, fltOutData)
                If Not bSuccess Then
                    ETR_InitElevation = False
                    Exit Function
                End If
                lBlocksRead = lBlocksRead + 1
            Next

            ETR_InitElevation = bSuccess
        Catch excep As Exception
            ' Exceptions are logged and reported as False, and ETR_FillDepressions then stops
            ' before filling.
            LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetCallerStackTrace(), EmbeddedResources.GetString(14831), False)
            ETR_InitElevation = False
        End Try
    End Function

    'initial elevation of a cell: the cell elevation at edges and next to nodata, otherwise the maximum value
    Public Function ETR_CellInitElevation(ByVal x As Integer, ByVal y As Integer, ByRef inData() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double) As Single
        ' fltMinimumElevationDrop holds the returned elevation, not a drop. Example on a 3 by 3
        ' buffer with every cell valid: the eight border cells keep their own values and only the
        ' centre becomes Single.MaxValue.
        Dim lPosition As Integer
        Dim fltCellElevation As Single
        Dim dblDistance As Double = Math.Sqrt(2.0)

        Try
            ' As in ETR_CellNoFlow, y is a buffer row, so strip callers pass the core row plus
            ' their overlap offset.
            lPosition = x + (y * blockW) 'collapse 2D index to 1D index
            fltCellElevation = inData(lPosition)
            Dim lColumn, lRow As Integer
            Dim fltMinimumElevationDrop As Single

            'verify that cell does not have nodata value
            If fltCellElevation <> CSng(inNodata) Then
                ' Starts at the shared Single.MaxValue. It is replaced by the cell's own elevation
                ' only when the loop finds a buffer edge or a no-data neighbour.
                fltMinimumElevationDrop = s_fltMaximumElevationDrop
                Dim fltValue As Single

                ' Stops at the first neighbour that makes the cell an outlet. When all eight pass,
                ' nothing changes and the cell stays at Single.MaxValue.
                For lCell As Integer = 0 To 7
                    lColumn = x + s_lColIndices(lCell)
                    lRow = y + s_lRowIndices(lCell)
                    'cell next to edge keeps its elevation
                    If lColumn >= 0 And lColumn <= blockW - 1 Then
                        ' A row or column outside the buffer puts the cell on the buffer border.
                        ' For strip callers that is only the grid border, because of the overlap
                        ' rows.
                        If lRow >= 0 And lRow <= blockH - 1 Then
                            fltValue = inData(lColumn + (lRow * blockW))
                            ' A no-data neighbour makes this cell an outlet too, so the filled
                            ' surface can drain into no-data areas as well as off the grid border.
                            If fltValue = CSng(inNodata) Then
                                fltMinimumElevationDrop = fltCellElevation
                                Exit For
                            End If
                        Else
                            fltMinimumElevationDrop = fltCellElevation
                            Exit For
                        End If
                    Else
                        fltMinimumElevationDrop = fltCellElevation
                        Exit For
                    End If
                Next
            Else
                ' No-data cells carry outRaster's no-data value converted to Single.
                ' ETR_FillDepressions only works on cells whose output is above their input, so it
                ' leaves these alone unless outRaster's no-data value is above inRaster's.
                fltMinimumElevationDrop = CSng(outNoData)
            End If

            ETR_CellInitElevation = fltMinimumElevationDrop
        Catch excep As Exception
            'not be possible unless a grid cell value is accessed
            'that is outside of the range of grid cell values
            ETR_CellInitElevation = CInt(outNoData)
        End Try
    End Function

    'entry point
    'function to fill depressions in DEM so water can flow
    ' downhill from any cell in the elevation grid
    Public Function ETR_FillDepressions(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean

        ' Works in two stages. ETR_InitElevation writes the raised starting surface, then repeated
        ' sweeps lower each raised cell either back to its DEM value, when that already sits a
        ' minimum drop above some neighbour, or to that neighbour plus the drop. The filled value
        ' never falls below the input DEM. Returns True when the last write succeeds, and False on
        ' any failed step or exception.
        Dim lPercentDone As Integer
        Dim lOldPercentDone As Integer = 0
        Dim lPercentStep As Integer = 1
        Dim lTarget, lMultiplier As Integer

        Dim bSuccess As Boolean
        Dim lIterationNumber As Integer
        Dim lNumberCellsChanged As Integer
        ' Minimum slope in degrees, 0.001, that a lowered cell keeps toward the neighbour it
        ' drains into.
        Dim dblNoise As Double = 0.001
        ' Drops for directions 0 to 7 are filled in the loop below.
        Dim fltDrop(8) As Single
        Dim lPosition As Integer
        Dim lIndex As Integer
        Dim bIterationModifiedDEM As Boolean
        Dim dCellSize As Double
        Dim dblInNoData As Double
        Dim dblOutNoData As Double
        Dim lInData(0) As Single
        Dim lOutData(0) As Single
        Dim lColumn As Integer
        Dim lRow As Integer
        Dim fltNeighborCellValue As Single
        Dim fltNeighborOutValue As Single
        Dim fltCellValuePlusDrop As Single
        Dim fltCellValue As Single
        Dim lCellRow As Integer
        Dim lCellColumn As Integer
        Dim lSizeX, lSizeY As Integer
        Dim fltMaximumDrop As Single
        Dim fltTotalDrop As Single
        Dim lNumberChanges As Integer
        Dim lNeighborCell As Integer
        Dim lBlocksRead As Long
        Dim lBlockHeight, lBlocksY As Integer
        Dim lBlockWidth, lBlocksX As Integer
        Dim lOffsetForDEMWrite, lEnd As Integer
        Dim lOffsetForColumnWrite, lColumnEnd As Integer

        Try
            If Not frmProg Is Nothing Then
                lMultiplier = 100
                LogWriter.setProgMultiplier(lMultiplier, lTarget, lPercentStep)
                frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, lTarget, lPercentStep)
                frmProg.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            ' Writes the starting surface to outRaster first. Everything below reads outRaster
            ' back, so this step must finish before lOutData is read.
            bSuccess = ETR_InitElevation(inRaster, outRaster, frmProg)
            If Not bSuccess Then
                ETR_FillDepressions = False
                Exit Function
            End If

            'store DEM information
            lSizeX = inRaster.sizeX
            lSizeY = inRaster.sizeY
            dCellSize = inRaster.cellSize
            dblInNoData = inRaster.bandList(0).noDataValue
            dblOutNoData = outRaster.bandList(0).noDataValue

            'initialize value to be as large or larger than the largest difference
            'between two cells
            fltMaximumDrop = Single.MaxValue
            'initialize boolean value as to determine if any change has been made
            bIterationModifiedDEM = False
            'initialize iteration count
            lIterationNumber = 0
            fltTotalDrop = 0.001
            'initialize number of changes made in iteration
            lNumberCellsChanged = 0
            lNumberChanges = 0

            ' The drop toward neighbour i is tan(0.001 degrees) × distance × cell size. Example
            ' with cell size 30: tan(0.001 degrees) is about 0.00001745, so an edge neighbour
            ' needs about 0.000524 and a diagonal about 0.000740.
            For lNeighborCell = 0 To 7
                'minimum drop towards each neighbor
                'fltDrop = ( ElevationDifferencePerMeter*[Cell Distance] )
                fltDrop(lNeighborCell) = CSng(Math.Tan(dblNoise * s_dblDegreesToRadians) * s_dblDistances(lNeighborCell) * dCellSize)
            Next

            ' Whole-grid path when both arrays can be sized. Otherwise control falls past End If
            ' into the strip path, with no GoTo.
            bSuccess = RasterFileTools.ETR_RedimSingle(lInData, lSizeX, lSizeY)
            If bSuccess Then bSuccess = RasterFileTools.ETR_RedimSingle(lOutData, lSizeX, lSizeY)
            If bSuccess Then
                ' The input DEM and the starting surface are read in full. Every sweep updates
                ' lOutData in place, and only the final write puts it back.
                bSuccess = inRaster.readBlock(0, 0, lSizeX, lSizeY, lInData)
                If Not bSuccess Then
                    ETR_FillDepressions = False
                    Exit Function
                End If
                bSuccess = outRaster.readBlock(0, 0, lSizeX, lSizeY, lOutData)
                If Not bSuccess Then
                    ETR_FillDepressions = False
                    Exit Function
                End If

                ' Each pass makes up to eight sweeps in different scan orders and checks after
                ' every sweep whether anything changed. Cells visited later in a sweep read a
                ' lowered value straight away, so a change crosses the grid in one sweep when it
                ' moves with the scan but only one cell per sweep against it. Alternating the
                ' orders lets changes in every direction spread quickly.
                Do
                    'initialize a variable to determine if any changes
                    'are made to the out grid
                    bIterationModifiedDEM = False
                    'increment iteration counter
                    lIterationNumber = lIterationNumber + 1
                    'initialize number of changes made in iteration to 0
                    lNumberCellsChanged = 0
                    lNumberChanges = 0
                    ' lOldPercentDone and lBlocksRead restart for every sweep, so each sweep moves
                    ' the bar from 0 to 100 while the iteration number in the label keeps rising.
                    lOldPercentDone = 0
                    lBlocksRead = 0

                    'rows from north to south, columns from west to east
                    For lCellRow = 0 To lSizeY - 1
                        If Not frmProg Is Nothing Then
                            ' lBlocksRead counts finished rows here, so the share is rows done
                            ' over lSizeY.
                            lPercentDone = CInt(lBlocksRead * 100 \ lSizeY)
                            If lPercentDone - lOldPercentDone >= lPercentStep Then
                                lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                                frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                            End If
                        End If

                        ' West to east inside each row: a cell lowered at column c is seen at once
                        ' by column c + 1 and by the next row.
                        For lCellColumn = 0 To lSizeX - 1
                            'get index into 1D array based on 2D coordinates
                            lPosition = lCellColumn + (lCellRow * lSizeX) 'collapse 2D index to 1D index

                            'get input and output grid elevation
                            fltCellValue = lInData(lPosition) 'dem
                            ' Input elevation and current filled value of the cell. Only cells
                            ' whose filled value is still above the input are worked on; a cell at
                            ' its input value is final and is never raised again.
                            fltCellValuePlusDrop = lOutData(lPosition) 'fel

                            'compare input to output grid values
                            If fltCellValuePlusDrop > fltCellValue Then
                                'output grid is higher than input so try to lower it
                                lNumberChanges = lNumberChanges + 1
                                ' Cells reaching this loop are never next to no-data:
                                ' ETR_InitElevation left such cells at their own elevation, so
                                ' they fail the test above. The neighbours tested are therefore
                                ' valid cells, either already lowered or still at Single.MaxValue.
                                For lNeighborCell = 0 To 7
                                    'perform a 3 by 3 search for nearest neighbor
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)

                                    'skip all cells outside of the grid
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        ' Neighbours beyond the grid are skipped. Border cells
                                        ' never reach this loop, since ETR_InitElevation set them
                                        ' to their input value.
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            'get index into dem cell to be tested
                                            lIndex = lColumn + (lRow * lSizeX)

                                            'get elevation value into dem cell to be tested
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)

                                            ' Diagonal neighbours need the larger drop because
                                            ' their centres are farther away.
                                            fltTotalDrop = fltDrop(lNeighborCell)

                                            ' Two tests in order. If the input already sits at
                                            ' least one drop above the neighbour's filled value,
                                            ' the cell drains at its own height and returns to it;
                                            ' otherwise a filled value above neighbour plus drop
                                            ' is lowered to that. Example with drop 0.000524:
                                            ' input 100 and filled Single.MaxValue, a neighbour at
                                            ' 100.2 lowers it to 100.200524, then a later
                                            ' neighbour at 99.5 passes the first test and the cell
                                            ' returns to 100.
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                'cell drains with its own elevation
                                                lOutData(lPosition) = fltCellValue
                                                ' The local copy follows the array so the remaining
                                                ' neighbours compare against the new value. After
                                                ' this branch the second test cannot pass again for
                                                ' this cell.
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                'cell is lowered to drain into the neighbor
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                ' The lowered value is above the input, since the
                                                ' first test just failed, so the cell stays in play
                                                ' for later sweeps.
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        ' One more row finished for the progress share.
                        lBlocksRead = lBlocksRead + 1
                    Next

                    ' Stops as soon as one full sweep changes no cell, even when that is the first
                    ' of the eight.
                    If Not bIterationModifiedDEM Then Exit Do
                    ' The flag and counters restart before the next sweep, so the exit test after
                    ' it sees only that sweep's changes.
                    bIterationModifiedDEM = False
                    lIterationNumber = lIterationNumber + 1
                    lNumberCellsChanged = 0
                    lNumberChanges = 0
                    lOldPercentDone = 0
                    lBlocksRead = 0

                    'columns from west to east, rows from north to south
                    For lCellColumn = 0 To lSizeX - 1
                        ' Column-major order carries a lowering down the whole length of a column
                        ' in one sweep. The index formula and the update rule are unchanged; only
                        ' the visiting order differs.
                        If Not frmProg Is Nothing Then
                            ' Progress here is columns done over lSizeX.
                            lPercentDone = CInt(lBlocksRead * 100 \ lSizeX)
                            If lPercentDone - lOldPercentDone >= lPercentStep Then
                                lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                                frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                            End If
                        End If

                        For lCellRow = 0 To lSizeY - 1
                            ' Memory stays row-major even though columns are walked first, so
                            ' consecutive cells visited here are lSizeX apart.
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            ' From here on the neighbour tests match the first sweep exactly. A
                            ' change to the rule must be made in all eight whole-grid sweeps and
                            ' all eight strip sweeps to keep results consistent.
                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        lBlocksRead = lBlocksRead + 1
                    Next

                    If Not bIterationModifiedDEM Then Exit Do
                    bIterationModifiedDEM = False
                    lIterationNumber = lIterationNumber + 1
                    lNumberCellsChanged = 0
                    lNumberChanges = 0
                    lOldPercentDone = 0
                    lBlocksRead = 0

                    'rows from north to south, columns from east to west
                    For lCellRow = 0 To lSizeY - 1
                        If Not frmProg Is Nothing Then
                            lPercentDone = CInt(lBlocksRead * 100 \ lSizeY)
                            If lPercentDone - lOldPercentDone >= lPercentStep Then
                                lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                                frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                            End If
                        End If

                        ' The reversed column loop spreads lowering from east to west along rows,
                        ' the direction in which the first sweep moves only one cell at a time.
                        For lCellColumn = lSizeX - 1 To 0 Step -1
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        lBlocksRead = lBlocksRead + 1
                    Next

                    If Not bIterationModifiedDEM Then Exit Do
                    bIterationModifiedDEM = False
                    lIterationNumber = lIterationNumber + 1
                    lNumberCellsChanged = 0
                    lNumberChanges = 0
                    lOldPercentDone = 0
                    lBlocksRead = 0

                    'columns from west to east, rows from south to north
                    For lCellColumn = 0 To lSizeX - 1
                        If Not frmProg Is Nothing Then
                            lPercentDone = CInt(lBlocksRead * 100 \ lSizeX)
                            If lPercentDone - lOldPercentDone >= lPercentStep Then
                                lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                                frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                            End If
                        End If

                        ' Rows run bottom up inside each column, so a lowering that starts near
                        ' the south border climbs a whole column in one sweep.
                        For lCellRow = lSizeY - 1 To 0 Step -1
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        lBlocksRead = lBlocksRead + 1
                    Next

                    If Not bIterationModifiedDEM Then Exit Do
                    bIterationModifiedDEM = False
                    lIterationNumber = lIterationNumber + 1
                    lNumberCellsChanged = 0
                    lNumberChanges = 0
                    lOldPercentDone = 0
                    lBlocksRead = 0

                    'rows from south to north, columns from west to east
                    For lCellRow = lSizeY - 1 To 0 Step -1
                        ' Rows are taken from the south border upward. Progress still counts rows
                        ' done, so it rises from 0 even though the row numbers fall.
                        If Not frmProg Is Nothing Then
                            lPercentDone = CInt(lBlocksRead * 100 \ lSizeY)
                            If lPercentDone - lOldPercentDone >= lPercentStep Then
                                lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                                frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                            End If
                        End If

                        For lCellColumn = 0 To lSizeX - 1
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        lBlocksRead = lBlocksRead + 1
                    Next

                    If Not bIterationModifiedDEM Then Exit Do
                    bIterationModifiedDEM = False
                    lIterationNumber = lIterationNumber + 1
                    lNumberCellsChanged = 0
                    lNumberChanges = 0
                    lOldPercentDone = 0
                    lBlocksRead = 0

                    'columns from east to west, rows from north to south
                    For lCellColumn = lSizeX - 1 To 0 Step -1
                        ' Columns from the east border westward, each read top to bottom, carry
                        ' changes both west and south in one sweep.
                        If Not frmProg Is Nothing Then
                            lPercentDone = CInt(lBlocksRead * 100 \ lSizeX)
                            If lPercentDone - lOldPercentDone >= lPercentStep Then
                                lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                                frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                            End If
                        End If

                        For lCellRow = 0 To lSizeY - 1
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        lBlocksRead = lBlocksRead + 1
                    Next

                    If Not bIterationModifiedDEM Then Exit Do
                    bIterationModifiedDEM = False
                    lIterationNumber = lIterationNumber + 1
                    lNumberCellsChanged = 0
                    lNumberChanges = 0
                    lOldPercentDone = 0
                    lBlocksRead = 0

                    'rows from south to north, columns from east to west
                    For lCellRow = lSizeY - 1 To 0 Step -1
                        If Not frmProg Is Nothing Then
                            lPercentDone = CInt(lBlocksRead * 100 \ lSizeY)
                            If lPercentDone - lOldPercentDone >= lPercentStep Then
                                lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                                frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                            End If
                        End If

                        ' Both loops run backwards, the exact reverse of the first sweep, so a
                        ' change moves north-west across the grid in one pass.
                        For lCellColumn = lSizeX - 1 To 0 Step -1
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        lBlocksRead = lBlocksRead + 1
                    Next

                    If Not bIterationModifiedDEM Then Exit Do
                    bIterationModifiedDEM = False
                    lIterationNumber = lIterationNumber + 1
                    lNumberCellsChanged = 0
                    lNumberChanges = 0
                    lOldPercentDone = 0
                    lBlocksRead = 0

                    'columns from east to west, rows from south to north
                    For lCellColumn = lSizeX - 1 To 0 Step -1
                        If Not frmProg Is Nothing Then
                            lPercentDone = CInt(lBlocksRead * 100 \ lSizeX)
                            If lPercentDone - lOldPercentDone >= lPercentStep Then
                                lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                                frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                            End If
                        End If

                        ' Last of the eight orders, the reverse of the second. After it the Do
                        ' loop starts again from the first order if this sweep changed anything.
                        For lCellRow = lSizeY - 1 To 0 Step -1
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        lBlocksRead = lBlocksRead + 1
                    Next

                    ' The Loop line has no condition of its own, so this test is the only exit
                    ' after the eighth sweep.
                    If Not bIterationModifiedDEM Then Exit Do
                Loop

                ' The filled surface reaches outRaster only here, and the success of this write is
                ' the return value.
                bSuccess = outRaster.writeBlock(0, 0, lSizeX, lSizeY, lOutData)
                ETR_FillDepressions = bSuccess
                Exit Function
            End If

            'grid does not fit into memory, process it in blocks
            ReDim lInData(0)
            ReDim lOutData(0)
            ' Strip fallback. Row strips use the height rule of ETR_InitElevation, and column
            ' strips use the mirrored rule on the height, so each core holds at most 4194304
            ' cells. Example for 2000 columns by 5000 rows: row strips of 2097 rows start at rows
            ' 0, 2097 and 4194 (the last 806 rows), and column strips of 838 columns start at
            ' columns 0, 838 and 1676 (the last 324 columns).
            lBlockHeight = 4194304 \ lSizeX
            lBlocksY = lSizeY \ lBlockHeight
            ' A grid taller than 4194304 rows makes lBlockWidth 0, and the division on the next
            ' line throws into the Catch.
            lBlockWidth = 4194304 \ lSizeY
            lBlocksX = lSizeX \ lBlockWidth

            ' Each pass runs eight strip sweeps, alternating row strips and column strips in the
            ' same eight scan orders as the whole-grid path. Every strip is re-read from
            ' outRaster, so it works on the values left by the strips and sweeps before it.
            Do
                lIterationNumber = lIterationNumber + 1
                lBlocksRead = 0
                lOldPercentDone = 0
                bIterationModifiedDEM = False
                lNumberCellsChanged = 0
                lNumberChanges = 0

                'row blocks from north to south, columns from west to east
                For lTarget = 0 To lBlocksY
                    ' Progress is strips done over lBlocksY, with the fixed 50% when there is a
                    ' single strip.
                    If Not frmProg Is Nothing Then
                        If lBlocksY = 0 Then
                            lPercentDone = 50
                        Else
                            lPercentDone = CInt(lBlocksRead * 100 \ lBlocksY)
                        End If

                        If lPercentDone - lOldPercentDone >= lPercentStep Then
                            lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                            frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                        End If
                    End If

                    ' Strip layout follows ETR_InitElevation, including one overlap row above and
                    ' below wherever the grid continues.
                    Dim lBlockFirstLine As Integer = lTarget * lBlockHeight
                    Dim lBlockNumberLines As Integer = lBlockHeight
                    Dim lOffsetForDEMRead As Integer
                    Dim lDEMLinesToRead As Integer

                    ' description of what to do on block read
                    If lBlockFirstLine <> 0 Then
                        lOffsetForDEMWrite = 1
                    Else
                        lOffsetForDEMWrite = 0
                    End If

                    If lBlockFirstLine + lBlockNumberLines >= lSizeY Then
                        lBlockNumberLines = lSizeY - lBlockFirstLine
                        lEnd = 0
                    Else
                        lEnd = 1
                    End If

                    ' Example with 2097-row strips on 5000 rows: the middle strip has core rows
                    ' 2097..4193, starts reading at row 2096 and reads 2099 rows.
                    lOffsetForDEMRead = lBlockFirstLine - lOffsetForDEMWrite
                    lDEMLinesToRead = lBlockNumberLines + lOffsetForDEMWrite + lEnd

                    ' Both buffers include the overlap rows here, unlike ETR_InitElevation,
                    ' because the whole read region is written back to outRaster after the strip
                    ' is swept.
                    ReDim lInData(lSizeX * lDEMLinesToRead - 1)
                    ReDim lOutData(lSizeX * lDEMLinesToRead - 1)

                    'read a block of the input file into the box of interest
                    bSuccess = inRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lInData)
                    ' A failed read of either raster ends the function with False. Strips already
                    ' written keep their lowered values.
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    'read a block of the output file output grid
                    bSuccess = outRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    ' Only core rows are updated; the overlap rows serve as neighbours and keep
                    ' the values read from outRaster.
                    For lCellRow = lOffsetForDEMWrite To lOffsetForDEMWrite + lBlockNumberLines - 1
                        For lCellColumn = 0 To lSizeX - 1
                            ' Positions are relative to the strip buffer, whose width is the full
                            ' grid width.
                            lPosition = lCellColumn + (lCellRow * lSizeX) 'collapse 2D index to 1D index
                            fltCellValue = lInData(lPosition) 'elevation
                            fltCellValuePlusDrop = lOutData(lPosition) 'filled elevation

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)

                                    ' Generalized check for when block is not the entire DEM
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        ' Neighbours are bounded by the strip buffer, so the first
                                        ' and last strips see the real top and bottom of the grid,
                                        ' while seam rows see the overlap rows.
                                        If lRow >= 0 And lRow <= lDEMLinesToRead - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX) 'collapse 2D index to 1D index

                                            'get elevation value into dem cell to be tested
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)

                                            'get minimum drop towards the neighbor
                                            fltTotalDrop = fltDrop(lNeighborCell)

                                            ' Same two tests as in the whole-grid sweeps, applied
                                            ' to values that include every strip already written
                                            ' in this and earlier sweeps.
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    ' Writes the whole buffer back at the read offset, overlap rows included.
                    ' Those rows still hold the values just read, so rewriting them leaves the
                    ' neighbouring strips as they were.
                    bSuccess = outRaster.writeBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If
                    lBlocksRead = lBlocksRead + 1
                Next

                ' Counters restart for the next sweep, and lIterationNumber only numbers sweeps
                ' for the progress label.
                lIterationNumber = lIterationNumber + 1
                lBlocksRead = 0
                lOldPercentDone = 0
                bIterationModifiedDEM = False
                lNumberCellsChanged = 0
                lNumberChanges = 0

                'column blocks from west to east, rows from north to south
                For lTarget = 0 To lBlocksX
                    If Not frmProg Is Nothing Then
                        If lBlocksX = 0 Then
                            lPercentDone = 50
                        Else
                            ' lBlocksRead counts finished column strips here, against lBlocksX.
                            lPercentDone = CInt(lBlocksRead * 100 \ lBlocksX)
                        End If

                        If lPercentDone - lOldPercentDone >= lPercentStep Then
                            lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                            frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                        End If
                    End If

                    ' Column strips mirror the row-strip layout: one overlap column to the west
                    ' unless the strip starts at column 0, and one to the east unless it reaches
                    ' the last column.
                    Dim lBlockFirstColumn As Integer = lTarget * lBlockWidth
                    Dim lBlockNumberColumns As Integer = lBlockWidth
                    Dim lOffsetForDEMRead As Integer
                    Dim lDEMColumnsToRead As Integer

                    If lBlockFirstColumn <> 0 Then
                        lOffsetForColumnWrite = 1
                    Else
                        lOffsetForColumnWrite = 0
                    End If

                    If lBlockFirstColumn + lBlockNumberColumns >= lSizeX Then
                        lBlockNumberColumns = lSizeX - lBlockFirstColumn
                        lColumnEnd = 0
                    Else
                        lColumnEnd = 1
                    End If

                    ' Example with 838-column strips on 2000 columns: the middle strip has core
                    ' columns 838..1675, reads from column 837 and reads 840 columns. The last
                    ' strip reads from column 1675 and reads 325 columns.
                    lOffsetForDEMRead = lBlockFirstColumn - lOffsetForColumnWrite
                    lDEMColumnsToRead = lBlockNumberColumns + lOffsetForColumnWrite + lColumnEnd

                    ' Buffers are lDEMColumnsToRead wide and the full grid tall, holding the strip
                    ' in row-major order.
                    ReDim lInData(lDEMColumnsToRead * lSizeY - 1)
                    ReDim lOutData(lDEMColumnsToRead * lSizeY - 1)

                    ' The read starts at column lOffsetForDEMRead and row 0 and spans every row,
                    ' so one call fetches a vertical strip.
                    bSuccess = inRaster.readBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lInData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    bSuccess = outRaster.readBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    ' Only core columns change; the overlap columns act as neighbours.
                    For lCellColumn = lOffsetForColumnWrite To lOffsetForColumnWrite + lBlockNumberColumns - 1
                        For lCellRow = 0 To lSizeY - 1
                            ' The row stride is the strip width, not lSizeX, because the buffer
                            ' holds only this strip.
                            lPosition = lCellColumn + (lCellRow * lDEMColumnsToRead)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    ' The column bound is the strip buffer, so the outermost
                                    ' strips see the real west and east borders, while seam
                                    ' columns see the overlap columns.
                                    If lColumn >= 0 And lColumn <= lDEMColumnsToRead - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lDEMColumnsToRead)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    ' The whole strip is written back at its read offset, including the unchanged
                    ' overlap columns.
                    bSuccess = outRaster.writeBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If
                    lBlocksRead = lBlocksRead + 1
                Next

                lIterationNumber = lIterationNumber + 1
                lBlocksRead = 0
                lOldPercentDone = 0
                bIterationModifiedDEM = False
                lNumberCellsChanged = 0
                lNumberChanges = 0

                'row blocks from north to south, columns from east to west
                For lTarget = 0 To lBlocksY
                    If Not frmProg Is Nothing Then
                        If lBlocksY = 0 Then
                            lPercentDone = 50
                        Else
                            lPercentDone = CInt(lBlocksRead * 100 \ lBlocksY)
                        End If

                        If lPercentDone - lOldPercentDone >= lPercentStep Then
                            lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                            frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                        End If
                    End If

                    Dim lBlockFirstLine As Integer = lTarget * lBlockHeight
                    Dim lBlockNumberLines As Integer = lBlockHeight
                    Dim lOffsetForDEMRead As Integer
                    Dim lDEMLinesToRead As Integer

                    If lBlockFirstLine <> 0 Then
                        lOffsetForDEMWrite = 1
                    Else
                        lOffsetForDEMWrite = 0
                    End If

                    If lBlockFirstLine + lBlockNumberLines >= lSizeY Then
                        lBlockNumberLines = lSizeY - lBlockFirstLine
                        lEnd = 0
                    Else
                        lEnd = 1
                    End If

                    lOffsetForDEMRead = lBlockFirstLine - lOffsetForDEMWrite
                    lDEMLinesToRead = lBlockNumberLines + lOffsetForDEMWrite + lEnd

                    ReDim lInData(lSizeX * lDEMLinesToRead - 1)
                    ReDim lOutData(lSizeX * lDEMLinesToRead - 1)
                    bSuccess = inRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lInData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    bSuccess = outRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    For lCellRow = lOffsetForDEMWrite To lOffsetForDEMWrite + lBlockNumberLines - 1
                        ' Only the reversed column order inside the strip differs from the first
                        ' strip sweep; the strip layout, reads and write-back are the same.
                        For lCellColumn = lSizeX - 1 To 0 Step -1
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lDEMLinesToRead - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    bSuccess = outRaster.writeBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If
                    lBlocksRead = lBlocksRead + 1
                Next

                lIterationNumber = lIterationNumber + 1
                lBlocksRead = 0
                lOldPercentDone = 0
                bIterationModifiedDEM = False
                lNumberCellsChanged = 0
                lNumberChanges = 0

                'column blocks from west to east, rows from south to north
                For lTarget = 0 To lBlocksX
                    If Not frmProg Is Nothing Then
                        If lBlocksX = 0 Then
                            lPercentDone = 50
                        Else
                            lPercentDone = CInt(lBlocksRead * 100 \ lBlocksX)
                        End If

                        If lPercentDone - lOldPercentDone >= lPercentStep Then
                            lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                            frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                        End If
                    End If

                    Dim lBlockFirstColumn As Integer = lTarget * lBlockWidth
                    Dim lBlockNumberColumns As Integer = lBlockWidth
                    Dim lOffsetForDEMRead As Integer
                    Dim lDEMColumnsToRead As Integer

                    If lBlockFirstColumn <> 0 Then
                        lOffsetForColumnWrite = 1
                    Else
                        lOffsetForColumnWrite = 0
                    End If

                    If lBlockFirstColumn + lBlockNumberColumns >= lSizeX Then
                        lBlockNumberColumns = lSizeX - lBlockFirstColumn
                        lColumnEnd = 0
                    Else
                        lColumnEnd = 1
                    End If

                    lOffsetForDEMRead = lBlockFirstColumn - lOffsetForColumnWrite
                    lDEMColumnsToRead = lBlockNumberColumns + lOffsetForColumnWrite + lColumnEnd

                    ReDim lInData(lDEMColumnsToRead * lSizeY - 1)
                    ReDim lOutData(lDEMColumnsToRead * lSizeY - 1)

                    bSuccess = inRaster.readBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lInData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    bSuccess = outRaster.readBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    For lCellColumn = lOffsetForColumnWrite To lOffsetForColumnWrite + lBlockNumberColumns - 1
                        ' Rows are walked upward inside each column strip, and the strip is read
                        ' and written exactly as in the second strip sweep.
                        For lCellRow = lSizeY - 1 To 0 Step -1
                            lPosition = lCellColumn + (lCellRow * lDEMColumnsToRead)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lDEMColumnsToRead - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lDEMColumnsToRead)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    bSuccess = outRaster.writeBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If
                    lBlocksRead = lBlocksRead + 1
                Next

                lIterationNumber = lIterationNumber + 1
                lBlocksRead = 0
                lOldPercentDone = 0
                bIterationModifiedDEM = False
                lNumberCellsChanged = 0
                lNumberChanges = 0

                'row blocks from south to north, columns from west to east
                For lTarget = lBlocksY To 0 Step -1
                    ' Strips are taken from the last one upward. The progress share still rises
                    ' because lBlocksRead counts strips done, not the strip number.
                    If Not frmProg Is Nothing Then
                        If lBlocksY = 0 Then
                            lPercentDone = 50
                        Else
                            lPercentDone = CInt(lBlocksRead * 100 \ lBlocksY)
                        End If

                        If lPercentDone - lOldPercentDone >= lPercentStep Then
                            lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                            frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                        End If
                    End If

                    Dim lBlockFirstLine As Integer = lTarget * lBlockHeight
                    Dim lBlockNumberLines As Integer = lBlockHeight
                    Dim lOffsetForDEMRead As Integer
                    Dim lDEMLinesToRead As Integer

                    If lBlockFirstLine <> 0 Then
                        lOffsetForDEMWrite = 1
                    Else
                        lOffsetForDEMWrite = 0
                    End If

                    If lBlockFirstLine + lBlockNumberLines >= lSizeY Then
                        lBlockNumberLines = lSizeY - lBlockFirstLine
                        lEnd = 0
                    Else
                        lEnd = 1
                    End If

                    lOffsetForDEMRead = lBlockFirstLine - lOffsetForDEMWrite
                    lDEMLinesToRead = lBlockNumberLines + lOffsetForDEMWrite + lEnd

                    ReDim lInData(lSizeX * lDEMLinesToRead - 1)
                    ReDim lOutData(lSizeX * lDEMLinesToRead - 1)
                    bSuccess = inRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lInData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    bSuccess = outRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    ' Core rows are walked bottom up, and the range still stops at
                    ' lOffsetForDEMWrite, so overlap rows are never updated.
                    For lCellRow = lOffsetForDEMWrite + lBlockNumberLines - 1 To lOffsetForDEMWrite Step -1
                        For lCellColumn = 0 To lSizeX - 1
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lDEMLinesToRead - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    bSuccess = outRaster.writeBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If
                    lBlocksRead = lBlocksRead + 1
                Next

                lIterationNumber = lIterationNumber + 1
                lBlocksRead = 0
                lOldPercentDone = 0
                bIterationModifiedDEM = False
                lNumberCellsChanged = 0
                lNumberChanges = 0

                'column blocks from east to west, rows from north to south
                For lTarget = lBlocksX To 0 Step -1
                    If Not frmProg Is Nothing Then
                        If lBlocksX = 0 Then
                            lPercentDone = 50
                        Else
                            lPercentDone = CInt(lBlocksRead * 100 \ lBlocksX)
                        End If

                        If lPercentDone - lOldPercentDone >= lPercentStep Then
                            lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                            frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                        End If
                    End If

                    Dim lBlockFirstColumn As Integer = lTarget * lBlockWidth
                    Dim lBlockNumberColumns As Integer = lBlockWidth
                    Dim lOffsetForDEMRead As Integer
                    Dim lDEMColumnsToRead As Integer

                    If lBlockFirstColumn <> 0 Then
                        lOffsetForColumnWrite = 1
                    Else
                        lOffsetForColumnWrite = 0
                    End If

                    If lBlockFirstColumn + lBlockNumberColumns >= lSizeX Then
                        lBlockNumberColumns = lSizeX - lBlockFirstColumn
                        lColumnEnd = 0
                    Else
                        lColumnEnd = 1
                    End If

                    lOffsetForDEMRead = lBlockFirstColumn - lOffsetForColumnWrite
                    lDEMColumnsToRead = lBlockNumberColumns + lOffsetForColumnWrite + lColumnEnd

                    ReDim lInData(lDEMColumnsToRead * lSizeY - 1)
                    ReDim lOutData(lDEMColumnsToRead * lSizeY - 1)

                    bSuccess = inRaster.readBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lInData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    bSuccess = outRaster.readBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    ' Core columns run east to west inside the strip, each column top to bottom.
                    For lCellColumn = lOffsetForColumnWrite + lBlockNumberColumns - 1 To lOffsetForColumnWrite Step -1
                        For lCellRow = 0 To lSizeY - 1
                            lPosition = lCellColumn + (lCellRow * lDEMColumnsToRead)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lDEMColumnsToRead - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lDEMColumnsToRead)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    bSuccess = outRaster.writeBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If
                    lBlocksRead = lBlocksRead + 1
                Next

                lIterationNumber = lIterationNumber + 1
                lBlocksRead = 0
                lOldPercentDone = 0
                bIterationModifiedDEM = False
                lNumberCellsChanged = 0
                lNumberChanges = 0

                'row blocks from south to north, columns from east to west
                For lTarget = lBlocksY To 0 Step -1
                    If Not frmProg Is Nothing Then
                        If lBlocksY = 0 Then
                            lPercentDone = 50
                        Else
                            lPercentDone = CInt(lBlocksRead * 100 \ lBlocksY)
                        End If

                        If lPercentDone - lOldPercentDone >= lPercentStep Then
                            lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                            frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                        End If
                    End If

                    Dim lBlockFirstLine As Integer = lTarget * lBlockHeight
                    Dim lBlockNumberLines As Integer = lBlockHeight
                    Dim lOffsetForDEMRead As Integer
                    Dim lDEMLinesToRead As Integer

                    If lBlockFirstLine <> 0 Then
                        lOffsetForDEMWrite = 1
                    Else
                        lOffsetForDEMWrite = 0
                    End If

                    If lBlockFirstLine + lBlockNumberLines >= lSizeY Then
                        lBlockNumberLines = lSizeY - lBlockFirstLine
                        lEnd = 0
                    Else
                        lEnd = 1
                    End If

                    lOffsetForDEMRead = lBlockFirstLine - lOffsetForDEMWrite
                    lDEMLinesToRead = lBlockNumberLines + lOffsetForDEMWrite + lEnd

                    ReDim lInData(lSizeX * lDEMLinesToRead - 1)
                    ReDim lOutData(lSizeX * lDEMLinesToRead - 1)
                    bSuccess = inRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lInData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    bSuccess = outRaster.readBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    ' Both loops run backwards inside the strip and strips are taken bottom up.
                    ' Each strip reads, through its overlap row, the edge row the previous strip
                    ' just wrote, so a change can move north-west through every strip in one
                    ' sweep.
                    For lCellRow = lOffsetForDEMWrite + lBlockNumberLines - 1 To lOffsetForDEMWrite Step -1
                        For lCellColumn = lSizeX - 1 To 0 Step -1
                            lPosition = lCellColumn + (lCellRow * lSizeX)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lSizeX - 1 Then
                                        If lRow >= 0 And lRow <= lDEMLinesToRead - 1 Then
                                            lIndex = lColumn + (lRow * lSizeX)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    bSuccess = outRaster.writeBlock(0, lOffsetForDEMRead, lSizeX, lDEMLinesToRead, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If
                    lBlocksRead = lBlocksRead + 1
                Next

                lIterationNumber = lIterationNumber + 1
                lBlocksRead = 0
                lOldPercentDone = 0
                bIterationModifiedDEM = False
                lNumberCellsChanged = 0
                lNumberChanges = 0

                'column blocks from east to west, rows from south to north
                For lTarget = lBlocksX To 0 Step -1
                    If Not frmProg Is Nothing Then
                        If lBlocksX = 0 Then
                            lPercentDone = 50
                        Else
                            lPercentDone = CInt(lBlocksRead * 100 \ lBlocksX)
                        End If

                        If lPercentDone - lOldPercentDone >= lPercentStep Then
                            lOldPercentDone = lPercentDone \ lPercentStep * lPercentStep
                            frmProg.updateProgress(EmbeddedResources.GetString(13632) & lIterationNumber.ToString, lOldPercentDone.ToString & EmbeddedResources.GetString(7400), lOldPercentDone)
                        End If
                    End If

                    Dim lBlockFirstColumn As Integer = lTarget * lBlockWidth
                    Dim lBlockNumberColumns As Integer = lBlockWidth
                    Dim lOffsetForDEMRead As Integer
                    Dim lDEMColumnsToRead As Integer

                    If lBlockFirstColumn <> 0 Then
                        lOffsetForColumnWrite = 1
                    Else
                        lOffsetForColumnWrite = 0
                    End If

                    If lBlockFirstColumn + lBlockNumberColumns >= lSizeX Then
                        lBlockNumberColumns = lSizeX - lBlockFirstColumn
                        lColumnEnd = 0
                    Else
                        lColumnEnd = 1
                    End If

                    lOffsetForDEMRead = lBlockFirstColumn - lOffsetForColumnWrite
                    lDEMColumnsToRead = lBlockNumberColumns + lOffsetForColumnWrite + lColumnEnd

                    ReDim lInData(lDEMColumnsToRead * lSizeY - 1)
                    ReDim lOutData(lDEMColumnsToRead * lSizeY - 1)

                    bSuccess = inRaster.readBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lInData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    bSuccess = outRaster.readBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If

                    ' Final strip sweep, the reverse of the second. The test after it decides
                    ' whether another round of eight strip sweeps runs.
                    For lCellColumn = lOffsetForColumnWrite + lBlockNumberColumns - 1 To lOffsetForColumnWrite Step -1
                        For lCellRow = lSizeY - 1 To 0 Step -1
                            lPosition = lCellColumn + (lCellRow * lDEMColumnsToRead)
                            fltCellValue = lInData(lPosition)
                            fltCellValuePlusDrop = lOutData(lPosition)

                            If fltCellValuePlusDrop > fltCellValue Then
                                lNumberChanges = lNumberChanges + 1
                                For lNeighborCell = 0 To 7
                                    lColumn = lCellColumn + s_lColIndices(lNeighborCell)
                                    lRow = lCellRow + s_lRowIndices(lNeighborCell)
                                    If lColumn >= 0 And lColumn <= lDEMColumnsToRead - 1 Then
                                        If lRow >= 0 And lRow <= lSizeY - 1 Then
                                            lIndex = lColumn + (lRow * lDEMColumnsToRead)
                                            fltNeighborCellValue = lInData(lIndex)
                                            fltNeighborOutValue = lOutData(lIndex)
                                            fltTotalDrop = fltDrop(lNeighborCell)
                                            If fltCellValue >= fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltCellValue
                                                fltCellValuePlusDrop = fltCellValue
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            ElseIf fltCellValuePlusDrop > fltNeighborOutValue + fltTotalDrop Then
                                                lOutData(lPosition) = fltNeighborOutValue + fltTotalDrop
                                                fltCellValuePlusDrop = fltNeighborOutValue + fltTotalDrop
                                                bIterationModifiedDEM = True
                                                lNumberCellsChanged = lNumberCellsChanged + 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                    bSuccess = outRaster.writeBlock(lOffsetForDEMRead, 0, lDEMColumnsToRead, lSizeY, lOutData)
                    If Not bSuccess Then
                        ETR_FillDepressions = False
                        Exit Function
                    End If
                    lBlocksRead = lBlocksRead + 1
                Next

                ' The loop has no condition of its own, so this test after the eighth strip sweep
                ' is its only exit.
                If Not bIterationModifiedDEM Then Exit Do
            Loop

            'verify results
            ETR_FillDepressions = bSuccess
        Catch excep As Exception
            ' Exceptions, including the division by a zero strip width or height, are logged and
            ' reported as False. outRaster may then hold a partly filled surface from the strips
            ' already written.
            Dim bLogged As Boolean = LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetCallerStackTrace(), EmbeddedResources.GetString(14866), False)
            ETR_FillDepressions = False
        End Try
    End Function
End Module
End Namespace
