' Builds rasters cell by cell through clsRaster. ETR_CalcRasters evaluates a math expression over
' one to four input rasters into a new Float32 raster. ETR_ReplaceNoData fills the no-data cells
' of a raster, in place, with a constant or with the cells of a second raster. When the inputs'
' grids differ, both functions first align them by nearest-neighbour resampling into temporary
' rasters, then read, change and write the data in blocks or rows. ETR_CalcRasters gets its parser
' from MathFunctions.InitialiseParser, set up with the sign from ETR_GetDecimalSign, and evaluates
' each cell through ETR_MathParserResultFloat.
Option Strict Off
Option Explicit On

Imports DormeRia

Namespace Hydrology
Module RasterCalculator

    '################################################################################################################
    'CALCULATE RASTER FROM MATH EXPRESSION
    '################################################################################################################
    Public Function ETR_CalcRasters(ByVal sOutRaster As String, _
                                    ByRef pRA As clsRaster, _
                                    ByRef pRB As clsRaster, _
                                    ByVal pRC As clsRaster, _
                                    ByVal pRD As clsRaster, _
                                    ByVal sExpression As String, _
                                    ByRef frmProg As frmRun, _
                                    Optional ByVal bPerm As Boolean = False, _
                                    Optional ByVal bInt As Boolean = False, _
                                    Optional ByVal bSilent As Boolean = False) _
                                    As Boolean

        'local variables
        Dim bNoDataB, bNoDataC, bNoDataD As Boolean
        ' Returns True only when the output raster was written and its statistics were computed;
        ' every jump to exitProc leaves the function with False. The f...Float variables hold the
        ' current cell of each input as read from its Single buffer.
        Dim fNoDataAFloat As Single
        Dim fNoDataBFloat As Single
        Dim fNoDataCFloat As Single
        Dim fNoDataDFloat As Single

        Dim lSizeY As Integer
        Dim lSizeX As Integer

        Dim dNoDataA As Double
        Dim dNoDataB As Double
        Dim dNoDataC As Double
        Dim dNoDataD As Double
        Dim dCellA As Double
        Dim dCellB As Double
        Dim dCellC As Double
        Dim dCellD As Double

        Dim iDataTypeA As OSGeo.GDAL.DataType
        Dim iDataTypeB As OSGeo.GDAL.DataType
        Dim iDataTypeC As OSGeo.GDAL.DataType
        Dim iDataTypeD As OSGeo.GDAL.DataType

        Dim pExtentUnion As clsExtent
        Dim pExtentA As clsExtent
        Dim pExtentB As clsExtent
        Dim pExtentC As clsExtent
        Dim pExtentD As clsExtent

        Dim sTemFile As String
        Dim sTempFolder As String
        Dim sOutput As String
        Dim sDecimal As String

        Dim pMuParserVariableA As muParser.ParserVariable
        Dim pMuParserVariableB As muParser.ParserVariable
        Dim pMuParserVariableC As muParser.ParserVariable
        Dim pMuParserVariableD As muParser.ParserVariable
        Dim pMuParserVariableNoData As muParser.ParserVariable

        Dim pMuParser As muParser.Parser
        Dim pTempRasterFix As clsRaster

        Dim lCurrentProgress As Integer

        Dim iDataTypeX As OSGeo.GDAL.DataType
        Dim fDefaultValue As Double

        Dim bResult As Boolean
        Dim bDevMode As Boolean

        Dim pRout As clsRaster

        Dim iSteps As Integer
        Dim iCProg As Integer
        Dim iStepSize As Integer
        Dim lDoneSteps As Integer

        Dim sDataA As String = String.Empty
        Dim sDataB As String = String.Empty
        Dim sDataC As String = String.Empty
        Dim sDataD As String = String.Empty

        'INITIALISE
        'local variables
        pExtentA = Nothing
        pExtentB = Nothing
        pExtentC = Nothing
        pExtentD = Nothing
        pRout = Nothing

        ' The output is always Float32, and Single.MinValue serves both as its no-data value and
        ' as the result for skipped or failed cells.
        iDataTypeX = OSGeo.GDAL.DataType.GDT_Float32
        fDefaultValue = Single.MinValue

        pMuParserVariableA = New muParser.ParserVariable
        pMuParserVariableB = New muParser.ParserVariable
        pMuParserVariableC = New muParser.ParserVariable
        pMuParserVariableD = New muParser.ParserVariable
        pMuParserVariableNoData = New muParser.ParserVariable

        Dim sError As String = ""
        Dim sCalc As String = ""
        Dim sB2 As String
        Dim sInfo As String = ""
        sB2 = ""

        'progress handling
        iCProg = 1
        lDoneSteps = 0
        Try

            '#------------------------------------------------------------------------
            'PREPARE PROGRESS BAR
            '#------------------------------------------------------------------------
            If Not (frmProg Is Nothing) Then
                iSteps = 100
                ' The step values filled in here configure the form's initStep, and iCProg is
                ' later the minimum percent change between two progress updates.
                Call ETR_GetStep(iSteps, iStepSize, iCProg)

                'Update progress bar 0%
                Call frmProg.initStep("Calculating Raster...", "Please wait while performing the operation.", 0, iStepSize, iCProg)
                Call frmProg.Show()
                Call System.Windows.Forms.Application.DoEvents()
            End If

            '#------------------------------------------------------------------------
            'COLLECT DATA
            '#------------------------------------------------------------------------
            sDecimal = ETR_GetDecimalSign()

            'Initialize the Parser Class
            pMuParser = MathFunctions.InitialiseParser(sDecimal)

            'Get extent and parameters for raster A and its no data value
            If (Not pRA Is Nothing) Then
                'Define the parser variable A
                Call pMuParser.DefineVar(EmbeddedResources.GetString(7213), pMuParserVariableA)
                ' Each variable starts at 1 so the single trial evaluation before the cell loop
                ' has values to work with; the cell loop overwrites it for every evaluated cell.
                pMuParserVariableA.Value = 1
                ' The no-data value is stored after CSng so it equals the Single cell values it is
                ' compared with; a Double -9999.9 would never match the Single -9999.9 read from
                ' the file, because the two differ in their lower digits.
                dNoDataA = CSng(pRA.bandList.Item(0).noDataValue)
                ' A's no-data value is also exposed to the expression as a further parser
                ' variable.
                pMuParser.DefineVar(EmbeddedResources.GetString(7216), pMuParserVariableNoData)
                pMuParserVariableNoData.Value = dNoDataA
                dCellA = pRA.cellSize
                iDataTypeA = pRA.bandList.Item(0).dataType
                'get extent of raster
                pExtentA = pRA.getExtent
                sDataA = pRA.dataProj
                ' pExtentUnion starts as A's extent and is narrowed with intersect by each further
                ' raster, so the output covers only the area that all given inputs share.
                pExtentUnion = pExtentA
            Else
                'at least Raster A must be specified!
                ETR_CalcRasters = False
                'exit
                GoTo exitProc
            End If

            If Not (pRB Is Nothing) Then
                sDataB = pRB.dataProj
                ' bNoDataB is True exactly when B was given; it later decides whether B is
                ' resampled, read and checked per cell.
                bNoDataB = True
                'Define the parser variable B
                Call pMuParser.DefineVar(EmbeddedResources.GetString(7229), pMuParserVariableB)
                pMuParserVariableB.Value = 1
                dNoDataB = CSng(pRB.bandList.Item(0).noDataValue)
                dCellB = pRB.cellSize
                iDataTypeB = pRB.bandList.Item(0).dataType
                'get extent of raster
                pExtentB = pRB.getExtent

                'check for overlap
                pExtentUnion = pExtentUnion.intersect(pExtentB)
                ' intersect returning Nothing means B does not overlap the area so far; the
                ' warning is logged and the function leaves with False. C and D are checked the
                ' same way against the already narrowed extent.
                If (pExtentUnion Is Nothing) Then
                    Call ETR_WriteLogEntry("Warning 10014", EmbeddedResources.GetString(7303), False)
                    ETR_CalcRasters = False
                    'exit
                    GoTo exitProc
                End If
            Else
                bNoDataB = False
            End If

            If Not (pRC Is Nothing) Then
                sDataC = pRC.dataProj
                bNoDataC = True
                'Define the parser variable C
                Call pMuParser.DefineVar(EmbeddedResources.GetString(7334), pMuParserVariableC)
                pMuParserVariableC.Value = 1
                dNoDataC = CSng(pRC.bandList.Item(0).noDataValue)
                dCellC = pRC.cellSize
                iDataTypeC = pRC.bandList.Item(0).dataType
                'get extent of raster
                pExtentC = pRC.getExtent

                'check for overlap
                pExtentUnion = pExtentUnion.intersect(pExtentC)
                If (pExtentUnion Is Nothing) Then
                    Call ETR_WriteLogEntry("Warning 10014", EmbeddedResources.GetString(7303), False)
                    ETR_CalcRasters = False
                    'exit
                    GoTo exitProc
                End If
            Else
                bNoDataC = False
            End If

            If Not (pRD Is Nothing) Then
                sDataD = pRD.dataProj
                bNoDataD = True
                'Define the parser variable D
                Call pMuParser.DefineVar(EmbeddedResources.GetString(7337), pMuParserVariableD)
                pMuParserVariableD.Value = 1
                dNoDataD = CSng(pRD.bandList.Item(0).noDataValue)
                dCellD = pRD.cellSize
                iDataTypeD = pRD.bandList.Item(0).dataType
                'get extent of raster
                pExtentD = pRD.getExtent

                'check for overlap
                pExtentUnion = pExtentUnion.intersect(pExtentD)
                If (pExtentUnion Is Nothing) Then
                    Call ETR_WriteLogEntry("Warning 10014", EmbeddedResources.GetString(7303), False)
                    ETR_CalcRasters = False
                    'exit
                    GoTo exitProc
                End If
            Else
                bNoDataD = False
            End If

            '#------------------------------------------------------------------------
            'PREPARE RASTER A, B, C AND D RESPECTTIVELY
            '#------------------------------------------------------------------------
            'Resample A if necessary (only for matching cell sizes and origins)
            If Not (pExtentA.isEqual(pExtentUnion)) Then
                'create temp raster
                sTempFolder = My.Computer.FileSystem.SpecialDirectories.Temp
                ' A needs only its extent fitted, because its cell size dCellA is the one every
                ' other raster and the output are built with.
                sTemFile = System.IO.Path.GetRandomFileName
                sOutput = sTempFolder & "\" & sTemFile & ".tmp"

                'resample raster
                pTempRasterFix = New clsRaster
                ' The temporary raster covers the shared extent with A's cell size, data type,
                ' projection and no-data value; ETR_ResampleRaster then fills it from pRA by
                ' nearest neighbour.
                bResult = pTempRasterFix.createRaster(sOutput, 1, pExtentUnion, dCellA, iDataTypeA, sDataA, dNoDataA)
                ' Because pRA is ByRef, the caller's variable is afterwards left pointing at this
                ' temporary raster.
                bResult = RasterResampler.ETR_ResampleRaster(pRA, pTempRasterFix, "Nearest Neighbour", frmProg)

                'assign new raster A
                pRA = pTempRasterFix
            End If

            'Resample B if necessary (only for matching cell sizes and origins)
            If Not (bNoDataB = False) Then
                ' B is resampled when either its cell size or its extent differs from the target
                ' grid; for example, B at 10 m against A at 5 m is resampled even when both
                ' extents match.
                If dCellB <> dCellA Or Not (pExtentB.isEqual(pExtentUnion)) Then
                    'create temp raster
                    sTempFolder = My.Computer.FileSystem.SpecialDirectories.Temp
                    sTemFile = System.IO.Path.GetRandomFileName
                    sOutput = sTempFolder & "\" & sTemFile & ".tmp"

                    'resample raster
                    pTempRasterFix = New clsRaster
                    ' B keeps its own data type and no-data value but takes A's cell size, so all
                    ' buffers later share one grid. Since pRB is ByRef, the replacement reaches
                    ' the caller, while pRC and pRD are ByVal and their replacements stay local.
                    bResult = pTempRasterFix.createRaster(sOutput, 1, pExtentUnion, dCellA, iDataTypeB, sDataB, dNoDataB)
                    bResult = RasterResampler.ETR_ResampleRaster(pRB, pTempRasterFix, "Nearest Neighbour", frmProg)

                    'assign new raster B
                    pRB = pTempRasterFix
                End If
            End If

            'Resample C if necessary (only for matching cell sizes and origins)
            If Not (bNoDataC = False) Then
                If dCellC <> dCellA Or Not (pExtentC.isEqual(pExtentUnion)) Then
                    'create temp raster
                    sTempFolder = My.Computer.FileSystem.SpecialDirectories.Temp
                    sTemFile = System.IO.Path.GetRandomFileName
                    sOutput = sTempFolder & "\" & sTemFile & ".tmp"

                    'resample raster
                    pTempRasterFix = New clsRaster
                    bResult = pTempRasterFix.createRaster(sOutput, 1, pExtentUnion, dCellA, iDataTypeC, sDataC, dNoDataC)
                    bResult = RasterResampler.ETR_ResampleRaster(pRC, pTempRasterFix, "Nearest Neighbour", frmProg)

                    'assign new raster C
                    pRC = pTempRasterFix
                End If
            End If

            'Resample D if necessary (only for matching cell sizes and origins)
            If Not (bNoDataD = False) Then
                If dCellD <> dCellA Or Not (pExtentD.isEqual(pExtentUnion)) Then
                    'create temp raster
                    sTempFolder = My.Computer.FileSystem.SpecialDirectories.Temp
                    sTemFile = System.IO.Path.GetRandomFileName
                    sOutput = sTempFolder & "\" & sTemFile & ".tmp"

                    'resample raster
                    pTempRasterFix = New clsRaster
                    bResult = pTempRasterFix.createRaster(sOutput, 1, pExtentUnion, dCellA, iDataTypeD, sDataD, dNoDataD)
                    bResult = RasterResampler.ETR_ResampleRaster(pRD, pTempRasterFix, "Nearest Neighbour", frmProg)

                    'assign new raster D
                    pRD = pTempRasterFix
                End If
            End If

            'Set the expression and evaluate it once
            pMuParser.SetExpr(LCase(sExpression))
            ' The expression was set in lower case so it matches the lowercase function names
            ' registered by InitialiseParser. This trial evaluation, with all variables at 1,
            ' makes a malformed expression throw here, before the output raster exists, so the
            ' Catch block logs it and returns False with nothing to delete.
            Dim sTemp As String = pMuParser.Eval.ToString


            '#------------------------------------------------------------------------
            'CREATE OUTPUT RASTER
            '#------------------------------------------------------------------------
            'We always use Float32 as output due to uncertain results type of the expression "Return type of parser: 1.0, 0.0, Err"
            pRout = New clsRaster
            ' The output takes the intersected extent and A's cell size and projection; if
            ' creation fails, this is logged and the function ends with False.
            bResult = pRout.createRaster(sOutRaster, 1, pExtentUnion, dCellA, iDataTypeX, sDataA, fDefaultValue)
            'Catch possible exception
            If (Not bResult) Then
                Call ETR_WriteLogEntry("Error 10015", EmbeddedResources.GetString(7303), False)
                ETR_CalcRasters = False
                'exit
                GoTo exitProc
            End If

            'Get specifications of output raster
            lSizeX = pRout.sizeX
            lSizeY = pRout.sizeY


            '#------------------------------------------------------------------------
            'PREPARE BLOCKWISE CALCULATION
            '#------------------------------------------------------------------------
            'number of blocks
            Dim iBlockHeight As Integer = 128
            ' Rows are processed in blocks of 128 full-width rows. lBlockCount is the number of
            ' whole blocks, and the loop's inclusive upper bound adds one pass for the remaining
            ' rows; with lSizeY 300 that gives passes 0, 1 and 2.
            Dim lBlockCount As Integer = lSizeY \ iBlockHeight

            'last row index and block width
            Dim iLastBlockHeight As Integer = lSizeY - 1
            ' Each block spans full rows, so its width is the whole raster width and every read
            ' and write starts at column 0.
            Dim lLastBlockWidth As Integer = lSizeX

            'Initialise scanlines and dimension of input and output
            Dim fScanlineInSource1(0 To 0) As Single
            ' The buffers start with one element and are re-sized for each block to width × rows
            ' of that block.
            Dim fScanlineInSource2(0 To 0) As Single
            Dim fScanlineInSource3(0 To 0) As Single
            Dim fScanlineInSource4(0 To 0) As Single
            Dim fScanlineOut(0 To 0) As Single


            '#------------------------------------------------------------------------
            'START BLOCKWISE CALCULATION
            '#------------------------------------------------------------------------
            Dim lBlkID As Long = 0
            Dim lY As Integer
            Dim lRowSize As Integer
            Dim bReadA As Boolean
            Dim bReadOut As Boolean
            Dim bReadB As Boolean
            Dim bReadC As Boolean
            Dim bReadD As Boolean

            'loop thru each block
            For iBlockIndex As Integer = 0 To lBlockCount

                '#------------------------------------------------------------------------
                'PROGRESS BAR
                '#------------------------------------------------------------------------
                If (Not frmProg Is Nothing) Then
                    ' With a single block, lBlockCount is 0, so the division is avoided and 50 %
                    ' is shown. Otherwise block 3 of lBlockCount 10, for example, gives 30 %.
                    If lBlockCount = 0 Then
                        lCurrentProgress = 50
                    Else
                        lCurrentProgress = lBlkID * 100 \ lBlockCount
                    End If
                    ' The form is updated only when progress has advanced by at least iCProg
                    ' percent. lDoneSteps is rounded down to a multiple of iCProg, so 37 with
                    ' iCProg 5 shows 35.
                    If (lCurrentProgress - lDoneSteps >= iCProg) Then
                        'update controls
                        lDoneSteps = lCurrentProgress \ iCProg * iCProg
                        Call frmProg.updateProgress("Calculating Raster...", lDoneSteps.ToString & "% finished", lDoneSteps)
                    End If
                End If


                '#------------------------------------------------------------------------
                'BLOCK HEIGHT & Y-POSITION
                '#------------------------------------------------------------------------
                'get block Y position
                lY = iBlockIndex * iBlockHeight

                'adjust current block height if the last block
                lRowSize = iBlockHeight
                ' The last block is cut to the rows left: for lSizeY 300 and lY 256, lRowSize
                ' becomes 299 − 256 + 1 = 44.
                If (lY + lRowSize) > iLastBlockHeight Then
                    lRowSize = iLastBlockHeight - lY + 1
                End If

                '#------------------------------------------------------------------------
                'READ / WRITE BLOCK
                '#------------------------------------------------------------------------
                'Initialise scanlines and dimension of input and output for this block
                ReDim fScanlineInSource1(0 To lLastBlockWidth * lRowSize - 1)

                'read input raster data
                bReadA = pRA.readBlock(0, lY, lLastBlockWidth, lRowSize, fScanlineInSource1)

                'redefine output scanline
                ReDim fScanlineOut(0 To lLastBlockWidth * lRowSize - 1)
                ' fScanlineOut is sized like the input buffers; every cell in it is then set by
                ' the loop below, either to fDefaultValue or to the evaluated result.
                bReadOut = pRout.readBlock(0, lY, lLastBlockWidth, lRowSize, fScanlineOut)

                ' Buffers for B, C and D are re-sized and read only when that raster was given, so
                ' absent rasters keep their one-element buffers untouched.
                If bNoDataB Then
                    ReDim fScanlineInSource2(0 To lLastBlockWidth * lRowSize - 1)
                    bReadB = pRB.readBlock(0, lY, lLastBlockWidth, lRowSize, fScanlineInSource2)
                End If
                If bNoDataC Then
                    ReDim fScanlineInSource3(0 To lLastBlockWidth * lRowSize - 1)
                    bReadC = pRC.readBlock(0, lY, lLastBlockWidth, lRowSize, fScanlineInSource3)
                End If
                If bNoDataD Then
                    ReDim fScanlineInSource4(0 To lLastBlockWidth * lRowSize - 1)
                    bReadD = pRD.readBlock(0, lY, lLastBlockWidth, lRowSize, fScanlineInSource4)
                End If

                'loop thru all cells of the block
                For lJ As Integer = 0 To lRowSize - 1

                    For lI As Integer = 0 To lLastBlockWidth - 1

                        'position counter
                        Dim lCounter As Integer
                        ' Index of the cell in the block buffers: row lJ of the block times the
                        ' full width, plus column lI. For example, lJ 2 and lI 5 with lSizeX 100
                        ' give 205.
                        lCounter = lJ * lSizeX + lI

                        'read scanline A value
                        fNoDataAFloat = fScanlineInSource1(lCounter)
                        pMuParserVariableA.Value = fNoDataAFloat

                        'check for no data
                        If fNoDataAFloat = dNoDataA Then
                            fScanlineOut(lCounter) = fDefaultValue
                            GoTo loop_Next_pixel
                        End If

                        'read scanline B value
                        If bNoDataB Then
                            fNoDataBFloat = fScanlineInSource2(lCounter)
                            'check for no data
                            If fNoDataBFloat = dNoDataB Then
                                fScanlineOut(lCounter) = fDefaultValue
                                GoTo loop_Next_pixel
                            End If
                            pMuParserVariableB.Value = fNoDataBFloat
                        End If

                        'read scanline C value
                        If bNoDataC Then
                            fNoDataCFloat = fScanlineInSource3(lCounter)
                            'check for no data
                            If fNoDataCFloat = dNoDataC Then
                                fScanlineOut(lCounter) = fDefaultValue
                                GoTo loop_Next_pixel
                            End If
                            pMuParserVariableC.Value = fNoDataCFloat
                        End If

                        'read scanline D value
                        If bNoDataD Then
                            fNoDataDFloat = fScanlineInSource4(lCounter)
                            'check for no data
                            If fNoDataDFloat = dNoDataD Then
                                fScanlineOut(lCounter) = fDefaultValue
                                GoTo loop_Next_pixel
                            End If
                            pMuParserVariableD.Value = fNoDataDFloat
                        End If

                        'calculate value
                        fScanlineOut(lCounter) = MathFunctions.ETR_MathParserResultFloat(pMuParser, CSng(fDefaultValue), sError, sCalc, _
                                                                            sInfo, sB2)


' Cells reach this label either through a no-data skip or after the parser evaluated them via
' ETR_MathParserResultFloat, which returns fDefaultValue for NaN, infinite or failed results.
loop_Next_pixel:

                    Next '('lI As Integer = 0 To lLastBlockWidth - 1)
                Next '('lJ As Integer = 0 To lRowSize - 1)


                'write output raster
                bResult = pRout.writeBlock(0, lY, lLastBlockWidth, lRowSize, fScanlineOut)

                'increase block id
                lBlkID += 1
            Next '('iBlockIndex As Integer = 0 To lBlockCount)

            ' ETR_Test runs on the output only when debugging is not activated according to the
            ' application's debug flag.
            bDevMode = AppConstants.IsDebuggingActivated(AppConstants.GetDebugFlag())
            If bDevMode = False Then
                Call RasterAlgorithms.ETR_Test(pRout)
            End If

            'compute statistics and close the output raster
            If (bResult = True) Then
                ' bResult here holds the outcome of the last writeBlock. On success, statistics
                ' are computed and the dataset is closed; otherwise the output file is closed and
                ' deleted.
                bResult = pRout.ComputeStatsAndClose()
            Else
                Call pRout.CloseDataset()
                Call pRout.deleteRaster()
            End If

            ' The function returns the outcome of ComputeStatsAndClose, or the failed write
            ' result.
            ETR_CalcRasters = bResult
        Catch ex As Exception
            ' Any exception, including a malformed expression caught by the trial evaluation, is
            ' logged with its location. The output is closed and deleted only if it had been
            ' created.
            Call ETR_WriteLogEntry(ex.Message & GetErrorLocation(), EmbeddedResources.GetString(7303), False)

            'delete output raster and exit function
            If Not (pRout Is Nothing) Then
                Call pRout.CloseDataset()
                Call pRout.deleteRaster()
            End If
            ETR_CalcRasters = False
        Finally
        End Try

        'return value
exitProc:

    End Function

    ''' <summary>
    ''' Replaces the cells of pRaster that equal its no-data value, in place. Without pRasterB the
    ''' cells get dValue; with pRasterB they get B's cell wherever B has data, and dValue is not
    ''' used. Returns False on a failed read, allocation or resampling, or an exception, and True
    ''' once all cells or rows have been handled.
    ''' </summary>
    Public Function ETR_ReplaceNoData(ByRef pRaster As clsRaster, _
                                       ByRef pRasterB As clsRaster, _
                                       ByVal dValue As Double, _
                                       ByRef frmProg As frmRun) _
                                       As Boolean

        'local variables
        Dim bResult As Boolean
        ' Starts with one element; ETR_RedimSingle re-sizes it, and a False result leads to the
        ' smaller, row-sized attempt.
        Dim fScanlineIn(0 To 0) As Single
        Dim lDoneSteps As Integer
        Dim iCProg As Integer = 1
        lDoneSteps = 0
        Dim iStepSize As Integer
        Dim lCurrentProgress As Integer
        Dim lRows As Integer
        Dim dNodataA As Double
        Dim lCols As Integer
        Dim dCellSize As Double

        Dim iSteps As Integer
        Dim lX As Integer
        Dim lY As Integer

        Dim dCellSizeB As Double
        Dim dNodataB As Double

        Dim pExtentA As clsExtent
        Dim pExtentB As clsExtent

        Dim iDataTypeB As OSGeo.GDAL.DataType
        Dim fScanlineInB() As Single

        Dim lColsB As Integer
        Dim lRowsB As Integer
        Dim lOffsetXinB As Integer
        Dim lOffsetYinB As Integer

        Dim lProgress As Long

        Dim pRasterBres As clsRaster
        Dim sProjB As String
        Dim sTextFileB As String
        Dim sFolderB As String
        Dim sFileB As String
        Dim pExtent As clsExtent

        Try
            'prepare progress bar
            If Not (frmProg Is Nothing) Then
                iSteps = 100
                Call ETR_GetStep(iSteps, iStepSize, iCProg)
                Call frmProg.initStep(EmbeddedResources.GetString(7423), "Please wait while performing the operation.", 0, iStepSize, iCProg)
                Call frmProg.Show()
                Call System.Windows.Forms.Application.DoEvents()
            End If

            'get raster specifications
            lCols = pRaster.sizeX
            lRows = pRaster.sizeY
            ' Stored after CSng so it matches the Single cell values it is compared with.
            dNodataA = CSng(pRaster.bandList.Item(0).noDataValue)
            dCellSize = pRaster.cellSize

            If pRasterB Is Nothing Then
                'replace no data by a fixed value, try the whole raster at once
                bResult = RasterFileTools.ETR_RedimSingle(fScanlineIn, lCols, lRows)
                If bResult Then
                    bResult = pRaster.readBlock(0, 0, lCols, lRows, fScanlineIn)
                    If bResult Then
                        lProgress = 0
                        For lX = 0 To fScanlineIn.Length - 1
                            If Not (frmProg Is Nothing) Then
                                ' Progress is counted per cell here; for example, 500 of 2000
                                ' cells gives 25 %.
                                lCurrentProgress = CInt(lProgress * 100 \ fScanlineIn.Length)
                                If lCurrentProgress - lDoneSteps >= iCProg Then
                                    lDoneSteps = lCurrentProgress \ iCProg * iCProg
                                    Call frmProg.updateProgress("", lDoneSteps.ToString & "% finished", lDoneSteps)
                                End If
                            End If
                            ' Only exact matches with the no-data value are replaced; dValue is
                            ' narrowed to Single to fit the buffer.
                            If fScanlineIn(lX) = dNodataA Then
                                fScanlineIn(lX) = CSng(dValue)
                            End If
                            lProgress += 1
                        Next
                        bResult = pRaster.writeBlock(0, 0, lCols, lRows, fScanlineIn)
                    Else
                        ETR_ReplaceNoData = False
                        Exit Function
                    End If
                Else
                    'not enough memory, process line by line
                    bResult = RasterFileTools.ETR_RedimSingle(fScanlineIn, lCols, 1)
                    If bResult Then
                        lProgress = 0
                        For lY = 0 To lRows - 1
                            If Not (frmProg Is Nothing) Then
                                lCurrentProgress = CInt(lProgress * 100 \ lRows)
                                If lCurrentProgress - lDoneSteps >= iCProg Then
                                    lDoneSteps = lCurrentProgress \ iCProg * iCProg
                                    Call frmProg.updateProgress("", lDoneSteps.ToString & "% finished", lDoneSteps)
                                End If
                            End If
                            bResult = pRaster.readBlock(0, lY, lCols, 1, fScanlineIn)
                            ' A failed row read ends the function with False, and the rows before
                            ' it stay already written.
                            If Not bResult Then
                                ETR_ReplaceNoData = bResult
                                Exit Function
                            End If
                            For lX = 0 To fScanlineIn.Length - 1
                                If fScanlineIn(lX) = dNodataA Then
                                    fScanlineIn(lX) = CSng(dValue)
                                End If
                            Next
                            bResult = pRaster.writeBlock(0, lY, lCols, 1, fScanlineIn)
                            lProgress += 1
                        Next
                    Else
                        ETR_ReplaceNoData = False
                        Exit Function
                    End If
                End If
            Else
                'replace no data by the values of raster B
                dCellSizeB = pRasterB.cellSize
                pExtentA = pRaster.getExtent
                pExtentB = pRasterB.getExtent
                iDataTypeB = pRasterB.bandList.Item(0).dataType
                sProjB = pRasterB.dataProj
                dNodataB = pRasterB.bandList.Item(0).noDataValue

                'resample raster B if cell size or extent differ
                If dCellSizeB <> dCellSize Or Not pExtentB.isEqual(pExtentA) Then
                    sFolderB = GetTempFolder()
                    ' The temporary copy goes to the temp folder under a name from
                    ' ETR_GetTempRasterName and is deleted in the Finally block.
                    sTextFileB = RasterFileTools.ETR_GetTempRasterName(EmbeddedResources.GetString(4208), "")
                    sFileB = sFolderB & "\" & sTextFileB
                    pExtent = pExtentA.intersect(pExtentB)
                    pRasterBres = New clsRaster
                    bResult = pRasterBres.createRaster(sFileB, 1, pExtent, dCellSize, iDataTypeB, sProjB, dNodataB)
                    bResult = RasterResampler.ETR_ResampleRaster(pRasterB, pRasterBres, "Nearest Neighbour", frmProg)
                    If Not bResult Then
                        Call ETR_WriteLogEntry(EmbeddedResources.GetString(7450), EmbeddedResources.GetString(7489), False)
                        ETR_ReplaceNoData = False
                        Exit Function
                    End If
                Else
                    ' With matching grids, B is used directly, so the Finally block must not
                    ' delete it.
                    pRasterBres = pRasterB
                End If

                'position of raster B inside raster A
                lColsB = pRasterBres.sizeX
                lRowsB = pRasterBres.sizeY
                ' Offsets of B's grid in A's cells: with A xMin 1000, B xMin 1050 and cell size
                ' 10, lOffsetXinB is 5. With A yMax 2000 and B yMax 1980, lOffsetYinB is 2,
                ' because rows count down from the top edge.
                lOffsetXinB = CInt(Math.Floor((pRasterBres.xMin - pRaster.xMin) / dCellSize))
                lOffsetYinB = CInt(Math.Floor((pRaster.yMax - pRasterBres.yMax) / dCellSize))
                ReDim fScanlineInB(0 To 0)
                ' Both row buffers are only as wide as B, since only the part of A covered by B is
                ' read and written.
                bResult = RasterFileTools.ETR_RedimSingle(fScanlineIn, lColsB, 1)
                bResult = RasterFileTools.ETR_RedimSingle(fScanlineInB, lColsB, 1)

                lProgress = 0
                For lY = 0 To lRowsB - 1
                    If Not (frmProg Is Nothing) Then
                        lCurrentProgress = CInt(lProgress * 100 \ lRowsB)
                        If lCurrentProgress - lDoneSteps >= iCProg Then
                            lDoneSteps = lCurrentProgress \ iCProg * iCProg
                            Call frmProg.updateProgress("Calculating Raster...", lDoneSteps.ToString & "% finished", lDoneSteps)
                        End If
                    End If
                    ' Reads the row of A that lies under row lY of B, starting at B's column
                    ' offset; the changed row is written back to the same window.
                    bResult = pRaster.readBlock(lOffsetXinB, lY + lOffsetYinB, lColsB, 1, fScanlineIn)
                    If bResult Then bResult = pRasterBres.readBlock(0, lY, lColsB, 1, fScanlineInB)
                    ' The early exit is taken when either A's or B's read fails.
                    If Not bResult Then
                        ETR_ReplaceNoData = bResult
                        Exit Function
                    End If
                    For lX = 0 To fScanlineIn.Length - 1
                        ' A no-data cell takes B's value only where B has data. B's no-data is
                        ' narrowed to Single for the comparison, and where both are no-data the
                        ' cell stays unchanged.
                        If fScanlineIn(lX) = dNodataA Then
                            If fScanlineInB(lX) <> CSng(dNodataB) Then
                                fScanlineIn(lX) = fScanlineInB(lX)
                            End If
                        End If
                    Next
                    bResult = pRaster.writeBlock(lOffsetXinB, lY + lOffsetYinB, lColsB, 1, fScanlineIn)
                    lProgress += 1
                Next
            End If

            ETR_ReplaceNoData = True
        Catch ex As Exception
            Call ETR_WriteLogEntry(ex.Message & GetErrorLocation(), EmbeddedResources.GetString(7489), False)
            ETR_ReplaceNoData = False
        Finally
            'release the resampled copy of raster B
            If Not (pRasterBres Is Nothing) AndAlso Not (pRasterBres Is pRasterB) Then
                Call pRasterBres.CloseDataset()
                Call pRasterBres.deleteRaster()
            End If
        End Try

    End Function

    Public Function ETR_GetDecimalSign() As String
        ' Returns the first character of the current culture's decimal separator, such as "," for
        ' German and "." for English cultures; InitialiseParser uses it to set the parser's
        ' decimal and argument separators.
        Dim ci As System.Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        Dim strDecimalSymbol As String = ci.DisplayName
        strDecimalSymbol = ci.NumberFormat.NumberDecimalSeparator
        Dim myChar As Char = strDecimalSymbol.Chars(0)
        ETR_GetDecimalSign = myChar
    End Function

End Module
End Namespace
