' Derives stream networks, Strahler orders, link and node numbers, snapped pour points, flow paths
' and watersheds from D8 flow-direction and flow-accumulation rasters, reading and writing through
' clsRaster and GDAL/OGR layers. Most raster routines first try to size in-memory grids for the
' whole raster. When RasterFileTools reports it cannot, they fall back to tiles of at most 4194304
' cells, adding one overlap row or column wherever a cell must see its neighbours. The ordering,
' linking, tracing and watershed routines repeat full sweeps that call a recursive per-cell helper
' until a sweep changes nothing. These helpers share the module's direction tables and use
' LogWriter.LastStatus as a nesting counter capped by LogWriter.DefaultDelay, so each driver
' resets it to 0 before sweeping. ETR_StreamsAndWatershed chains the steps from elevation to
' stream features and optional watersheds, working on temporary rasters that it deletes at the
' end.
Imports DormeRia
Imports OSGeo

Namespace Hydrology
    Partial Module RasterHydrologyTools
        'Column offsets of the eight neighbours, starting east and turning clockwise.
        Private colOffset As Integer() = {1, 1, 0, -1, -1, -1, 0, 1}
        'Row offsets of the eight neighbours.
        Private rowOffset As Integer() = {0, 1, 1, 1, 0, -1, -1, -1}
        'D8 direction a neighbour must hold to flow into the centre cell.
        Private inflowCode As Integer() = {16, 32, 64, 128, 1, 2, 4, 8}
        ''' <summary>
        ''' Natural logarithm of 2. Dividing Math.Log of a direction code by this gives the code's
        ''' base-2 exponent, which indexes colOffset and rowOffset. For example, code 64 gives 6,
        ''' the neighbour at column +0, row -1, which is the row above because rows grow downward.
        ''' inflowCode(k) is the code at index (k + 4) mod 8, the opposite direction. So the east
        ''' neighbour (k = 0) drains into the centre only when it holds 16, pointing west.
        ''' </summary>
        Private ln2 As Double = Math.Log(2)
        'Deepest recursion reached.
        Private maxRecursionDepth As Integer = 0

        ''' <summary>
        ''' Scans a flow-direction grid and writes one OGR point at the centre of every cell holding
        ''' exactly 0, numbering the points 1, 2, 3… in row-major order. The number is stored as the
        ''' point's Z value and, when the layer has it, in the field looked up below. The whole grid
        ''' is read at once when its buffer can be sized; otherwise the same scan runs over row
        ''' tiles, with numbering carried across tiles. Returns True after syncing the layer, or
        ''' False when the whole-grid read fails or an exception is logged.
        ''' </summary>
        Public Function ETR_ExtractOutlets(ByRef inRaster As clsRaster, ByRef outLayer As clsLayer, _
                                           ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Extract outlets (cells with value 0) from a flow direction raster.
            'Input variables:
            '  inRaster: Input flow direction raster.
            '  outLayer: Outlet layer, 2D point feature.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim iGridIndex, iPercent As Integer
            Dim dGridVal As Single
            Dim oFeatDef As OGR.FeatureDefn
            Dim fVal(0) As Single
            Dim iFieldID As Integer
            Dim iResult As Integer
            Dim iFeatureID As Integer = 0
            Dim oFeature As OGR.Feature
            Dim oPoint As OGR.Geometry = Nothing
            ' Fetched once and reused as the template for every feature created in both scan
            ' paths.
            oFeatDef = outLayer.hLayer.GetLayerDefn()
            ' Index of the attribute that receives the running outlet number, or -1 when the layer
            ' has no such field; in that case only the Z value carries the number.
            iFieldID = oFeatDef.GetFieldIndex(EmbeddedResources.GetString(13711))
            Dim iPrevCount As Integer
            Dim iNext As Integer = 1
            iPrevCount = 0
            Dim dX, dY, dCellSize As Double
            Dim nRow, nCol As Integer
            Dim dNoData As Double
            Dim lCount, lTileCount As Long
            Dim iRow, iCol As Integer
            Dim iTile, nTiles, iTileIndex, nStartRow, nRows As Integer

            Try
                Dim nStep As Integer
                ' The progress dialog is optional. Every dialog call in this routine is guarded,
                ' so callers may pass Nothing.
                If frmProg IsNot Nothing Then
                    nStep = 100
                    LogWriter.ETR_SetStep(nStep, iStep, iNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, iNext)
                    frmProg.Show()
                    ' DoEvents lets the newly shown dialog paint before the long scan below
                    ' occupies the thread.
                    Application.DoEvents()
                End If

                nCol = inRaster.sizeX
                nRow = inRaster.sizeY
                dCellSize = inRaster.cellSize
                dNoData = inRaster.bandList(0).noDataValue
                ' Tries to size fVal for all nCol x nRow cells. A False result is not an error; it
                ' switches processing to the tiled path at LargeRaster.
                bSuccess = RasterFileTools.ETR_RedimSingle(fVal, nCol, nRow)
                If Not bSuccess Then GoTo LargeRaster
                ' Whole-grid read. A failure here ends the function with False before any feature
                ' is written.
                bSuccess = inRaster.readBlock(0, 0, nCol, nRow, fVal)
                If Not bSuccess Then
                    ETR_ExtractOutlets = False
                    Exit Function
                End If

                lCount = 0
                For iRow = 0 To nRow - 1
                    If frmProg IsNot Nothing Then
                        ' Progress is the share of rows done. lCount is a Long, so lCount * 100
                        ' cannot overflow before the integer division; for example, 250 of 1000
                        ' rows gives 25.
                        iPercent = CInt(lCount * 100 \ nRow)
                        ' The dialog updates only when progress has advanced at least iNext
                        ' points, and the shown value is rounded down to a multiple of iNext. For
                        ' example, with iNext 5 and 10 shown, 13 causes no update and 17 shows 15.
                        If iPercent - iPrevCount >= iNext Then
                            iPrevCount = (iPercent \ iNext) * iNext
                            frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                        End If
                    End If
                    For iCol = 0 To nCol - 1
                        ' Grids are stored row-major, with index = column + row * width; for
                        ' example, column 3 of row 2 in a 100-column grid is index 203.
                        iGridIndex = iCol + iRow * nCol
                        dGridVal = fVal(iGridIndex)
                        ' A direction of exactly 0 means the cell passes its flow nowhere, and the
                        ' routine treats every such cell as an outlet.
                        If dGridVal = 0 Then
                            iFeatureID = iFeatureID + 1
                            ' Cell centre measured from the left edge: x grows by one cell size
                            ' per column, so xMin 500, cell size 10 and column 3 give 535.
                            dX = inRaster.xMin + (iCol + 0.5) * dCellSize
                            ' Row 0 is the top row, so y falls from yMax; for example, yMax 1000
                            ' and cell size 10 give 995 for row 0 and 985 for row 1.
                            dY = inRaster.yMax - (iRow + 0.5) * dCellSize
                            oPoint = New OGR.Geometry(OGR.wkbGeometryType.wkbPoint)
                            ' The third coordinate holds the outlet number, so the number survives
                            ' even when the layer has no matching field.
                            oPoint.AddPoint(dX, dY, iFeatureID)
                            oFeature = New OGR.Feature(oFeatDef)
                            iResult = oFeature.SetGeometry(oPoint)
                            ' Only field indexes of 0 and above are set; GetFieldIndex gives -1 for a
                            ' missing field.
                            If iFieldID >= 0 Then
                                oFeature.SetField(iFieldID, iFeatureID)
                            End If
                            ' CreateFeature adds the feature to the layer. The local point and
                            ' feature are disposed straight after, because a new pair is built for
                            ' the next outlet.
                            iResult = outLayer.hLayer.CreateFeature(oFeature)
                            oPoint.Dispose()
                            oFeature.Dispose()
                        End If
                    Next
                    lCount = lCount + 1
                Next
                ' Skips the tiled block. Both paths meet at Finish, where the layer is synced
                ' once.
                GoTo Finish

LargeRaster:
                ' Shrinks fVal to one element so the failed full-size allocation is released
                ' before per-tile buffers are made.
                ReDim fVal(0)
                ' Rows per tile, chosen so a tile holds at most 4194304 cells; for example, 10000
                ' columns give 419 rows per tile.
                iTile = 4194304 \ nCol
                ' Integer division, so the loop from 0 to nTiles adds one more tile for the
                ' remainder. For example, 1000 rows in 419-row tiles give nTiles 2, with tiles
                ' starting at rows 0, 419 and 838.
                nTiles = nRow \ iTile
                lTileCount = 0
                For iTileIndex = 0 To nTiles
                    If frmProg IsNot Nothing Then
                        ' With nTiles 0 the share would divide by zero, so the single tile is
                        ' shown as half done.
                        If nTiles = 0 Then
                            iPercent = 50
                        Else
                            iPercent = CInt(lTileCount * 100 \ nTiles)
                        End If
                        If iPercent - iPrevCount >= iNext Then
                            If iPercent - iPrevCount >= iNext Then
                                iPrevCount = (iPercent \ iNext) * iNext
                                frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), _
                                                       iPrevCount)
                            End If
                        End If
                    End If
                    nStartRow = iTileIndex * iTile
                    nRows = iTile
                    ' The last tile is cut to the rows that remain; for example, a tile starting
                    ' at row 838 of 1000 covers 162 rows.
                    If (nStartRow + nRows) >= nRow Then nRows = nRow - nStartRow
                    ReDim fVal(nCol * nRows - 1)
                    bSuccess = inRaster.readBlock(0, nStartRow, nCol, nRows, fVal)
                    For iRow = 0 To nRows - 1
                        For iCol = 0 To nCol - 1
                            iGridIndex = iCol + iRow * nCol
                            dGridVal = fVal(iGridIndex)
                            If dGridVal = 0 Then
                                ' iFeatureID is not reset per tile, so numbering continues across
                                ' tiles exactly as in the whole-grid scan.
                                iFeatureID = iFeatureID + 1
                                dX = inRaster.xMin + (iCol + 0.5) * dCellSize
                                ' Adds nStartRow because iRow counts rows within the tile, while y
                                ' needs the raster row.
                                dY = inRaster.yMax - ((iRow + nStartRow) + 0.5) * dCellSize
                                oPoint = New OGR.Geometry(OGR.wkbGeometryType.wkbPoint)
                                oPoint.AddPoint(dX, dY, iFeatureID)
                                oFeature = New OGR.Feature(oFeatDef)
                                iResult = oFeature.SetGeometry(oPoint)
                                If iFieldID >= 0 Then
                                    oFeature.SetField(iFieldID, iFeatureID)
                                End If
                                iResult = outLayer.hLayer.CreateFeature(oFeature)
                                oPoint.Dispose()
                                oFeature.Dispose()
                            End If
                        Next
                    Next
                    lTileCount = lTileCount + 1
                Next

Finish:
                ' Flushes all created features to the data source once, after whichever scan ran.
                iResult = outLayer.hLayer.SyncToDisk()
                ETR_ExtractOutlets = True
            Catch ex As Exception
                ' Any exception ends the scan: the message is logged and False returned, and
                ' features created before it stay in the layer.
                bSuccess = LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(13730), False)
                ETR_ExtractOutlets = False
            End Try
        End Function

        ''' <summary>
        ''' Builds a binary stream grid from flow accumulation. A cell becomes 1 when its value is
        ''' at least dThreshhold and takes the output raster's no-data value otherwise, including
        ''' where the input is no-data. Each cell depends only on itself, so the grid can be
        ''' processed whole or in independent row tiles written back one at a time. Returns the
        ''' success of the last write, or False when a read or tile write fails or an exception is
        ''' logged.
        ''' </summary>
        Public Function ETR_CreateStreamRaster(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, _
                                               ByVal dThreshhold As Double, ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Create a stream raster using a threshold value.
            'Input variables:
            '  inRaster: Input flow accumulation raster.
            '  outRaster: Output stream raster.
            '  dThreshhold: Threshold to be used to select stream grid cells.
            'Return:
            '  True for success.
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim iGridIndex, iPercent As Integer
            Dim dGridVal As Single
            Dim fVal(0) As Single
            Dim iStream As Integer
            Dim iStreamVal(0) As Integer
            Dim nNext As Integer = 1
            Dim iPrevCount As Integer = 0
            Dim nCol, nRow As Integer
            Dim iRow, iCol As Integer
            Dim dCellSize As Double
            Dim dNoData, dStreamNoData As Double
            Dim lCount, lTileCount As Long
            Dim iTile, nTiles, iTileIndex As Integer
            Dim nStartRow, nRows, iTopRows, iBottomRows, nReadStart, nReadRows As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                nCol = inRaster.sizeX
                nRow = inRaster.sizeY
                dCellSize = inRaster.cellSize
                dNoData = inRaster.bandList(0).noDataValue
                ' Non-stream cells get this value, so later routines can tell stream from
                ' non-stream by comparing with the stream raster's no-data.
                dStreamNoData = outRaster.bandList(0).noDataValue

                ' Both the Single input buffer and the Integer output buffer must fit. If either
                ' cannot be sized, both are processed tile by tile.
                bSuccess = RasterFileTools.ETR_RedimSingle(fVal, nCol, nRow)
                If bSuccess Then
                    bSuccess = RasterFileTools.ETR_RedimInteger(iStreamVal, nCol, nRow)
                End If
                If Not bSuccess Then GoTo LargeRaster

                ' Whole-grid read; on failure the function returns False without writing anything.
                bSuccess = inRaster.readBlock(0, 0, nCol, nRow, fVal)
                If Not bSuccess Then
                    ETR_CreateStreamRaster = False
                    Exit Function
                End If

                lCount = 0
                For iRow = 0 To nRow - 1
                    If frmProg IsNot Nothing Then
                        iPercent = CInt(lCount * 100 \ nRow)
                        If iPercent - iPrevCount >= nNext Then
                            iPrevCount = (iPercent \ nNext) * nNext
                            frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                        End If
                    End If
                    For iCol = 0 To nCol - 1
                        iGridIndex = iCol + iRow * nCol
                        dGridVal = fVal(iGridIndex)
                        ' dNoData is cast to Single because fVal holds Single values. Without the
                        ' cast, a Double no-data that is not exactly representable in Single would
                        ' never match.
                        If dGridVal = CSng(dNoData) Then
                            iStream = CInt(dStreamNoData)
                        Else
                            ' The threshold is inclusive: with dThreshhold 100, a cell
                            ' accumulating 100 becomes stream and one accumulating 99.5 does not.
                            If dGridVal < dThreshhold Then
                                iStream = CInt(dStreamNoData)
                            Else
                                ' Every stream cell gets the same value 1; in this module's
                                ' pipeline, distinct link numbers come later from ETR_StreamLink.
                                iStream = 1
                            End If
                        End If
                        iStreamVal(iGridIndex) = iStream
                    Next
                    lCount = lCount + 1
                Next
                ' Writes the whole grid in one block; its result becomes the return value at
                ' Finish.
                bSuccess = outRaster.writeBlock(0, 0, nCol, nRow, iStreamVal)
                GoTo Finish

LargeRaster:
                ' Releases both full-size buffers before tile buffers are allocated.
                ReDim fVal(0)
                ReDim iStreamVal(0)

                ' Rows per tile, so each tile holds at most 4194304 cells; for example, 2000
                ' columns give 2097 rows.
                iTile = 4194304 \ nCol
                nTiles = nRow \ iTile
                lTileCount = 0
                For iTileIndex = 0 To nTiles
                    If frmProg IsNot Nothing Then
                        If nTiles = 0 Then
                            iPercent = 50
                        Else
                            iPercent = CInt(lTileCount * 100 \ nTiles)
                        End If
                        If iPercent - iPrevCount >= nNext Then
                            iPrevCount = (iPercent \ nNext) * nNext
                            frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                        End If
                    End If

                    nStartRow = iTileIndex * iTile
                    nRows = iTile
                    ' Both halo counts stay 0. A stream cell depends only on its own accumulation,
                    ' so tiles need no overlap and read and write exactly the same rows.
                    If nStartRow = 0 Then
                        iTopRows = 0
                    Else
                        iTopRows = 0
                    End If
                    ' The last tile is cut to the rows that remain.
                    If (nStartRow + nRows) >= nRow Then
                        nRows = nRow - nStartRow
                        iBottomRows = 0
                    Else
                        iBottomRows = 0
                    End If
                    nReadStart = nStartRow - iTopRows
                    nReadRows = nRows + iTopRows + iBottomRows
                    ' With no halo, nReadRows equals nRows, so the input and output buffers are
                    ' the same size and index the same cells.
                    ReDim fVal(nCol * nReadRows - 1)
                    ReDim iStreamVal(nCol * nRows - 1)

                    ' A failed tile read aborts with False; tiles already written stay in the
                    ' output raster.
                    bSuccess = inRaster.readBlock(0, nReadStart, nCol, nReadRows, fVal)
                    If Not bSuccess Then
                        ETR_CreateStreamRaster = False
                        Exit Function
                    End If

                    For iRow = 0 To nRows - 1
                        For iCol = 0 To nCol - 1
                            iGridIndex = iCol + iRow * nCol
                            dGridVal = fVal(iGridIndex)
                            If dGridVal = CSng(dNoData) Then
                                iStream = CInt(dStreamNoData)
                            Else
                                If dGridVal < dThreshhold Then
                                    iStream = CInt(dStreamNoData)
                                Else
                                    iStream = 1
                                End If
                            End If
                            iStreamVal(iGridIndex) = iStream
                        Next
                    Next

                    ' Writes the tile starting at its own first row; a failure aborts with False.
                    bSuccess = outRaster.writeBlock(0, nStartRow, nCol, nRows, iStreamVal)
                    If Not bSuccess Then
                        ETR_CreateStreamRaster = False
                        Exit Function
                    End If
                    lTileCount = lTileCount + 1
                Next

Finish:
                ETR_CreateStreamRaster = bSuccess
            Catch ex As Exception
                LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(13767), False)
                ETR_CreateStreamRaster = False
            End Try
        End Function

        ''' <summary>
        ''' Assigns Strahler orders by repeated sweeps. Each sweep calls ETR_CellOrder on every
        ''' cell, which orders a stream cell once all its inflowing stream neighbours are ordered
        ''' and then continues down its flow path. Sweeps stop after one that orders nothing. The
        ''' output raster is read in first, and only cells still holding its no-data value are
        ''' ordered, so it must start out filled with that value. Grids too large for three full
        ''' buffers are swept in row tiles with one halo row on each side, each tile written back
        ''' before the next.
        ''' </summary>
        Public Function ETR_StrahlerStreamOrder(ByRef streamRaster As clsRaster, ByRef dirRaster As clsRaster, _
                                                ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Create Strahler stream order for a stream raster.
            'Input variables:
            '  streamRaster: Input stream raster.
            '  dirRaster: Input flow direction raster.
            '  outRaster: Output Strahler stream order.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim iPercent As Integer
            Dim iDirGrid(0) As Integer
            Dim iStreamGrid(0) As Integer
            Dim iOrderGrid(0) As Integer
            Dim iUpdateCount As Integer = 0
            Dim nNext As Integer = 1
            Dim iPrevCount As Integer = 0
            Dim dNoDataDir, dCellSize As Double
            Dim nRow, nCol As Integer
            Dim dStreamOrderNoData, dNoDataStream As Double
            Dim iPass As Integer
            Dim lCount As Long
            Dim iRow, iCol As Integer
            Dim nTileRows, nTiles, iTileIndex As Integer
            Dim iTopRows, iBottomRows, nStartRow, nRows, nReadStart, nReadRows As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                ' Clears the module-wide depth record. ETR_BasinCellD8 raises this record;
                ' ETR_CellOrder does not update it.
                maxRecursionDepth = 0
                nCol = streamRaster.sizeX
                nRow = streamRaster.sizeY
                dCellSize = streamRaster.cellSize
                dNoDataStream = streamRaster.bandList(0).noDataValue
                dStreamOrderNoData = outRaster.bandList(0).noDataValue
                dNoDataDir = dirRaster.bandList(0).noDataValue

                ' The stream, direction and order buffers must all fit. If any one fails, the
                ' whole routine takes the tiled branch.
                bSuccess = RasterFileTools.ETR_RedimInteger(iStreamGrid, nCol, nRow)
                If bSuccess Then
                    bSuccess = RasterFileTools.ETR_RedimInteger(iDirGrid, nCol, nRow)
                    If bSuccess Then
                        bSuccess = RasterFileTools.ETR_RedimInteger(iOrderGrid, nCol, nRow)
                    End If
                End If

                ' ETR_CellOrder uses LastStatus as its nesting depth and stops at
                ' LogWriter.DefaultDelay, so it must start from 0 here.
                LogWriter.LastStatus = 0
                If bSuccess Then
                    bSuccess = streamRaster.readBlock(0, 0, nCol, nRow, iStreamGrid)
                    If Not bSuccess Then
                        ETR_StrahlerStreamOrder = False
                        Exit Function
                    End If
                    bSuccess = dirRaster.readBlock(0, 0, nCol, nRow, iDirGrid)
                    If Not bSuccess Then
                        ETR_StrahlerStreamOrder = False
                        Exit Function
                    End If
                    ' Loads the current order grid. Any cell whose value differs from the order
                    ' no-data counts as already ordered and is never recomputed.
                    bSuccess = outRaster.readBlock(0, 0, nCol, nRow, iOrderGrid)
                    lCount = 0
                    iPass = 0
                    'Repeat until no cell receives an order.
                    Do
                        ' ETR_CellOrder adds one to iUpdateCount ByRef for every cell it orders. A
                        ' sweep ending at 0 means no cell could be ordered, and the loop stops.
                        iUpdateCount = 0
                        iPass = iPass + 1
                        lCount = 0
                        iPrevCount = 0
                        For iRow = 0 To nRow - 1
                            If frmProg IsNot Nothing Then
                                iPercent = CInt(lCount * 100 \ nRow)
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress(EmbeddedResources.GetString(13632) & iPass.ToString, iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                                End If
                            End If
                            For iCol = 0 To nCol - 1
                                ' Whole-grid call: blockH is nRow and both halo counts are 0.
                                ' Cells whose inflows are still unordered, or that hit the depth
                                ' limit, are retried on the next sweep; progress is judged by
                                ' iUpdateCount.
                                bSuccess = ETR_CellOrder(iDirGrid, iStreamGrid, iOrderGrid, iCol, iRow, nCol, _
                                                         nRow, dNoDataStream, dStreamOrderNoData, dNoDataDir, 0, 0, iUpdateCount)
                            Next
                            lCount = lCount + 1
                        Next
                    Loop While iUpdateCount > 0
                    'Write output.
                    bSuccess = outRaster.writeBlock(0, 0, nCol, nRow, iOrderGrid)
                Else
                    ' Releases the full-size buffers before tile buffers are allocated.
                    ReDim iStreamGrid(0)
                    ReDim iOrderGrid(0)
                    ReDim iDirGrid(0)
                    iPass = 0
                    iUpdateCount = 0
                    ' Rows per tile: 4194304 divided by the width, plus 2; for example, 10000
                    ' columns give 421 rows.
                    nTileRows = 4194304 \ nCol + 2
                    ' Integer division, so the loop from 0 to nTiles covers the remainder rows
                    ' with one more tile.
                    nTiles = nRow \ nTileRows
                    lCount = 0
                    ' Each pass re-reads every tile from disk. Orders written by one tile,
                    ' including its edge rows, are therefore visible to the next tile read and to
                    ' later passes.
                    Do
                        iUpdateCount = 0
                        iPass = iPass + 1
                        lCount = 0
                        iPrevCount = 0
                        For iTileIndex = 0 To nTiles
                            If frmProg IsNot Nothing Then
                                If nTiles = 0 Then
                                    iPercent = 50
                                Else
                                    iPercent = CInt(lCount * 100 \ nTiles)
                                End If
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress(EmbeddedResources.GetString(13632) & iPass.ToString, iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                                End If
                            End If
                            nStartRow = iTileIndex * nTileRows
                            nRows = nTileRows
                            ' Every tile except the first reads one extra row above it, and every
                            ' tile except the last one extra row below. This lets inflowing
                            ' neighbours across tile edges be examined.
                            If nStartRow = 0 Then
                                iTopRows = 0
                            Else
                                iTopRows = 1
                            End If
                            If (nStartRow + nRows) >= nRow Then
                                nRows = nRow - nStartRow
                                iBottomRows = 0
                            Else
                                iBottomRows = 1
                            End If
                            ' Read window including halo rows; for example, a tile starting at row
                            ' 421 with 421 rows reads 423 rows, from 420 to 842.
                            nReadStart = nStartRow - iTopRows
                            nReadRows = nRows + iTopRows + iBottomRows
                            ReDim iStreamGrid(nCol * nReadRows - 1)
                            ReDim iOrderGrid(nCol * nReadRows - 1)
                            ReDim iDirGrid(nCol * nReadRows - 1)
                            ' Stream, order and direction blocks cover the same window. The
                            ' buffers are nReadRows tall, so the own rows start at buffer row
                            ' iTopRows.
                            bSuccess = streamRaster.readBlock(0, nReadStart, nCol, nReadRows, iStreamGrid)
                            bSuccess = outRaster.readBlock(0, nReadStart, nCol, nReadRows, iOrderGrid)
                            bSuccess = dirRaster.readBlock(0, nReadStart, nCol, nReadRows, iDirGrid)
                            If Not bSuccess Then
                                ETR_StrahlerStreamOrder = False
                                Exit Function
                            End If
                            ' Only the tile's own rows are visited; halo rows serve as neighbours
                            ' and are never ordered in this tile.
                            For iRow = iTopRows To iTopRows + nRows - 1
                                For iCol = 0 To nCol - 1
                                    ' blockH is nReadRows so inflow tests can look into halo rows,
                                    ' while iTopRows and iBottomRows keep the downstream walk
                                    ' inside the own rows.
                                    bSuccess = ETR_CellOrder(iDirGrid, iStreamGrid, iOrderGrid, iCol, iRow, nCol, _
                                                             nReadRows, dNoDataStream, dStreamOrderNoData, dNoDataDir, iTopRows, iBottomRows, iUpdateCount)
                                Next
                            Next
                            ' Writes the whole read window, halo rows included. Those rows go back
                            ' exactly as read, because ETR_CellOrder writes only inside the own
                            ' rows.
                            bSuccess = outRaster.writeBlock(0, nReadStart, nCol, nReadRows, iOrderGrid)
                            If Not bSuccess Then
                                ETR_StrahlerStreamOrder = False
                                Exit Function
                            End If
                            lCount = lCount + 1
                        Next
                    Loop While iUpdateCount > 0
                End If

                ' Returns the result of the last block write.
                ETR_StrahlerStreamOrder = bSuccess
            Catch ex As Exception
                bSuccess = LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(13812), False)
                ETR_StrahlerStreamOrder = False
            End Try
        End Function

        ''' <summary>
        ''' Orders one stream cell and then follows its flow path downstream. A cell is handled only
        ''' while it still holds the order no-data and is a stream cell. Each neighbour that is a
        ''' stream cell and holds inflowCode(k) counts as an inflow; if any inflow lacks a positive,
        ''' valid order, the cell waits for a later sweep. The order is the highest inflow order,
        ''' plus one when two or more inflows share it, or 1 for a source with no inflow.
        ''' </summary>
        Public Function ETR_CellOrder(ByRef dirGrid() As Integer, ByRef streamGrid() As Integer, _
                                      ByRef orderGrid() As Integer, ByVal col As Integer, ByVal row As Integer, _
                                      ByVal blockW As Integer, ByVal blockH As Integer, _
                                      ByVal streamNodata As Double, ByVal orderNodata As Double, ByVal dirNodata As Double, _
                                      ByVal iTop As Integer, ByVal iBottom As Integer, ByRef updateCount As Integer) As Boolean
            'Description:
            '  Internal subroutine for Strahler ordering routine.
            Dim bSuccess As Boolean
            Dim pos As Integer
            Dim maxord As Integer = 0
            Dim iDir As Integer
            Dim currx, curry As Integer
            Dim order As Integer = 0
            Dim maxordcount As Integer = 0
            bSuccess = False

            Try
                ' Depth guard: LastStatus counts nested calls. Beyond LogWriter.DefaultDelay the
                ' call returns False without changing anything, so a very long flow path is
                ' finished over several sweeps rather than by ever deeper recursion.
                If LogWriter.LastStatus > LogWriter.DefaultDelay Then
                    Return False
                End If
                ' Every normal return below first takes this increment back, keeping LastStatus
                ' equal to the current nesting depth.
                LogWriter.LastStatus = LogWriter.LastStatus + 1
                ' Index of this cell in the block. With tiles, row counts from the top of the read
                ' window, halo included.
                pos = col + row * blockW
                Dim count As Integer
                Dim dCurOrderVal As Integer
                'Get stream value for cell
                Dim dStreamVal As Integer = streamGrid(pos)
                dCurOrderVal = orderGrid(pos)

                ' Cells that already hold an order are left alone, and reaching one also ends the
                ' downstream walk that led here.
                If dCurOrderVal = CInt(orderNodata) Then
                    ' Non-stream cells are never ordered; they fall through and return False.
                    If dStreamVal <> CInt(streamNodata) Then
                        count = 0
                        maxord = 0
                        order = 0
                        maxordcount = 0
                        'Look at the eight neighbours that flow into the current cell.
                        For k As Integer = 0 To 7
                            ' Neighbour k, with offsets running clockwise from east; for example,
                            ' k = 1 is column +1, row +1, the cell to the south-east.
                            currx = col + colOffset(k)
                            curry = row + rowOffset(k)
                            ' Neighbours outside the block are ignored. The full block height
                            ' counts here, so halo rows take part in the inflow test.
                            If (currx >= 0) And (currx <= blockW - 1) Then
                                If (curry >= 0) And (curry <= blockH - 1) Then
                                    dStreamVal = streamGrid(currx + curry * blockW)
                                    If dStreamVal <> CInt(streamNodata) Then
                                        iDir = dirGrid(currx + curry * blockW)
                                        ' The neighbour drains here only when its code equals
                                        ' inflowCode(k), the direction pointing back at this cell.
                                        If iDir = inflowCode(k) Then
                                            'This neighbouring cell flows into the current cell.
                                            count = count + 1
                                            'An upstream cell without an order yet: try again in a later pass.
                                            If orderGrid(currx + curry * blockW) <= 0 Then
                                                LogWriter.LastStatus = LogWriter.LastStatus - 1
                                                Return False
                                            End If
                                            ' A positive order no-data value also means not yet
                                            ' ordered.
                                            If orderGrid(currx + curry * blockW) = CInt(orderNodata) Then
                                                LogWriter.LastStatus = LogWriter.LastStatus - 1
                                                Return False
                                            End If

                                            ' maxord keeps the highest inflow order and
                                            ' maxordcount how many inflows share it. An inflow
                                            ' lower than maxord changes neither.
                                            If maxord = 0 Then
                                                maxord = orderGrid(currx + curry * blockW)
                                                order = maxord
                                                maxordcount = 1
                                            ElseIf maxord = orderGrid(currx + curry * blockW) Then
                                                ' Another inflow with the current highest order; two
                                                ' or more of these raise the result by one.
                                                maxordcount = maxordcount + 1
                                            ElseIf maxord < orderGrid(currx + curry * blockW) Then
                                                maxord = orderGrid(currx + curry * blockW)
                                                order = maxord
                                                'How many cells have this order.
                                                maxordcount = 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next k

                        ' A stream cell with no inflowing stream neighbour is a source and starts
                        ' at order 1.
                        If count = 0 Then
                            'No streams coming into this cell - a start node.
                            maxord = 1
                        ElseIf maxordcount > 1 Then
                            ' Strahler rule: inflows of order 2 and 2 give 3, while 2 and 1, or 2,
                            ' 1 and 1, give 2.
                            maxord = maxord + 1
                        End If

                        'Assign a stream order for the current cell.
                        orderGrid(pos) = maxord
                        ' Counts the assignment so the driving sweep knows progress was made.
                        updateCount = updateCount + 1

                        ' Continues with the cell this one drains into. That cell is ordered in
                        ' the same call only if all its own inflows are now ordered, so whole
                        ' stretches of a channel can be done at once.
                        iDir = dirGrid(pos)
                        ' A code of 0 (outlet), a negative value or the direction no-data ends the
                        ' walk here.
                        If iDir > 0 Then
                            If iDir <> CInt(dirNodata) Then
                                Dim iLoc As Integer
                                ' Direction code to neighbour index; for example, 128 gives 7,
                                ' which is column +1, row -1. CInt rounds the logarithm, and an
                                ' index above 7 ends the walk.
                                iLoc = CInt(Math.Log(iDir) / ln2)
                                If iLoc > 7 Then
                                    LogWriter.LastStatus = LogWriter.LastStatus - 1
                                    Return False
                                End If
                                currx = col + colOffset(iLoc)
                                curry = row + rowOffset(iLoc)
                                If currx >= 0 And currx <= blockW - 1 Then
                                    ' The downstream cell must lie in the own rows, from iTop to
                                    ' blockH - iBottom - 1, so halo rows are never written. With a
                                    ' whole grid both limits are 0 and every row qualifies.
                                    If curry >= iTop And curry <= blockH - iBottom - 1 Then
                                        'Continue downstream.
                                        bSuccess = ETR_CellOrder(dirGrid, streamGrid, orderGrid, currx, curry, blockW, _
                                                                 blockH, streamNodata, orderNodata, dirNodata, iTop, iBottom, updateCount)
                                    End If
                                End If
                            End If
                        End If
                        ' The cell itself was ordered, so the call reports True whatever the
                        ' downstream walk returned.
                        bSuccess = True
                    End If
                End If
                ' Restores the depth counter. Cells that were not ordered return the initial
                ' False.
                LogWriter.LastStatus = LogWriter.LastStatus - 1
                Return bSuccess
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Labels stream links. Each sweep runs ETR_CellLink on every cell until a sweep assigns
        ''' nothing, and the final grid is written to outRaster. New IDs come from one counter,
        ''' iLinkID, passed ByRef through every call and never reset, so IDs run 1, 2, 3… over the
        ''' whole raster. The function returns the highest ID given, or 0 on a read or write failure
        ''' or an exception. Grids too large for three buffers are swept in row tiles with one halo
        ''' row on each side.
        ''' </summary>
        Public Function ETR_StreamLink(ByRef streamRaster As clsRaster, ByRef dirRaster As clsRaster, _
                                       ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Integer
            'Description:
            '  Delineate stream links in a stream raster.
            'Input variables:
            '  streamRaster: Input stream raster.
            '  dirRaster: Input flow direction raster.
            '  outRaster: Output stream link raster.
            '  frmProg: Progress dialog.
            'Return:
            '  Number of links found; 0 if an error occurs.
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim iPercent As Integer
            Dim iDirGrid(0) As Integer
            Dim iLinkID As Integer
            Dim iPrevCount, nNext As Integer
            Dim iLinkGrid(0) As Integer
            Dim iStreamGrid(0) As Integer
            Dim iLinks As Integer = 0
            iLinkID = 0
            nNext = 1
            iPrevCount = 0
            Dim dCellSize, dNoDataDir As Double
            Dim nRow, nCol As Integer
            Dim dLinkNoData, dNoDataStream As Double
            Dim iPass As Integer
            Dim lCount As Long
            Dim iRow, iCol As Integer
            Dim nTileRows, nTiles, iTileIndex As Integer
            Dim iTopRows, iBottomRows, nStartRow, nRows, nReadStart, nReadRows As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                ' ETR_CellLink uses LastStatus as its nesting depth, so the counter starts at 0.
                LogWriter.LastStatus = 0
                nCol = streamRaster.sizeX
                nRow = streamRaster.sizeY
                dCellSize = streamRaster.cellSize
                dNoDataStream = streamRaster.bandList(0).noDataValue
                dLinkNoData = outRaster.bandList(0).noDataValue
                dNoDataDir = dirRaster.bandList(0).noDataValue

                ' The stream, direction and link buffers must all fit; otherwise the tiled branch
                ' is used.
                bSuccess = RasterFileTools.ETR_RedimInteger(iStreamGrid, nCol, nRow)
                If bSuccess Then
                    bSuccess = RasterFileTools.ETR_RedimInteger(iDirGrid, nCol, nRow)
                    If bSuccess Then
                        bSuccess = RasterFileTools.ETR_RedimInteger(iLinkGrid, nCol, nRow)
                    End If
                End If

                If bSuccess Then
                    bSuccess = streamRaster.readBlock(0, 0, nCol, nRow, iStreamGrid)
                    If Not bSuccess Then
                        ETR_StreamLink = 0
                        Exit Function
                    End If
                    bSuccess = dirRaster.readBlock(0, 0, nCol, nRow, iDirGrid)
                    If Not bSuccess Then
                        ETR_StreamLink = 0
                        Exit Function
                    End If
                    ' Existing link values steer ETR_CellLink, which labels only cells holding the
                    ' link no-data, so outRaster must start filled with it.
                    bSuccess = outRaster.readBlock(0, 0, nCol, nRow, iLinkGrid)
                    lCount = 0
                    iPass = 0
                    Do
                        ' Counts the cells labelled in this sweep, and zero ends the loop.
                        ' iLinkID, by contrast, keeps growing across sweeps.
                        iLinks = 0
                        iPass = iPass + 1
                        lCount = 0
                        iPrevCount = 0
                        For iRow = 0 To nRow - 1
                            If frmProg IsNot Nothing Then
                                iPercent = CInt(lCount * 100 \ nRow)
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress(EmbeddedResources.GetString(13632) & iPass.ToString, iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                                End If
                            End If
                            For iCol = 0 To nCol - 1
                                ' Whole-grid call with no halo rows. An unlabelled cell whose
                                ' single inflow has no link yet is retried on the next sweep.
                                bSuccess = ETR_CellLink(iDirGrid, iStreamGrid, iLinkGrid, iCol, iRow, nCol, _
                                                        nRow, dNoDataStream, dLinkNoData, dNoDataDir, 0, 0, iLinkID, iLinks)
                            Next
                            lCount = lCount + 1
                        Next
                    Loop While iLinks > 0
                    'Write output.
                    bSuccess = outRaster.writeBlock(0, 0, nCol, nRow, iLinkGrid)
                Else
                    ReDim iStreamGrid(0)
                    ReDim iLinkGrid(0)
                    ReDim iDirGrid(0)
                    iPass = 0
                    iLinks = 0
                    ' Rows per tile, so a tile holds at most 4194304 cells; unlike the ordering
                    ' routine, no extra rows are added.
                    nTileRows = 4194304 \ nCol
                    nTiles = nRow \ nTileRows
                    lCount = 0
                    Do
                        iLinks = 0
                        iPass = iPass + 1
                        lCount = 0
                        iPrevCount = 0
                        For iTileIndex = 0 To nTiles
                            If frmProg IsNot Nothing Then
                                If nTiles = 0 Then
                                    iPercent = 50
                                Else
                                    iPercent = CInt(lCount * 100 \ nTiles)
                                End If
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress(EmbeddedResources.GetString(13632) & iPass.ToString, iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                                End If
                            End If
                            nStartRow = iTileIndex * nTileRows
                            nRows = nTileRows
                            ' Interior tile edges get one halo row each so the inflow count sees
                            ' neighbours in adjacent tiles; for example, with 419-row tiles the
                            ' second tile reads rows 418 to 838.
                            If nStartRow = 0 Then
                                iTopRows = 0
                            Else
                                iTopRows = 1
                            End If
                            If (nStartRow + nRows) >= nRow Then
                                nRows = nRow - nStartRow
                                iBottomRows = 0
                            Else
                                iBottomRows = 1
                            End If
                            nReadStart = nStartRow - iTopRows
                            nReadRows = nRows + iTopRows + iBottomRows
                            ReDim iStreamGrid(nCol * nReadRows - 1)
                            ReDim iLinkGrid(nCol * nReadRows - 1)
                            ReDim iDirGrid(nCol * nReadRows - 1)
                            bSuccess = streamRaster.readBlock(0, nReadStart, nCol, nReadRows, iStreamGrid)
                            bSuccess = outRaster.readBlock(0, nReadStart, nCol, nReadRows, iLinkGrid)
                            bSuccess = dirRaster.readBlock(0, nReadStart, nCol, nReadRows, iDirGrid)
                            If Not bSuccess Then
                                ETR_StreamLink = 0
                                Exit Function
                            End If
                            ' Only the own rows are labelled; halo rows act as neighbours.
                            For iRow = iTopRows To iTopRows + nRows - 1
                                For iCol = 0 To nCol - 1
                                    ' iLinkID is shared across tiles and passes, so IDs stay
                                    ' unique over the whole raster.
                                    bSuccess = ETR_CellLink(iDirGrid, iStreamGrid, iLinkGrid, iCol, iRow, nCol, _
                                                            nReadRows, dNoDataStream, dLinkNoData, dNoDataDir, iTopRows, iBottomRows, iLinkID, iLinks)
                                Next
                            Next
                            ' Writes back the whole read window. Halo rows go back as read,
                            ' because ETR_CellLink writes only inside the own rows.
                            bSuccess = outRaster.writeBlock(0, nReadStart, nCol, nReadRows, iLinkGrid)
                            If Not bSuccess Then
                                ETR_StreamLink = 0
                                Exit Function
                            End If
                            lCount = lCount + 1
                        Next
                    Loop While iLinks > 0
                End If

                ' IDs are consecutive from 1, so the highest ID handed out equals the number of
                ' links.
                ETR_StreamLink = iLinkID
            Catch ex As Exception
                bSuccess = LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(13859), False)
                ETR_StreamLink = 0
            End Try
        End Function

        ''' <summary>
        ''' Assigns a link ID to one unlabelled stream cell and then walks downstream. It counts the
        ''' stream neighbours whose code equals inflowCode(k). With none the cell is a source, and
        ''' with two or more it is a junction; either way it takes a fresh ID from linkID. With
        ''' exactly one inflow the cell continues that neighbour's ID, or waits for a later sweep
        ''' when the neighbour has none yet. For example, a junction gets N+1 and the channel below
        ''' inherits N+1 cell by cell.
        ''' </summary>
        Public Function ETR_CellLink(ByRef dirGrid() As Integer, ByRef streamGrid() As Integer, _
                                     ByRef linkGrid() As Integer, ByVal col As Integer, ByVal row As Integer, _
                                     ByVal blockW As Integer, ByVal blockH As Integer, _
                                     ByVal streamNodata As Double, ByVal linkNodata As Double, ByVal dirNodata As Double, _
                                     ByVal iTop As Integer, ByVal iBottom As Integer, ByRef linkID As Integer, ByRef updateCount As Integer) As Boolean
            'Description:
            '  Internal subroutine for stream link delineation.
            Dim bSuccess As Boolean
            Dim pos As Integer
            Dim iAssigned As Integer = 0
            bSuccess = False
            Dim iDir As Integer

            Try
                ' Depth guard, as in ETR_CellOrder: beyond LogWriter.DefaultDelay nested calls,
                ' the cell is left for a later sweep.
                If LogWriter.LastStatus > LogWriter.DefaultDelay Then
                    Return False
                End If
                ' Every normal return below takes this increment back.
                LogWriter.LastStatus = LogWriter.LastStatus + 1
                pos = col + row * blockW
                Dim currx, curry, dCurOrderVal, iCount As Integer
                'Get stream value for cell
                Dim currentRowCellValue As Integer = streamGrid(pos)
                dCurOrderVal = linkGrid(pos)

                ' Only cells still holding the link no-data are labelled, and reaching a labelled
                ' cell stops the downstream walk.
                If dCurOrderVal = CInt(linkNodata) Then
                    If currentRowCellValue <> CInt(streamNodata) Then
                        iCount = 0
                        iAssigned = 0
                        ' Counts inflowing stream neighbours and remembers the link of a labelled
                        ' one.
                        For k As Integer = 0 To 7
                            currx = col + colOffset(k)
                            curry = row + rowOffset(k)
                            If (currx >= 0) And (currx <= blockW - 1) Then
                                If (curry >= 0) And (curry <= blockH - 1) Then
                                    currentRowCellValue = streamGrid(currx + curry * blockW)
                                    If currentRowCellValue <> CInt(streamNodata) Then
                                        iDir = dirGrid(currx + curry * blockW)
                                        ' An inflow is a stream neighbour whose code equals
                                        ' inflowCode(k), pointing back at this cell.
                                        If iDir = inflowCode(k) Then
                                            'This neighbouring cell flows into the current cell.
                                            iCount = iCount + 1
                                            ' Only a positive value that is not the link no-data
                                            ' counts as a link. With several labelled inflows the
                                            ' last one seen is kept, but it matters only when
                                            ' there is exactly one inflow.
                                            If linkGrid(currx + curry * blockW) > 0 Then
                                                If linkGrid(currx + curry * blockW) <> CInt(linkNodata) Then
                                                    iAssigned = linkGrid(currx + curry * blockW)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next k

                        ' Sources and junctions both start new links, so each link begins either
                        ' at a source or at the junction cell where two or more channels meet.
                        If iCount = 0 Then
                            'No streams coming into this cell: start a new link.
                            linkID = linkID + 1
                            iAssigned = linkID
                        ElseIf iCount >= 2 Then
                            'A junction: start a new link.
                            linkID = linkID + 1
                            ' For example, with 5 IDs given so far, a junction cell gets 6, and
                            ' the channel below it inherits 6 until the next junction.
                            iAssigned = linkID
                        ElseIf iAssigned = 0 Then
                            'The single upstream cell has no link yet.
                            LogWriter.LastStatus = LogWriter.LastStatus - 1
                            Return False
                        End If

                        'Assign a link value to the current cell.
                        linkGrid(pos) = iAssigned
                        ' Counts the assignment for the driving sweep.
                        updateCount = updateCount + 1
                        ' Continues downstream so a whole link is labelled in one call. The walk
                        ' stops at an already labelled cell, a non-stream cell, an invalid code,
                        ' the block or halo limits, or the depth limit. A downstream junction
                        ' takes a fresh ID and carries it on.
                        iDir = dirGrid(pos)
                        If iDir > 0 Then
                            If iDir <> CInt(dirNodata) Then
                                Dim iLoc As Integer
                                ' Code to neighbour index, as in ETR_CellOrder; an index above 7
                                ' ends the walk.
                                iLoc = CInt(Math.Log(iDir) / ln2)
                                If iLoc > 7 Then
                                    LogWriter.LastStatus = LogWriter.LastStatus - 1
                                    Return False
                                End If
                                currx = col + colOffset(iLoc)
                                curry = row + rowOffset(iLoc)
                                If currx >= 0 And currx <= blockW - 1 Then
                                    ' Halo rows are never labelled here; with a whole grid both
                                    ' limits are 0.
                                    If curry >= iTop And curry <= blockH - iBottom - 1 Then
                                        bSuccess = ETR_CellLink(dirGrid, streamGrid, linkGrid, currx, curry, blockW, _
                                                                blockH, streamNodata, linkNodata, dirNodata, iTop, iBottom, linkID, updateCount)
                                    End If
                                End If
                            End If
                        End If
                        ' The cell was labelled, so True is reported regardless of the downstream
                        ' result.
                        bSuccess = True
                    End If
                End If
                LogWriter.LastStatus = LogWriter.LastStatus - 1
                Return bSuccess
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Vectorises a stream raster in stages. ETR_StreamLink writes link IDs into a temporary
        ''' Int32 raster, and ETR_StreamNodes writes node IDs into a second one. Row tiles of both,
        ''' with directions and cell-centre coordinates, then go to BuildStreamSegments, which fills
        ''' a clsStream array sized by the highest link ID. ETR_WriteStreams turns that array into
        ''' line features, and ETR_WriteStreamNodes optionally writes the nodes. Both temporary
        ''' rasters are closed after use and deleted in Finally, even when a step fails.
        ''' </summary>
        Public Function ETR_StreamRasterToFeatures(ByRef streamRaster As clsRaster, ByRef dirRaster As clsRaster, _
                                                   ByRef streamLayer As clsLayer, ByRef nodeLayer As clsLayer, ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Convert a stream raster to a stream feature layer,
            '    including links and stream nodes.
            'Input variables:
            '  streamRaster: Input stream raster.
            '  dirRaster: Input flow direction raster.
            '  streamLayer: Output stream feature layer.
            '  nodeLayer: Optional output stream node layer.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim iPercent As Integer
            Dim iDirGrid(0) As Integer
            Dim iLinkGrid(0) As Integer
            Dim iNodeGrid(0) As Integer
            Dim TempLinkRaster As clsRaster = Nothing
            Dim TempNodeRaster As clsRaster = Nothing
            Dim nNext As Integer = 1
            Dim iPrevCount As Integer = 0

            Try
                Dim iTile As Integer
                Dim dCellSize, dCellSizeStream, dNoDataDir, dXMin, linkRasterNodata, nodeRasterNodata, dYMax As Double
                Dim dX(), dY() As Double
                Dim iStreamFeatures, nRow, nCol, iLinkID As Integer
                Dim linkRasterDataType, nodeRasterDataType As GDAL.DataType
                Dim lTileCount As Long
                Dim token1, TempLinkRasterPath, token2, TempNodeRasterPath, prefDerivedFilePath As String
                Dim nTiles As Integer
                Dim streamArray() As clsStream
                Dim dNoData As Double
                Dim iCol, nStartRow, nRows, iTileIndex, iRow As Integer

                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                nCol = streamRaster.sizeX
                nRow = streamRaster.sizeY
                dCellSize = streamRaster.cellSize
                dNoData = streamRaster.bandList(0).noDataValue
                dNoDataDir = dirRaster.bandList(0).noDataValue
                ' Temporary rasters go into the directory from LogWriter.TempDirectory and are
                ' deleted in Finally.
                prefDerivedFilePath = LogWriter.TempDirectory()
                ' A fresh temporary name is taken for each raster, so the link and node rasters
                ' never share a file.
                token1 = RasterFileTools.ETR_GetTempRasterName(EmbeddedResources.GetString(4208), "")
                TempLinkRasterPath = prefDerivedFilePath & EmbeddedResources.GetString(4235) & token1
                TempLinkRaster = New clsRaster
                linkRasterDataType = GDAL.DataType.GDT_Int32
                ' Int32.MinValue as no-data leaves every positive ID free, and ETR_StreamLink
                ' labels only cells still holding it.
                linkRasterNodata = Int32.MinValue
                ' Created from streamRaster with Int32 cells; the tile reads below use the stream
                ' raster's width and height on it.
                bSuccess = TempLinkRaster.createFromRaster(TempLinkRasterPath, streamRaster, 1, linkRasterNodata, linkRasterDataType)
                If Not bSuccess Then Return False
                'Delineate stream links.
                iLinkID = ETR_StreamLink(streamRaster, dirRaster, TempLinkRaster, frmProg)
                If Not bSuccess Then Return False
                token2 = RasterFileTools.ETR_GetTempRasterName(EmbeddedResources.GetString(4208), "")
                TempNodeRasterPath = prefDerivedFilePath & EmbeddedResources.GetString(4235) & token2
                TempNodeRaster = New clsRaster
                nodeRasterDataType = GDAL.DataType.GDT_Int32
                nodeRasterNodata = Int32.MinValue
                bSuccess = TempNodeRaster.createFromRaster(TempNodeRasterPath, streamRaster, 1, nodeRasterNodata, nodeRasterDataType)
                If Not bSuccess Then Return False
                'Assign stream node IDs.
                bSuccess = ETR_StreamNodes(streamRaster, dirRaster, TempNodeRaster, frmProg)
                If Not bSuccess Then Return False

                ReDim dX(0)
                ReDim dY(0)
                ' Rows per tile, so a tile holds at most 4194304 cells.
                iTile = 4194304 \ nCol
                nTiles = nRow \ iTile
                dCellSizeStream = streamRaster.cellSize
                dXMin = streamRaster.xMin
                dYMax = streamRaster.yMax
                ' Column centres are the same for every tile, so they are computed once; for
                ' example, xMin 0 and cell size 10 give 5, 15, 25…
                ReDim dX(nCol - 1)
                For iCol = 0 To nCol - 1
                    dX(iCol) = dXMin + (iCol + 0.5) * dCellSizeStream
                Next
                'Collect stream segments tile by tile.
                Dim streamSegments(iLinkID) As clsStream
                ' streamSegments has iLinkID + 1 slots, indexes 0 to iLinkID, so every link ID
                ' from 1 upward has its own index; for example, 12 links give 13 slots.
                ' streamArray refers to the same array object.
                streamArray = streamSegments
                lTileCount = 0
                iPrevCount = 0
                ' One pass over row tiles; BuildStreamSegments receives the same streamArray for
                ' every tile.
                For iTileIndex = 0 To nTiles
                    If frmProg IsNot Nothing Then
                        If nTiles = 0 Then
                            iPercent = 50
                        Else
                            iPercent = CInt(lTileCount * 100 \ nTiles)
                        End If
                        If iPercent - iPrevCount >= nNext Then
                            iPrevCount = (iPercent \ nNext) * nNext
                            frmProg.updateProgress(EmbeddedResources.GetString(13888), iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                        End If
                    End If
                    nStartRow = iTileIndex * iTile
                    nRows = iTile
                    ' Here nRows is one less than the rows read, because every block reads nRows +
                    ' 1 rows. Full tiles therefore overlap the next tile by one row, and the last
                    ' tile ends at the last raster row. For example, 1000 rows in 419-row tiles
                    ' read rows 0–419, 419–838 and 838–999.
                    If nStartRow + nRows >= nRow Then nRows = nRow - nStartRow - 1
                    ' Each block holds nRows + 1 rows, and the link, node and direction blocks are
                    ' sized and read for the same window.
                    bSuccess = RasterFileTools.ETR_RedimInteger(iLinkGrid, nCol, nRows + 1)
                    bSuccess = TempLinkRaster.readBlock(0, nStartRow, nCol, nRows + 1, iLinkGrid)
                    bSuccess = RasterFileTools.ETR_RedimInteger(iNodeGrid, nCol, nRows + 1)
                    bSuccess = TempNodeRaster.readBlock(0, nStartRow, nCol, nRows + 1, iNodeGrid)
                    bSuccess = RasterFileTools.ETR_RedimInteger(iDirGrid, nCol, nRows + 1)
                    bSuccess = dirRaster.readBlock(0, nStartRow, nCol, nRows + 1, iDirGrid)
                    ' Row centres for this window, indexed from the tile's first row; for example,
                    ' yMax 1000, cell size 10 and start row 20 give 795 for its first row.
                    ReDim dY(nRows)
                    For iRow = 0 To nRows
                        dY(iRow) = dYMax - ((nStartRow + iRow) + 0.5) * dCellSizeStream
                    Next
                    ' Hands the tile's link, node and direction blocks, the column and row centres
                    ' and the three no-data values to BuildStreamSegments, together with the
                    ' shared streamArray.
                    bSuccess = BuildStreamSegments(iLinkGrid, iNodeGrid, iDirGrid, dX, dY, streamArray, linkRasterNodata, nodeRasterNodata, dNoDataDir)
                    ' Writes the node block back to the temporary node raster before the next
                    ' tile, so whatever it holds after BuildStreamSegments is what
                    ' ETR_WriteStreamNodes reads later.
                    bSuccess = TempNodeRaster.writeBlock(0, nStartRow, nCol, nRows + 1, iNodeGrid)
                    lTileCount = lTileCount + 1
                Next

                ' Turns the collected segments into line features, then flushes the stream layer.
                iStreamFeatures = ETR_WriteStreams(streamLayer, streamArray, frmProg)
                iStep = streamLayer.hLayer.SyncToDisk()

                ' Nodes are written only when a node layer is given. They are read back from the
                ' temporary node raster, not from the segments.
                If nodeLayer IsNot Nothing Then
                    iStreamFeatures = ETR_WriteStreamNodes(TempNodeRaster, nodeLayer, frmProg)
                End If
                ' Closes both temporary rasters before returning; Finally then deletes their
                ' files.
                Dim bClosed As Boolean = TempLinkRaster.ComputeStatsAndClose()
                TempNodeRaster.ComputeStatsAndClose()
                Return bSuccess
            Catch ex As Exception
                bSuccess = LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(13923), False)
                Return False
            Finally
                ' Runs on success, failure and exception alike, so the temporary files are removed
                ' whichever step ended the function.
                If TempLinkRaster IsNot Nothing Then
                    Dim bDeleted As Boolean = TempLinkRaster.deleteRaster()
                End If
                If TempNodeRaster IsNot Nothing Then
                    TempNodeRaster.deleteRaster()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Numbers the nodes of a stream network. A stream cell gets the next ID when its direction
        ''' is 0 (an outlet), when no stream neighbour flows into it (a source), or when two or more
        ''' do (a junction). Cells with exactly one inflow keep whatever the output raster already
        ''' held. IDs run 1, 2, 3… in row-major scan order and continue across tiles. Large grids
        ''' use row tiles with one halo row on each side, so inflows across tile edges are counted.
        ''' </summary>
        Public Function ETR_StreamNodes(ByRef streamRaster As clsRaster, ByRef dirRaster As clsRaster, _
                                        ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Assign node IDs to stream nodes (sources, junctions and outlets).
            'Input variables:
            '  streamRaster: Input stream raster.
            '  dirRaster: Input flow direction raster.
            '  outRaster: Output stream node raster.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim iLinks As Integer
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim iGridIndex, iPercent As Integer
            Dim iDirGrid(0) As Integer
            Dim iDir As Integer
            Dim curx, curz, nValue, iPrevCount, nNext As Integer
            Dim iOutGrid(0) As Integer
            Dim iStreamGrid(0) As Integer
            Dim iGridVal As Integer
            nNext = 1
            iPrevCount = 0
            Dim dCellSize, dNoDataDir As Double
            Dim nRow, nCol As Integer
            Dim dStreamNoData, dNoDataStream As Double
            Dim lCount As Long
            Dim iRow, iCol, iNeighbor As Integer
            Dim iTile, iTopRows, iBottomRows, nStartRow, nRows, nReadStart, nReadRows As Integer
            Dim lTileCount As Long
            Dim nTiles, iTileIndex As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(13976), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                nCol = streamRaster.sizeX
                nRow = streamRaster.sizeY
                dCellSize = streamRaster.cellSize
                dNoDataStream = streamRaster.bandList(0).noDataValue
                ' Read from the output raster. Cells that are not nodes keep whatever value the
                ' output raster already held.
                dStreamNoData = outRaster.bandList(0).noDataValue
                dNoDataDir = dirRaster.bandList(0).noDataValue

                ' The stream, direction and node buffers must all fit; otherwise processing is
                ' tiled.
                bSuccess = RasterFileTools.ETR_RedimInteger(iStreamGrid, nCol, nRow)
                If bSuccess Then
                    bSuccess = RasterFileTools.ETR_RedimInteger(iDirGrid, nCol, nRow)
                    If bSuccess Then
                        bSuccess = RasterFileTools.ETR_RedimInteger(iOutGrid, nCol, nRow)
                    End If
                End If
                ' A sizing failure switches to row tiles rather than failing.
                If Not bSuccess Then GoTo LargeRaster

                bSuccess = streamRaster.readBlock(0, 0, nCol, nRow, iStreamGrid)
                If Not bSuccess Then
                    ETR_StreamNodes = False
                    Exit Function
                End If
                bSuccess = dirRaster.readBlock(0, 0, nCol, nRow, iDirGrid)
                If Not bSuccess Then
                    ETR_StreamNodes = False
                    Exit Function
                End If
                ' Starts from the output raster's current values, which non-node cells keep.
                bSuccess = outRaster.readBlock(0, 0, nCol, nRow, iOutGrid)
                lCount = 0
                For iRow = 0 To nRow - 1
                    If frmProg IsNot Nothing Then
                        iPercent = CInt(lCount * 100 \ nRow)
                        If iPercent - iPrevCount >= nNext Then
                            iPrevCount = (iPercent \ nNext) * nNext
                            frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                        End If
                    End If
                    For iCol = 0 To nCol - 1
                        iGridIndex = iCol + iRow * nCol
                        ' Node IDs come from one counter, iLinks, which starts at 0 and rises by
                        ' one for each node in scan order, continuing across tiles.
                        iGridVal = iStreamGrid(iGridIndex)
                        ' Non-stream cells are never nodes.
                        If iGridVal <> CInt(dNoDataStream) Then
                            iDir = iDirGrid(iGridIndex)
                            ' A direction of 0 marks an outlet, which is a node whatever its
                            ' inflows.
                            If iDir = 0 Then
                                'Outlet.
                                iLinks = iLinks + 1
                                iOutGrid(iGridIndex) = iLinks
                            ElseIf iDir <> CInt(dNoDataDir) Then
                                'Count the stream cells flowing into this cell.
                                nValue = 0
                                ' Counts the stream neighbours that drain into this cell.
                                iNeighbor = 0
                                Do
                                    curx = iCol + colOffset(iNeighbor)
                                    curz = iRow + rowOffset(iNeighbor)
                                    ' Neighbours beyond the grid edge are skipped, so edge cells
                                    ' count only their inside neighbours.
                                    If (curx >= 0) And (curx <= nCol - 1) Then
                                        If (curz >= 0) And (curz <= nRow - 1) Then
                                            iGridVal = iStreamGrid(curx + curz * nCol)
                                            If iGridVal <> CInt(dNoDataStream) Then
                                                iDir = iDirGrid(curx + curz * nCol)
                                                ' A neighbour drains here when its code points back
                                                ' at this cell; for example, the north-east
                                                ' neighbour (index 7, column +1, row -1) must hold
                                                ' 8, which points south-west.
                                                If iDir = inflowCode(iNeighbor) Then
                                                    nValue = nValue + 1
                                                End If
                                            End If
                                        End If
                                    End If
                                    iNeighbor = iNeighbor + 1
                                Loop While iNeighbor <= 7

                                ' No inflow means a source node.
                                If nValue = 0 Then
                                    iLinks = iLinks + 1
                                    iOutGrid(iGridIndex) = iLinks
                                ElseIf nValue >= 2 Then
                                    ' Two or more inflows mean a junction node. With exactly one
                                    ' inflow the cell is plain channel and gets no ID.
                                    iLinks = iLinks + 1
                                    iOutGrid(iGridIndex) = iLinks
                                End If
                            End If
                        End If
                    Next
                    lCount = lCount + 1
                Next
                'Write output.
                bSuccess = outRaster.writeBlock(0, 0, nCol, nRow, iOutGrid)
                GoTo Finish

LargeRaster:
                ReDim iStreamGrid(0)
                ReDim iOutGrid(0)
                ReDim iDirGrid(0)

                iTile = 4194304 \ nCol
                nTiles = nRow \ iTile
                lTileCount = 0
                For iTileIndex = 0 To nTiles
                    If frmProg IsNot Nothing Then
                        If nTiles = 0 Then
                            iPercent = 50
                        Else
                            iPercent = CInt(lTileCount * 100 \ nTiles)
                        End If
                        If iPercent - iPrevCount >= nNext Then
                            iPrevCount = (iPercent \ nNext) * nNext
                            frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                        End If
                    End If
                    nStartRow = iTileIndex * iTile
                    nRows = iTile
                    ' Tiles other than the first and last read one halo row above and below, so
                    ' inflows across tile edges are counted; for example, with 419-row tiles the
                    ' second tile reads rows 418 to 838.
                    If nStartRow = 0 Then
                        iTopRows = 0
                    Else
                        iTopRows = 1
                    End If
                    If (nStartRow + nRows) >= nRow Then
                        nRows = nRow - nStartRow
                        iBottomRows = 0
                    Else
                        iBottomRows = 1
                    End If
                    nReadStart = nStartRow - iTopRows
                    nReadRows = nRows + iTopRows + iBottomRows
                    ReDim iStreamGrid(nCol * nReadRows - 1)
                    ReDim iOutGrid(nCol * nReadRows - 1)
                    ReDim iDirGrid(nCol * nReadRows - 1)
                    bSuccess = streamRaster.readBlock(0, nReadStart, nCol, nReadRows, iStreamGrid)
                    bSuccess = outRaster.readBlock(0, nReadStart, nCol, nReadRows, iOutGrid)
                    bSuccess = dirRaster.readBlock(0, nReadStart, nCol, nReadRows, iDirGrid)
                    If Not bSuccess Then
                        ETR_StreamNodes = False
                        Exit Function
                    End If

                    ' Only own rows get IDs; halo rows serve only as neighbours.
                    For iRow = iTopRows To iTopRows + nRows - 1
                        For iCol = 0 To nCol - 1
                            iGridIndex = iCol + iRow * nCol
                            iGridVal = iStreamGrid(iGridIndex)
                            If iGridVal <> CInt(dNoDataStream) Then
                                iDir = iDirGrid(iGridIndex)
                                If iDir = 0 Then
                                    iLinks = iLinks + 1
                                    iOutGrid(iGridIndex) = iLinks
                                ElseIf iDir <> CInt(dNoDataDir) Then
                                    nValue = 0
                                    iNeighbor = 0
                                    Do
                                        curx = iCol + colOffset(iNeighbor)
                                        curz = iRow + rowOffset(iNeighbor)
                                        If (curx >= 0) And (curx <= nCol - 1) Then
                                            ' The bound is the read window's height, so halo rows
                                            ' are tested as neighbours.
                                            If (curz >= 0) And (curz <= nReadRows - 1) Then
                                                iGridVal = iStreamGrid(curx + curz * nCol)
                                                If iGridVal <> CInt(dNoDataStream) Then
                                                    iDir = iDirGrid(curx + curz * nCol)
                                                    If iDir = inflowCode(iNeighbor) Then
                                                        nValue = nValue + 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                        iNeighbor = iNeighbor + 1
                                    Loop While iNeighbor <= 7

                                    If nValue = 0 Then
                                        iLinks = iLinks + 1
                                        iOutGrid(iGridIndex) = iLinks
                                    ElseIf nValue >= 2 Then
                                        iLinks = iLinks + 1
                                        iOutGrid(iGridIndex) = iLinks
                                    End If
                                End If
                            End If
                        Next
                    Next

                    ' Writes the whole read window back. Halo rows return as read, because only
                    ' own rows were changed.
                    bSuccess = outRaster.writeBlock(0, nReadStart, nCol, nReadRows, iOutGrid)
                    If Not bSuccess Then
                        ETR_StreamNodes = False
                        Exit Function
                    End If
                    lTileCount = lTileCount + 1
                Next

Finish:
                ETR_StreamNodes = bSuccess
            Catch ex As Exception
                bSuccess = LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(14009), False)
                ETR_StreamNodes = False
            End Try
        End Function

        ''' <summary>
        ''' Writes one line feature per non-empty clsStream in streamArray, copying its id, fromNode
        ''' and toNode into the three fields when the layer has them. A stream with one point list
        ''' is written as it stands. With several lists, they are chained end to start from the
        ''' stream's start point, each list used at most once. Lines with fewer than two points are
        ''' skipped. Returns the number of features created, or 0 on exception.
        ''' </summary>
        Public Function ETR_WriteStreams(ByRef outLayer As clsLayer, ByRef streamArray() As clsStream, _
                                         ByRef frmProg As frmRun) As Integer
            'Description:
            '  Write stream segments into an output feature layer.
            'Input variables:
            '  outLayer: Output stream layer.
            '  streamArray: Array of stream segments.
            '  frmProg: Progress dialog.
            'Return:
            '  Number of features written; 0 if failed.
            Dim iStep As Integer
            Dim iPercent As Integer
            Dim oFeatureDef As OGR.FeatureDefn
            Dim iStreamFeatures As Integer
            Dim oGeom As OGR.Geometry = Nothing
            ' Fetched once as the template for every line feature.
            oFeatureDef = outLayer.hLayer.GetLayerDefn()
            iStreamFeatures = 0
            Dim oFeature As OGR.Feature
            Dim singleStreamSegmentList As List(Of clsTopPnt)
            Dim iPrevCount As Integer
            Dim iNext As Integer = 1
            iPrevCount = 0
            Dim tStream As clsStream
            Dim streamList As List(Of List(Of clsTopPnt))
            Dim iLinkFieldID, iLinkStartID, iLinkEndID, scx, iResult As Integer
            Dim datalen As Double
            Dim i2 As Integer
            Dim bFound As Boolean
            Dim jointSegmentList As List(Of clsTopPnt)
            Dim dX, dY As Double
            Dim scElement As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, iNext)
                    frmProg.initStep(EmbeddedResources.GetString(14040), EmbeddedResources.GetString(7188), 0, iStep, iNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If
                ' Only indexes of 0 and above are set below; GetFieldIndex gives -1 for a missing field.
                iLinkFieldID = oFeatureDef.GetFieldIndex(EmbeddedResources.GetString(14079))
                ' Start-node and end-node fields are looked up the same way, and each is filled
                ' independently of the others.
                iLinkStartID = oFeatureDef.GetFieldIndex(EmbeddedResources.GetString(14098))
                iLinkEndID = oFeatureDef.GetFieldIndex(EmbeddedResources.GetString(14117))

                outLayer.hLayer.ResetReading()
                For scx = 0 To streamArray.Length - 1
                    If frmProg IsNot Nothing Then
                        ' Progress is the share of array slots visited.
                        iPercent = (scx * 100) \ streamArray.Length
                        If iPercent - iPrevCount >= iNext Then
                            iPrevCount = (iPercent \ iNext) * iNext
                            frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                        End If
                    End If
                    tStream = streamArray(scx)
                    ' Slots that were never filled stay Nothing and are skipped.
                    If tStream IsNot Nothing Then
                        streamList = tStream.segmentList
                        ' A stream with exactly one point list needs no joining and is written
                        ' directly.
                        If streamList.Count = 1 Then
                            'A single segment is written as it is.
                            singleStreamSegmentList = streamList.First
                            ' A line needs at least two points, so a single-point list produces no
                            ' feature.
                            If singleStreamSegmentList.Count > 1 Then
                                oGeom = New OGR.Geometry(OGR.wkbGeometryType.wkbLineString)
                                For i2 = 0 To singleStreamSegmentList.Count - 1
                                    oGeom.AddPoint(singleStreamSegmentList(i2).x, singleStreamSegmentList(i2).y, 0)
                                Next
                                oFeature = New OGR.Feature(oFeatureDef)
                                datalen = oGeom.Length()
                                iResult = oFeature.SetGeometry(oGeom)
                                ' Attributes come from the clsStream itself: its id, fromNode and
                                ' toNode.
                                If iLinkFieldID >= 0 Then
                                    oFeature.SetField(iLinkFieldID, tStream.id)
                                End If
                                If iLinkStartID >= 0 Then
                                    oFeature.SetField(iLinkStartID, tStream.fromNode)
                                End If
                                If iLinkEndID >= 0 Then
                                    oFeature.SetField(iLinkEndID, tStream.toNode)
                                End If
                                ' CreateFeature adds the feature. The geometry and feature are
                                ' then disposed and the count rises by one.
                                iResult = outLayer.hLayer.CreateFeature(oFeature)
                                oGeom.Dispose()
                                oFeature.Dispose()
                                iStreamFeatures = iStreamFeatures + 1
                            End If
                            ' The single-list case is finished; the joining code below handles two
                            ' or more lists.
                            Continue For
                        End If
                        ' Streams with no point lists produce nothing.
                        If streamList.Count = 0 Then Continue For
                        'Join the segments, starting at the stream's start point.
                        dX = tStream.startX
                        dY = tStream.startY
                        bFound = False
                        ' The joined line starts at the stream's start point, so the first list
                        ' must begin exactly there for any joining to happen.
                        jointSegmentList = New List(Of clsTopPnt)
                        jointSegmentList.Add(New clsTopPnt(dX, dY, 0))
                        ' Repeats while a pass joined anything. Each list whose first point equals
                        ' the current end is appended without its first point, which duplicates
                        ' that end, and is marked used by setting it to Nothing. For example,
                        ' lists A-B and B-C with start A give A, B, C.
                        Do
                            bFound = False
                            For scElement = 0 To streamList.Count - 1
                                If streamList(scElement) IsNot Nothing Then
                                    singleStreamSegmentList = streamList(scElement)
                                    ' Coordinates are compared exactly, so lists join only when
                                    ' they share identical values.
                                    If singleStreamSegmentList.First.x = dX Then
                                        If singleStreamSegmentList.First.y = dY Then
                                            'Found a match. Add this segment to the current output segment.
                                            For i2 = 1 To singleStreamSegmentList.Count - 1
                                                jointSegmentList.Add(singleStreamSegmentList(i2))
                                            Next
                                            ' Marking the list used keeps it from being appended
                                            ' twice. This also ends the joining when the lists
                                            ' form a loop.
                                            streamList(scElement) = Nothing
                                            'Look for the next segment.
                                            dX = jointSegmentList.Last.x
                                            ' The new end point becomes the next search key, and
                                            ' later lists in the same pass can already match it.
                                            dY = jointSegmentList.Last.y
                                            bFound = True
                                        End If
                                    End If
                                End If
                            Next
                        Loop While bFound
                        ' Only the start point is present and no list was joined, so there is
                        ' nothing to draw.
                        If jointSegmentList.Count <= 1 Then
                            Continue For
                        End If
                        ' Lists that never connect to the chain from the start point are left out
                        ' of the line.
                        oGeom = New OGR.Geometry(OGR.wkbGeometryType.wkbLineString)
                        For i2 = 0 To jointSegmentList.Count - 1
                            oGeom.AddPoint(jointSegmentList(i2).x, jointSegmentList(i2).y, 0)
                        Next
                        oFeature = New OGR.Feature(oFeatureDef)
                        datalen = oGeom.Length()
                        iResult = oFeature.SetGeometry(oGeom)
                        If iLinkFieldID >= 0 Then
                            oFeature.SetField(iLinkFieldID, tStream.id)
                        End If
                        If iLinkStartID >= 0 Then
                            oFeature.SetField(iLinkStartID, tStream.fromNode)
                        End If
                        If iLinkEndID >= 0 Then
                            oFeature.SetField(iLinkEndID, tStream.toNode)
                        End If
                        iResult = outLayer.hLayer.CreateFeature(oFeature)
                        oGeom.Dispose()
                        oFeature.Dispose()
                        iStreamFeatures = iStreamFeatures + 1
                    End If
                Next
                ' Number of line features created.
                ETR_WriteStreams = iStreamFeatures
            Catch ex As Exception
                ' An exception returns 0 without a log entry; features created before it stay in
                ' the layer.
                ETR_WriteStreams = 0
            End Try
        End Function

        ''' <summary>
        ''' Writes one point per cell of a node raster whose value is positive and not the no-data
        ''' value. Each point sits at the cell centre, with the node ID as Z and, when the layer has
        ''' the field, as an attribute. Returns the number of points created, or -1 when the
        ''' whole-grid read fails or an exception is logged.
        ''' </summary>
        Public Function ETR_WriteStreamNodes(ByRef inRaster As clsRaster, ByRef outLayer As clsLayer, _
                                             ByRef frmProg As frmRun) As Integer
            'Description:
            '  Write stream nodes into an output feature layer.
            'Input variables:
            '  inRaster: Input stream node raster.
            '  outLayer: Output stream nodes layer.
            '  frmProg: Progress dialog.
            'Return:
            '  Number of features written; -1 if failed.
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim iGridIndex, iPercent As Integer
            Dim fGridVal As Single
            Dim oFeatureDef As OGR.FeatureDefn
            Dim fVal(0) As Single
            Dim iFieldID, iResult, nFeatureCount As Integer
            Dim iX As Integer = 0
            Dim oFeature As OGR.Feature
            Dim oGeom As OGR.Geometry = Nothing
            oFeatureDef = outLayer.hLayer.GetLayerDefn()
            ' Index of the node-ID field, or -1 when absent; the ID is also stored as Z.
            iFieldID = oFeatureDef.GetFieldIndex(EmbeddedResources.GetString(14132))
            nFeatureCount = 0
            Dim iPrevCount As Integer
            Dim iNext As Integer = 1
            iPrevCount = 0
            Dim dX, dY, dCellSize As Double
            Dim nRow As Integer
            Dim dNoData As Double
            Dim nCol As Integer
            Dim lCount As Long
            Dim iRow, iCol As Integer
            Dim iTile, nTiles As Integer
            Dim lTileCount As Long
            Dim nStartRow, nRows, iTileIndex As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, iNext)
                    frmProg.initStep(EmbeddedResources.GetString(14147), EmbeddedResources.GetString(7188), 0, iStep, iNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                nCol = inRaster.sizeX
                nRow = inRaster.sizeY
                dCellSize = inRaster.cellSize
                dNoData = inRaster.bandList(0).noDataValue

                ' The node raster is read as Single, so each ID is converted back with CInt below.
                bSuccess = RasterFileTools.ETR_RedimSingle(fVal, nCol, nRow)
                ' A failure to size the whole grid switches to row tiles.
                If Not bSuccess Then GoTo LargeRaster
                bSuccess = inRaster.readBlock(0, 0, nCol, nRow, fVal)
                If Not bSuccess Then
                    ETR_WriteStreamNodes = -1
                    Exit Function
                End If

                lCount = 0
                For iRow = 0 To nRow - 1
                    If frmProg IsNot Nothing Then
                        iPercent = CInt(lCount * 100 \ nRow)
                        If iPercent - iPrevCount >= iNext Then
                            iPrevCount = (iPercent \ iNext) * iNext
                            frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                        End If
                    End If
                    For iCol = 0 To nCol - 1
                        iGridIndex = iCol + iRow * nCol
                        fGridVal = fVal(iGridIndex)
                        ' Only positive values are nodes, which also excludes a negative no-data
                        ' such as the Int32.MinValue used by ETR_StreamRasterToFeatures. The next
                        ' test handles a positive no-data.
                        If fGridVal > 0 Then
                            If fGridVal <> CInt(dNoData) Then
                                ' CInt turns the Single back into the integer ID.
                                iX = CInt(fGridVal)
                                ' Point at the cell centre, with y counted down from yMax.
                                dX = inRaster.xMin + (iCol + 0.5) * dCellSize
                                dY = inRaster.yMax - (iRow + 0.5) * dCellSize
                                oGeom = New OGR.Geometry(OGR.wkbGeometryType.wkbPoint)
                                oGeom.AddPoint(dX, dY, iX)
                                oFeature = New OGR.Feature(oFeatureDef)
                                oFeature.SetGeometry(oGeom)
                                ' Only field indexes of 0 and above are set.
                                If iFieldID >= 0 Then
                                    oFeature.SetField(iFieldID, iX)
                                End If
                                iResult = outLayer.hLayer.CreateFeature(oFeature)
                                nFeatureCount = nFeatureCount + 1
                                oGeom.Dispose()
                                oFeature.Dispose()
                            End If
                        End If
                    Next
                    lCount = lCount + 1
                Next
                ' Skips the tiled block; both paths sync the layer at Finish.
                GoTo Finish

LargeRaster:
                ReDim fVal(0)
                ' Rows per tile, so a tile holds at most 4194304 cells; the loop to nTiles covers
                ' the remainder.
                iTile = 4194304 \ nCol
                nTiles = nRow \ iTile
                lTileCount = 0

                For iTileIndex = 0 To nTiles
                    If frmProg IsNot Nothing Then
                        If nTiles = 0 Then
                            iPercent = 50
                        Else
                            iPercent = CInt(lTileCount * 100 \ nTiles)
                        End If
                        If iPercent - iPrevCount >= iNext Then
                            If iPercent - iPrevCount >= iNext Then
                                iPrevCount = (iPercent \ iNext) * iNext
                                frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                            End If
                        End If
                    End If
                    nStartRow = iTileIndex * iTile
                    nRows = iTile
                    ' The last tile takes only the rows that remain.
                    If (nStartRow + nRows) >= nRow Then
                        nRows = nRow - nStartRow
                    End If
                    ReDim fVal(nCol * nRows - 1)
                    bSuccess = inRaster.readBlock(0, nStartRow, nCol, nRows, fVal)
                    For iRow = 0 To nRows - 1
                        For iCol = 0 To nCol - 1
                            iGridIndex = iCol + iRow * nCol
                            fGridVal = fVal(iGridIndex)
                            If fGridVal > 0 Then
                                If fGridVal <> CInt(dNoData) Then
                                    iX = CInt(fGridVal)
                                    dX = inRaster.xMin + (iCol + 0.5) * dCellSize
                                    ' Adds the tile's first row to get the raster row for y.
                                    dY = inRaster.yMax - ((iRow + nStartRow) + 0.5) * dCellSize
                                    oGeom = New OGR.Geometry(OGR.wkbGeometryType.wkbPoint)
                                    oGeom.AddPoint(dX, dY, iX)
                                    oFeature = New OGR.Feature(oFeatureDef)
                                    iResult = oFeature.SetGeometry(oGeom)
                                    If iFieldID >= 0 Then
                                        oFeature.SetField(iFieldID, iX)
                                    End If
                                    iResult = outLayer.hLayer.CreateFeature(oFeature)
                                    nFeatureCount = nFeatureCount + 1
                                    oGeom.Dispose()
                                    oFeature.Dispose()
                                End If
                            End If
                        Next
                    Next
                    lTileCount = lTileCount + 1
                Next

Finish:
                ' Flushes all created points, then returns their count.
                iResult = outLayer.hLayer.SyncToDisk()
                ETR_WriteStreamNodes = nFeatureCount
            Catch ex As Exception
                bSuccess = LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(14180), False)
                ' Returns -1 rather than 0 to signal failure, because 0 is a valid count for a
                ' raster without nodes.
                ETR_WriteStreamNodes = -1
            End Try
        End Function

        ''' <summary>
        ''' Moves each point of a point layer to a better cell of inRaster within dDistance and
        ''' records the move in a distance field when the layer has one. For each point inside the
        ''' raster, it reads only the window of cells within dDistance. It then applies one of three
        ''' rules chosen by sOption: nearest positive cell, lowest-valued cell or highest-valued
        ''' cell. Points outside the raster, or with no better cell, keep their position and get
        ''' snap distance 0. Features are updated in place, and non-point layers are refused.
        ''' </summary>
        Public Function ETR_SnapPourPoints(ByRef inRaster As clsRaster, ByRef outLayer As clsLayer, _
                                           ByVal sOption As String, ByVal dDistance As Double, ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Snap input pour points within a distance, either to the closest cell,
            '  to the lowest value cell or to the highest value cell.
            'Input variables:
            '  inRaster: Input raster.
            '  outLayer: Pour point layer, updated in place.
            '  sOption: Snapping option.
            '  dDistance: Distance threshold.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim iBestCol, iBestRow, iStep, iPrevCount As Integer
            Dim bSuccess, bHasProgress As Boolean
            Dim iIndex, iPercent As Integer
            Dim fVal(0) As Single
            Dim iCenterCol, iLocalCol, iCenterRow, iLocalRow As Integer
            Dim oNewGeom As OGR.Geometry
            Dim pointCoords(3) As Double
            bHasProgress = False
            Dim nNext As Integer = 1
            Dim dX, dY, dCellSize, dDist As Double
            Dim oFeatDef As OGR.FeatureDefn
            Dim oGeom As OGR.Geometry
            Dim iDistField As Integer
            Dim dNoData As Double
            Dim nFeatures As Integer
            Dim geomType As OGR.wkbGeometryType
            Dim band As GDAL.Band
            Dim rasterExtent As clsExtent
            Dim oFeature As OGR.Feature
            Dim lCount As Long
            Dim dSnapDist As Double
            Dim fCellVal As Single
            Dim iEndCol, iEndRow, iStartCol, iStartRow As Integer
            Dim dStartVal As Double
            Dim nBlockCols, nBlockRows As Integer
            Dim fCenterVal As Single
            Dim iCol, iRow As Integer
            Dim dCellX, dCellY, dBestVal As Double

            Try
                If frmProg IsNot Nothing Then
                    bHasProgress = True
                End If
                If bHasProgress Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If
                ' Feature count, used only for the progress share.
                nFeatures = outLayer.hLayer.GetFeatureCount(0)
                rasterExtent = inRaster.getExtent()
                band = inRaster.bandList(0).band
                dNoData = inRaster.bandList(0).noDataValue
                dCellSize = inRaster.cellSize
                oFeatDef = outLayer.hLayer.GetLayerDefn()
                ' Index of the field that receives the snap distance, or -1 when absent.
                iDistField = oFeatDef.GetFieldIndex(EmbeddedResources.GetString(5655))
                outLayer.hLayer.ResetReading()
                dDist = 0
                geomType = outLayer.geometryType
                ' Only point layers, 2D or 2.5D, are processed; any other geometry type is logged
                ' and refused.
                If geomType = OGR.wkbGeometryType.wkbPoint Or geomType = OGR.wkbGeometryType.wkbPoint25D Then
                    oFeature = outLayer.hLayer.GetNextFeature()
                    lCount = 0
                    ' Reads features one by one with GetNextFeature after ResetReading, updating
                    ' each in place.
                    Do While oFeature IsNot Nothing
                        If bHasProgress Then
                            iPercent = CInt(lCount * 100 \ nFeatures)
                            If iPercent - iPrevCount >= nNext Then
                                ' Cancel is checked only when the progress display is about to
                                ' advance.
                                If frmProg.cancelPressed Then
                                    bSuccess = LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetString(8558), "", False)
                                    Return False
                                End If
                                iPrevCount = (iPercent \ nNext) * nNext
                                frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                            End If
                        End If
                        oGeom = oFeature.GetGeometryRef()
                        ' GetPoint fills x, y and z, and the z value is kept in the rewritten
                        ' geometry.
                        oGeom.GetPoint(0, pointCoords)
                        dX = pointCoords(0)
                        dY = pointCoords(1)
                        dDist = 0
                        dSnapDist = 0
                        ' Points outside the raster extent are not searched; they are rewritten
                        ' unchanged with snap distance 0.
                        If rasterExtent.contains(dX, dY) Then
                            ' Column of the point's cell; for example, xMin 0, cell size 10 and x
                            ' 37 give column 3.
                            iCenterCol = CInt(Math.Floor((dX - rasterExtent.xMin) / inRaster.cellSize))
                            ' Row counted from the top as sizeY - floor((y - yMin) / cellSize) -
                            ' 1; for example, 100 rows, yMin 0, cell size 10 and y 995 give 100 -
                            ' 99 - 1 = 0, the top row.
                            iCenterRow = CInt(inRaster.sizeY - Math.Floor((dY - rasterExtent.yMin) / inRaster.cellSize)) - 1
                            ' Window of columns within dDistance in x, clamped to the raster; for
                            ' example, x 37, dDistance 15, xMin 0 and cell size 10 give columns
                            ' floor(2.2) = 2 to ceil(5.2) = 6.
                            iStartCol = CInt(Math.Floor((dX - dDistance - inRaster.xMin) / inRaster.cellSize))
                            If iStartCol < 0 Then
                                iStartCol = 0
                            End If
                            iEndCol = CInt(Math.Ceiling((dX + dDistance - inRaster.xMin) / inRaster.cellSize))
                            If iEndCol > inRaster.sizeX - 1 Then
                                iEndCol = inRaster.sizeX - 1
                            End If
                            ' Rows are measured down from yMax, and the row window is clamped at
                            ' the top and bottom edges in the same way.
                            iStartRow = CInt(Math.Floor((inRaster.yMax - dY - dDistance) / inRaster.cellSize))
                            If iStartRow < 0 Then
                                iStartRow = 0
                            End If
                            iEndRow = CInt(Math.Ceiling((inRaster.yMax - dY + dDistance) / inRaster.cellSize))
                            If iEndRow > inRaster.sizeY - 1 Then
                                iEndRow = inRaster.sizeY - 1
                            End If
                            ' Window size; for example, columns 2 to 6 give 5 columns.
                            nBlockCols = iEndCol - iStartCol + 1
                            nBlockRows = iEndRow - iStartRow + 1
                            bSuccess = RasterFileTools.ETR_RedimSingle(fVal, nBlockCols, nBlockRows)
                            ' Only the search window is read, so a window cell's index is column +
                            ' row * nBlockCols, both counted from the window's corner.
                            Dim bRead As Boolean = inRaster.readBlock(iStartCol, iStartRow, nBlockCols, nBlockRows, fVal)
                            dSnapDist = 0
                            ' dDist starts at the limit, and the branches below overwrite it with
                            ' measured distances.
                            dDist = dDistance
                            ' The point's own cell in window coordinates; its value is the start
                            ' value for every option.
                            iLocalCol = iCenterCol - iStartCol
                            iLocalRow = iCenterRow - iStartRow
                            iIndex = iLocalCol + iLocalRow * nBlockCols
                            fCenterVal = fVal(iIndex)
                            ' sOption is lowercased before comparison, so case does not matter. An
                            ' option matching none of the three leaves the point where it is with
                            ' snap distance 0.
                            If LCase(sOption) = EmbeddedResources.GetString(14221) Then
                                'Closest cell with a positive value.
                                If Not (fCenterVal = dNoData) And fCenterVal > 0 Then
                                    ' The point already lies on a positive, valid cell, so it
                                    ' stays with snap distance 0.
                                    dDist = 0
                                Else
                                    iBestCol = -1
                                    iBestRow = -1
                                    ' Starting the best distance at dDistance keeps only cells
                                    ' strictly closer than the limit, measured from the point to
                                    ' each cell centre.
                                    dSnapDist = dDistance
                                    For iCol = 0 To nBlockCols - 1
                                        For iRow = 0 To nBlockRows - 1
                                            iIndex = iCol + iRow * nBlockCols
                                            fCenterVal = fVal(iIndex)
                                            If fCenterVal <> dNoData Then
                                                If fCenterVal > 0 Then
                                                    dCellX = inRaster.xMin + ((iStartCol + iCol) + 0.5) * dCellSize
                                                    dCellY = inRaster.yMax - ((iStartRow + iRow) + 0.5) * dCellSize
                                                    ' Euclidean distance from the original point to the
                                                    ' cell centre; for example, point (37, 995) and
                                                    ' centre (45, 995) give 8.
                                                    dDist = Math.Sqrt((dX - dCellX) * (dX - dCellX) + (dY - dCellY) * (dY - dCellY))
                                                    ' Strictly less, so among equal distances the first
                                                    ' cell in the scan wins; the scan runs column by
                                                    ' column.
                                                    If dDist < dSnapDist Then
                                                        iBestCol = iCol
                                                        iBestRow = iRow
                                                        dSnapDist = dDist
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Next
                                    ' When no cell was closer than dDistance, dSnapDist still
                                    ' equals dDistance. The point then stays, and its recorded
                                    ' distance becomes 0.
                                    If dSnapDist < dDistance Then
                                        dX = inRaster.xMin + ((iStartCol + iBestCol) + 0.5) * dCellSize
                                        dY = inRaster.yMax - ((iStartRow + iBestRow) + 0.5) * dCellSize
                                    Else
                                        dSnapDist = 0
                                    End If
                                End If
                            ElseIf LCase(sOption) = EmbeddedResources.GetString(14234) Then
                                'Lowest value cell.
                                dStartVal = fVal(iIndex)
                                ' iIndex still points at the point's own cell here, and its value
                                ' is the one to beat.
                                dBestVal = dStartVal
                                dSnapDist = 0
                                For iCol = 0 To nBlockCols - 1
                                    For iRow = 0 To nBlockRows - 1
                                        iIndex = iCol + iRow * nBlockCols
                                        fCellVal = fVal(iIndex)
                                        If fCellVal <> dNoData Then
                                            ' A cell replaces the best only when it is strictly
                                            ' lower and within dDistance of the point. Ties keep
                                            ' the earlier cell, and lower cells out of range are
                                            ' ignored.
                                            If fCellVal < dBestVal Then
                                                dCellX = inRaster.xMin + ((iStartCol + iCol) + 0.5) * dCellSize
                                                dCellY = inRaster.yMax - ((iStartRow + iRow) + 0.5) * dCellSize
                                                dDist = Math.Sqrt((dX - dCellX) * (dX - dCellX) + (dY - dCellY) * (dY - dCellY))
                                                If dDist < dDistance Then
                                                    iBestCol = iCol
                                                    iBestRow = iRow
                                                    dBestVal = fCellVal
                                                    dSnapDist = dDist
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                                ' The point moves only when something strictly lower was found;
                                ' otherwise it stays and its distance is reset to 0.
                                If dBestVal < dStartVal Then
                                    dX = inRaster.xMin + ((iStartCol + iBestCol) + 0.5) * dCellSize
                                    dY = inRaster.yMax - ((iStartRow + iBestRow) + 0.5) * dCellSize
                                Else
                                    dSnapDist = 0
                                End If
                            ElseIf LCase(sOption) = EmbeddedResources.GetString(14253) Then
                                'Highest value cell.
                                dStartVal = fVal(iIndex)
                                ' Mirror of the lowest-value rule: the point's own cell value is
                                ' the one to exceed.
                                dBestVal = dStartVal
                                dSnapDist = 0
                                For iCol = 0 To nBlockCols - 1
                                    For iRow = 0 To nBlockRows - 1
                                        iIndex = iCol + iRow * nBlockCols
                                        fCellVal = fVal(iIndex)
                                        ' AndAlso skips the distance work for cells that are
                                        ' no-data or not higher than the current best.
                                        If fCellVal <> dNoData AndAlso fCellVal > dBestVal Then
                                            dCellX = inRaster.xMin + ((iStartCol + iCol) + 0.5) * dCellSize
                                            dCellY = inRaster.yMax - ((iStartRow + iRow) + 0.5) * dCellSize
                                            dDist = Math.Sqrt((dX - dCellX) * (dX - dCellX) + (dY - dCellY) * (dY - dCellY))
                                            If dDist < dDistance Then
                                                iBestCol = iCol
                                                iBestRow = iRow
                                                dBestVal = fCellVal
                                                dSnapDist = dDist
                                            End If
                                        End If
                                    Next
                                Next
                                ' The point moves only when something strictly higher was found
                                ' within range.
                                If dBestVal > dStartVal Then
                                    dX = inRaster.xMin + ((iStartCol + iBestCol) + 0.5) * dCellSize
                                    dY = inRaster.yMax - ((iStartRow + iBestRow) + 0.5) * dCellSize
                                Else
                                    dSnapDist = 0
                                End If
                            End If
                            ' The new point keeps the original z; x and y are either the chosen
                            ' cell centre or the original coordinates.
                            oNewGeom = New OGR.Geometry(geomType)
                            oNewGeom.SetPoint(0, dX, dY, pointCoords(2))
                        Else
                            ' Outside the raster, the point is rewritten at the same place with
                            ' snap distance 0.
                            oNewGeom = New OGR.Geometry(geomType)
                            oNewGeom.SetPoint(0, dX, dY, pointCoords(2))
                        End If
                        If oNewGeom IsNot Nothing Then
                            Dim iResult As Integer = oFeature.SetGeometry(oNewGeom)
                            ' Records how far the point moved, or 0 when it did not.
                            If iDistField >= 0 Then
                                oFeature.SetField(iDistField, dSnapDist)
                            End If
                            ' SetFeature writes the changed feature back to the layer in place.
                            outLayer.hLayer.SetFeature(oFeature)
                        End If
                        oFeature = outLayer.hLayer.GetNextFeature()
                        lCount = lCount + 1
                    Loop
                Else
                    ' Non-point layers are logged and refused without touching any feature.
                    bSuccess = LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetString(10899), EmbeddedResources.GetString(14278), False)
                    Return False
                End If
                Return True
            Catch ex As Exception
                bSuccess = LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(14278), False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Prepares a pour point grid in outRaster, then calls the three-argument ETR_Watershed
        ''' overload to spread each pour point's value upstream. Without an outlet layer,
        ''' ETR_CreatePourPoints numbers every direction-0 cell of inRaster. With one,
        ''' RasterConversions.ETR_FeaturesToRaster writes the layer into outRaster. If preparation
        ''' fails, a log entry is written and False is returned.
        ''' </summary>
        Public Function ETR_Watershed(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, _
                                      ByRef outletLayer As clsLayer, ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Delineate watersheds for an outlets feature layer.
            '  Without an outlet layer the outlets are taken from the flow direction raster.
            'Input variables:
            '  inRaster: Flow direction raster.
            '  outRaster: Output watershed raster.
            '  outletLayer: Optional 2D point layer.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim bSuccess As Boolean
            Dim sSource As String
            Dim LastAct As String

            Try
                ' With no outlet layer, every direction-0 cell of inRaster becomes its own
                ' numbered pour point in outRaster.
                If outletLayer Is Nothing Then
                    bSuccess = ETR_CreatePourPoints(inRaster, outRaster, frmProg)
                Else
                    ' With a layer, its outlet features are written into outRaster instead.
                    bSuccess = RasterConversions.ETR_FeaturesToRaster(outletLayer, outRaster, False, frmProg)
                End If
                If bSuccess Then
                    ' Three arguments select the other ETR_Watershed overload, which spreads the
                    ' pour point values upstream; this is not a recursive call.
                    bSuccess = ETR_Watershed(inRaster, outRaster, frmProg)
                Else
                    ' Preparation failed, so the failure is logged and bSuccess stays False.
                    LastAct = EmbeddedResources.GetString(14315)
                    sSource = EmbeddedResources.GetString(14422)
                    Dim bLogged As Boolean = LogWriter.ETR_WriteLogEntry(LastAct, sSource, False)
                End If

                ETR_Watershed = bSuccess
            Catch ex As Exception
                LastAct = ex.Message & LogWriter.ErrorDetails()
                sSource = EmbeddedResources.GetString(14422)
                LogWriter.ETR_WriteLogEntry(LastAct, sSource, False)
                ETR_Watershed = False
            End Try
        End Function

        ''' <summary>
        ''' Runs the whole chain on temporary rasters. It computes D8 directions from the elevation
        ''' raster, then flow accumulation: D-infinity when sOption matches the resource string, D8
        ''' otherwise. Next come a threshold stream raster and stream and node features, and, when
        ''' an output watershed raster is given, basins for every outlet of the D8 direction grid.
        ''' All temporary rasters created are closed and deleted in Finally, whether the chain
        ''' finishes, returns early or throws.
        ''' </summary>
        Public Function ETR_StreamsAndWatershed(ByRef demRaster As clsRaster, ByRef outStreamLayer As clsLayer, _
                                                ByVal sOption As String, ByVal dThreshold As Double, _
                                                ByRef outNodeLayer As clsLayer, ByRef outWatershedRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Create streams and an optional watershed raster from an elevation raster as a batch job.
            'Input variables:
            '  demRaster: Input elevation raster.
            '  outStreamLayer: Output streams feature layer.
            '  sOption: Flow routing option.
            '  dThreshold: Threshold for drainage definition.
            '  outNodeLayer: Optional output stream nodes feature layer.
            '  outWatershedRaster: Optional output watershed raster.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim iStep As Integer
            Dim accRaster As clsRaster
            Dim bSuccess As Boolean
            Dim dirRaster As clsRaster = Nothing
            accRaster = Nothing
            Dim dinfDirRaster As clsRaster = Nothing
            Dim iNext As Integer = 1
            Dim strRaster As clsRaster = Nothing

            Try
                Dim accDataType As GDAL.DataType
                Dim accName, accPath As String
                Dim dCellSize As Double
                Dim gridDataType As GDAL.DataType
                Dim accNodata, gridNodata, strNodata As Double
                Dim nRow, nCol As Integer
                Dim sGridName, mOutputRasterName, sGridPath As String
                Dim strDataType As GDAL.DataType
                Dim dNoDataValue As Double
                Dim strName, strPath As String
                Dim dinfDataType As GDAL.DataType
                Dim dinfNodata As Double
                Dim dinfName, dinfPath As String

                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, iNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, iNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                nCol = demRaster.sizeX
                nRow = demRaster.sizeY
                dCellSize = demRaster.cellSize
                dNoDataValue = demRaster.bandList(0).noDataValue
                ' All intermediate rasters live in the directory from LogWriter.TempDirectory,
                ' each under a fresh temporary name.
                sGridPath = LogWriter.TempDirectory()
                sGridName = RasterFileTools.ETR_GetTempRasterName(EmbeddedResources.GetString(4208), "")
                mOutputRasterName = sGridPath & EmbeddedResources.GetString(4235) & sGridName
                ' D8 direction raster with Int32 cells and Int32.MinValue as no-data.
                dirRaster = New clsRaster
                gridDataType = GDAL.DataType.GDT_Int32
                gridNodata = Int32.MinValue
                bSuccess = dirRaster.createFromRaster(mOutputRasterName, demRaster, 1, gridNodata, gridDataType)
                If Not bSuccess Then
                    Return False
                End If
                ' D8 directions are computed whatever sOption says, because the stream features
                ' and the optional watersheds use them.
                bSuccess = D8FlowTools.ETR_FlowDirD8(demRaster, dirRaster, frmProg)
                If Not bSuccess Then
                    Return False
                End If

                accName = RasterFileTools.ETR_GetTempRasterName(EmbeddedResources.GetString(4208), "")
                accPath = sGridPath & EmbeddedResources.GetString(4235) & accName
                accRaster = New clsRaster
                ' Float32 accumulation with Single.MinValue as no-data, which
                ' ETR_CreateStreamRaster then treats as the input no-data.
                accDataType = GDAL.DataType.GDT_Float32
                accNodata = Single.MinValue
                bSuccess = accRaster.createFromRaster(accPath, demRaster, 1, accNodata, accDataType)
                If Not bSuccess Then
                    Return False
                End If

                ' sOption is lowercased and compared with a resource string to choose D-infinity
                ' accumulation; any other value uses D8 accumulation.
                If LCase(sOption) = EmbeddedResources.GetString(14449) Then
                    'D-infinity flow routing.
                    dinfName = RasterFileTools.ETR_GetTempRasterName(EmbeddedResources.GetString(4208), "")
                    dinfPath = sGridPath & EmbeddedResources.GetString(4235) & dinfName
                    dinfDirRaster = New clsRaster
                    dinfDataType = GDAL.DataType.GDT_Int32
                    dinfNodata = Int32.MinValue
                    bSuccess = dinfDirRaster.createFromRaster(dinfPath, demRaster, 1, dinfNodata, dinfDataType)
                    ' The D-infinity direction raster is an extra temporary Int32 raster.
                    bSuccess = DinfFlow.ETR_FlowDirDinf(demRaster, dinfDirRaster, frmProg)
                    If Not bSuccess Then
                        Return False
                    End If
                    ' D-infinity accumulation also receives dThreshold and the D8 direction
                    ' raster.
                    bSuccess = DinfFlow.ETR_FlowAccDinfM(dinfDirRaster, accRaster, dThreshold, dirRaster, frmProg)
                Else
                    ' D8 accumulation from the D8 directions.
                    bSuccess = D8FlowTools.ETR_FlowAccD8(dirRaster, accRaster, frmProg)
                End If

                strName = RasterFileTools.ETR_GetTempRasterName(EmbeddedResources.GetString(4208), "")
                strPath = sGridPath & EmbeddedResources.GetString(4235) & strName
                strRaster = New clsRaster
                strDataType = GDAL.DataType.GDT_Int32
                strNodata = Int32.MinValue
                ' Stream raster with Int32.MinValue as no-data, so non-stream cells carry that
                ' value into ETR_StreamRasterToFeatures.
                bSuccess = strRaster.createFromRaster(strPath, demRaster, 1, strNodata, strDataType)
                If Not bSuccess Then
                    Return False
                End If
                ' Thresholds the accumulation into a stream grid of 1 and no-data.
                bSuccess = ETR_CreateStreamRaster(accRaster, strRaster, dThreshold, frmProg)
                ' Builds links, nodes and line features from the stream grid and the D8
                ' directions; outNodeLayer may be Nothing.
                bSuccess = ETR_StreamRasterToFeatures(strRaster, dirRaster, outStreamLayer, outNodeLayer, frmProg)
                If outWatershedRaster IsNot Nothing Then
                    ' Nothing as the outlet layer makes ETR_Watershed take every direction-0 cell
                    ' of the D8 grid as a pour point.
                    bSuccess = ETR_Watershed(dirRaster, outWatershedRaster, Nothing, frmProg)
                End If
                ' Returns the result of the last step that ran.
                Return bSuccess
            Catch ex As Exception
                bSuccess = LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(14422), False)
                Return False
            Finally
                ' Each temporary raster is closed and then deleted.
                If dirRaster IsNot Nothing Then
                    Dim b1 As Boolean = dirRaster.ComputeStatsAndClose()
                    Dim b2 As Boolean = dirRaster.deleteRaster()
                End If
                If accRaster IsNot Nothing Then
                    accRaster.ComputeStatsAndClose()
                    Dim b3 As Boolean = accRaster.deleteRaster()
                End If
                If dinfDirRaster IsNot Nothing Then
                    Dim b4 As Boolean = dinfDirRaster.ComputeStatsAndClose()
                    Dim b5 As Boolean = dinfDirRaster.deleteRaster()
                End If
                If strRaster IsNot Nothing Then
                    Dim b6 As Boolean = strRaster.ComputeStatsAndClose()
                    Dim b7 As Boolean = strRaster.deleteRaster()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Marks the cell containing (xCoor, yCoor) with value 1 in outRaster through
        ''' RasterizePoints, then lets ETR_PointFlow carry that value down the flow path.
        ''' Coordinates outside outRaster's extent are logged and refused.
        ''' </summary>
        Public Function ETR_FlowTrace(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, _
                                      ByVal xCoor As Double, ByVal yCoor As Double, ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Trace a flow path from a given location.
            'Input variables:
            '  inRaster: Input flow direction raster.
            '  outRaster: Output flow path raster.
            '  xCoor, yCoor: Start coordinate.
            'Return:
            '  True for success.
            Dim bSuccess As Boolean
            Dim nCell As Integer = 0
            Dim xyzPnt As SamplePoint
            Dim lstPnts As List(Of SamplePoint)
            Dim arrPnts() As SamplePoint = Nothing
            Dim iX, iY As Integer
            Dim dCellSize As Double
            Dim geomExtent As clsExtent
            Dim sSource As String
            Dim LastAct As String

            Try
                lstPnts = New List(Of SamplePoint)
                ' Extent and cell size come from the output raster. ETR_PointFlow later reads both
                ' rasters with inRaster's width and height, so the two must share a grid.
                geomExtent = outRaster.getExtent()
                dCellSize = outRaster.cellSize
                ' A start point outside the output extent is logged and refused before anything is
                ' written.
                If geomExtent.contains(xCoor, yCoor) Then
                    'Convert the coordinates into a grid location with the value 1.
                    nCell = nCell + 1
                    ' Position from the top-left corner; for example, xMin 0, yMax 1000, cell size
                    ' 10 and point (37, 995) give column 3, row 0.
                    iX = CInt(Math.Floor((xCoor - geomExtent.xMin) / dCellSize))
                    iY = CInt(Math.Floor((geomExtent.yMax - yCoor) / dCellSize))
                    xyzPnt = New SamplePoint(iX, iY, 1)
                    lstPnts.Add(xyzPnt)
                    arrPnts = lstPnts.ToArray
                Else
                    LastAct = EmbeddedResources.GetString(14460)
                    sSource = EmbeddedResources.GetString(14527)
                    bSuccess = LogWriter.ETR_WriteLogEntry(LastAct, sSource, False)
                    Return False
                End If
                If arrPnts IsNot Nothing Then
                    If arrPnts.Length > 0 Then
                        ' Writes the start cell into outRaster, where ETR_PointFlow picks it up as
                        ' a source.
                        bSuccess = outRaster.RasterizePoints(arrPnts, False, False, frmProg)
                    Else
                        sSource = EmbeddedResources.GetString(14554)
                        LastAct = EmbeddedResources.GetString(14527)
                        bSuccess = LogWriter.ETR_WriteLogEntry(sSource, LastAct, False)
                        Return False
                    End If
                Else
                    sSource = EmbeddedResources.GetString(14554)
                    LastAct = EmbeddedResources.GetString(14527)
                    bSuccess = LogWriter.ETR_WriteLogEntry(sSource, LastAct, False)
                    Return False
                End If
                ' Carries the start value downstream along the flow directions.
                bSuccess = ETR_PointFlow(inRaster, outRaster, frmProg)
                Return bSuccess
            Catch ex As Exception
                sSource = ex.Message & LogWriter.ErrorDetails()
                LastAct = EmbeddedResources.GetString(14527)
                bSuccess = LogWriter.ETR_WriteLogEntry(sSource, LastAct, False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Carries source values downstream. Every cell whose value differs from the output no-data
        ''' starts ETR_ParticleD8. That helper copies the value to the cell its direction points to
        ''' and continues while that cell is still no-data. Sweeps repeat until one changes nothing.
        ''' Grids that cannot be held whole alternate full-width row tiles and full-height column
        ''' tiles, each with a one-cell overlap, until a pass changes nothing. Paths that leave a
        ''' tile are therefore picked up in a later pass.
        ''' </summary>
        Public Function ETR_PointFlow(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, _
                                      ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Trace flow paths downstream from the cells with values on a raster.
            '  Source cell values are assigned along each flow path.
            'Input variables:
            '  inRaster: Input flow direction raster.
            '  outRaster: Flow path raster, with source cells set and "no data" elsewhere.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim iGridIndex, iPercent As Integer
            Dim iDirGrid(0) As Integer
            Dim iPass, iCurValue, iPrevCount, nNext As Integer
            Dim iPathGrid(0) As Integer
            nNext = 1
            iPrevCount = 0
            iCurValue = 0
            iPass = 0
            Dim iUpdateCount As Integer
            Dim dCellSize As Double
            Dim nRow As Integer
            Dim dNoData As Double
            Dim nCol As Integer
            Dim dPathNoData As Double
            Dim lCount As Long
            Dim iRow, iCol As Integer
            Dim nTileCols, nTileRows, iLeftCols, iRightCols, iTopRows, iBottomRows, nColTiles, nRowTiles As Integer
            Dim lTileCount As Long
            Dim nReadStart, nReadCount, nStart, nCount, iTileIndex As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                nCol = inRaster.sizeX
                nRow = inRaster.sizeY
                dCellSize = inRaster.cellSize
                dNoData = inRaster.bandList(0).noDataValue
                dPathNoData = outRaster.bandList(0).noDataValue

                ' The direction and path buffers must both fit; otherwise the tiled branch runs.
                bSuccess = RasterFileTools.ETR_RedimInteger(iDirGrid, nCol, nRow)
                If bSuccess Then
                    bSuccess = RasterFileTools.ETR_RedimInteger(iPathGrid, nCol, nRow)
                End If
                ' ETR_ParticleD8 uses LastStatus as its nesting depth, so the counter starts at 0.
                LogWriter.LastStatus = 0

                If bSuccess Then
                    bSuccess = inRaster.readBlock(0, 0, nCol, nRow, iDirGrid)
                    If bSuccess Then
                        ' The path grid's existing values are the sources: every cell not equal to
                        ' the path no-data starts a walk.
                        bSuccess = outRaster.readBlock(0, 0, nCol, nRow, iPathGrid)
                        If Not bSuccess Then Return False
                    Else
                        Return False
                    End If
                    lCount = 0
                    LogWriter.LastStatus = 0
                    Do
                        iUpdateCount = 0
                        iPass = iPass + 1
                        lCount = 0
                        iPrevCount = 0
                        For iRow = 0 To nRow - 1
                            If frmProg IsNot Nothing Then
                                iPercent = CInt(lCount * 100 \ nRow)
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress(EmbeddedResources.GetString(13632) & iPass.ToString, iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                                End If
                            End If
                            For iCol = 0 To nCol - 1
                                iGridIndex = iCol + iRow * nCol
                                iCurValue = iPathGrid(iGridIndex)
                                ' Every valued cell starts a walk, including cells filled earlier
                                ' in the same sweep.
                                If iCurValue <> CInt(dPathNoData) Then
                                    ' Whole-grid walk. Walks cut off by the depth limit continue
                                    ' on the next sweep, and iUpdateCount counts every cell
                                    ' filled.
                                    bSuccess = ETR_ParticleD8(iDirGrid, iPathGrid, iCol, iRow, nCol, nRow, _
                                                              dNoData, dPathNoData, iUpdateCount)
                                End If
                            Next
                            lCount = lCount + 1
                        Next
                    Loop While iUpdateCount > 0

                    bSuccess = outRaster.writeBlock(0, 0, nCol, nRow, iPathGrid)
                Else
                    ReDim iDirGrid(0)
                    ReDim iPathGrid(0)

                    ' Row tiles span all columns and column tiles all rows, each limited to
                    ' 4194304 cells; for example, 5000 columns by 2000 rows give 838-row and
                    ' 2097-column tiles.
                    nTileRows = 4194304 \ nCol
                    nRowTiles = nRow \ nTileRows
                    nTileCols = 4194304 \ nRow
                    nColTiles = nCol \ nTileCols

                    'Alternate row tiles and column tiles until no cell changes.
                    Do
                        ' One round is a pass over row tiles followed, if anything changed, by a
                        ' pass over column tiles. Paths crossing a row-tile boundary can therefore
                        ' run on in a column tile, and vice versa.
                        iUpdateCount = 0
                        iPass = iPass + 1
                        lTileCount = 0
                        iPrevCount = 0
                        For iTileIndex = 0 To nRowTiles
                            If frmProg IsNot Nothing Then
                                If nRowTiles = 0 Then
                                    iPercent = 50
                                Else
                                    iPercent = CInt(lTileCount * 100 \ nRowTiles)
                                End If
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), _
                                                           iPrevCount)
                                End If
                            End If
                            nStart = iTileIndex * nTileRows
                            nCount = nTileRows
                            ' One overlap row at each interior boundary, as in the ordering
                            ' routines.
                            If nStart = 0 Then
                                iTopRows = 0
                            Else
                                iTopRows = 1
                            End If
                            If (nStart + nCount) >= nRow Then
                                nCount = nRow - nStart
                                iBottomRows = 0
                            Else
                                iBottomRows = 1
                            End If
                            ' Read window with overlap; for example, an 838-row tile starting at
                            ' row 838 reads rows 837 to 1676.
                            nReadStart = nStart - iTopRows
                            nReadCount = nCount + iTopRows + iBottomRows
                            ReDim iDirGrid(nCol * nReadCount - 1)
                            ReDim iPathGrid(nCol * nReadCount - 1)
                            bSuccess = inRaster.readBlock(0, nReadStart, nCol, nReadCount, iDirGrid)
                            bSuccess = outRaster.readBlock(0, nReadStart, nCol, nReadCount, iPathGrid)
                            If Not bSuccess Then Return False
                            ' Unlike the ordering routines, every read row is swept, overlap rows
                            ' included, and walks may write into overlap rows. Those values are
                            ' saved with the tile, so a path that reaches an edge row is on disk
                            ' for the neighbouring tile to continue.
                            For iRow = 0 To nReadCount - 1
                                For iCol = 0 To nCol - 1
                                    iGridIndex = iCol + iRow * nCol
                                    iCurValue = iPathGrid(iGridIndex)
                                    If iCurValue <> CInt(dPathNoData) Then
                                        ' blockH is the window height, so walks run up to the
                                        ' window's edge.
                                        bSuccess = ETR_ParticleD8(iDirGrid, iPathGrid, iCol, iRow, nCol, nReadCount, _
                                                                  dNoData, dPathNoData, iUpdateCount)
                                    End If
                                Next
                            Next
                            bSuccess = outRaster.writeBlock(0, nReadStart, nCol, nReadCount, iPathGrid)
                            If Not bSuccess Then Return False
                            lTileCount = lTileCount + 1
                        Next
                        ' A row pass with no change ends the loop without the column pass.
                        If iUpdateCount = 0 Then Exit Do

                        iPass = iPass + 1
                        iUpdateCount = 0
                        lTileCount = 0
                        iPrevCount = 0
                        ' Column tiles use the same scheme turned sideways, with one overlap
                        ' column on the left and right.
                        For iTileIndex = 0 To nColTiles
                            If frmProg IsNot Nothing Then
                                If nColTiles = 0 Then
                                    iPercent = 50
                                Else
                                    iPercent = CInt(lTileCount * 100 \ nColTiles)
                                End If
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), _
                                                           iPrevCount)
                                End If
                            End If
                            ' First own column of this tile.
                            nStart = iTileIndex * nTileCols
                            nCount = nTileCols
                            If nStart = 0 Then
                                iLeftCols = 0
                            Else
                                iLeftCols = 1
                            End If
                            If (nStart + nCount) >= nCol Then
                                nCount = nCol - nStart
                                iRightCols = 0
                            Else
                                iRightCols = 1
                            End If
                            nReadStart = nStart - iLeftCols
                            nReadCount = nCount + iLeftCols + iRightCols
                            ' Column-tile buffers are nReadCount wide and nRow tall, indexed as
                            ' column + row * nReadCount.
                            ReDim iDirGrid(nReadCount * nRow - 1)
                            ReDim iPathGrid(nReadCount * nRow - 1)
                            ' As in every other call here, readBlock takes x offset, y offset,
                            ' width and height, so a full-height strip starts at column
                            ' nReadStart.
                            bSuccess = inRaster.readBlock(nReadStart, 0, nReadCount, nRow, iDirGrid)
                            bSuccess = outRaster.readBlock(nReadStart, 0, nReadCount, nRow, iPathGrid)
                            If Not bSuccess Then Return False
                            For iRow = 0 To nRow - 1
                                For iCol = 0 To nReadCount - 1
                                    iGridIndex = iCol + iRow * nReadCount
                                    iCurValue = iPathGrid(iGridIndex)
                                    If iCurValue <> CInt(dPathNoData) Then
                                        bSuccess = ETR_ParticleD8(iDirGrid, iPathGrid, iCol, iRow, nReadCount, nRow, _
                                                                  dNoData, dPathNoData, iUpdateCount)
                                    End If
                                Next
                            Next
                            ' Writes the strip back, overlap columns included.
                            bSuccess = outRaster.writeBlock(nReadStart, 0, nReadCount, nRow, iPathGrid)
                            If Not bSuccess Then Return False
                            lTileCount = lTileCount + 1
                        Next
                    Loop While iUpdateCount > 0
                End If

                ETR_PointFlow = bSuccess
            Catch ex As Exception
                bSuccess = LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(14609), False)
                ETR_PointFlow = False
            End Try
        End Function

        ''' <summary>
        ''' Marks the cell containing the pour point with value 1 and calls the three-argument
        ''' ETR_Watershed, so cells found upstream of it receive 1 as well. A location outside
        ''' outRaster's extent is logged and refused.
        ''' </summary>
        Public Function ETR_PointWatershed(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, _
                                           ByVal xCoor As Double, ByVal yCoor As Double, ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Delineate a watershed for a given pour point location.
            'Input variables:
            '  inRaster: Flow direction raster.
            '  outRaster: Output watershed raster.
            '  xCoor, yCoor: Pour point location.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim bSuccess As Boolean
            Dim nCell As Integer = 0
            Dim xyzPnt As SamplePoint
            Dim lstPnts As List(Of SamplePoint)
            Dim arrPnts() As SamplePoint = Nothing
            Dim iX, iY As Integer
            Dim dCellSize As Double
            Dim geomExtent As clsExtent
            Dim sSource As String
            Dim LastAct As String

            Try
                lstPnts = New List(Of SamplePoint)
                geomExtent = outRaster.getExtent()
                dCellSize = outRaster.cellSize

                If geomExtent.contains(xCoor, yCoor) Then
                    'Convert the pour point coordinates into a grid location with the value 1.
                    nCell = nCell + 1
                    ' Grid position counted from the top-left of the output extent, as in
                    ' ETR_FlowTrace.
                    iX = CInt(Math.Floor((xCoor - geomExtent.xMin) / dCellSize))
                    iY = CInt(Math.Floor((geomExtent.yMax - yCoor) / dCellSize))
                    xyzPnt = New SamplePoint(iX, iY, 1)
                    lstPnts.Add(xyzPnt)
                    arrPnts = lstPnts.ToArray
                Else
                    LastAct = EmbeddedResources.GetString(14460)
                    sSource = EmbeddedResources.GetString(14636)
                    bSuccess = LogWriter.ETR_WriteLogEntry(LastAct, sSource, False)
                    Return False
                End If

                If arrPnts IsNot Nothing AndAlso arrPnts.Length > 0 Then
                    ' Writes the pour point cell with value 1 into outRaster.
                    bSuccess = outRaster.RasterizePoints(arrPnts, False, False, frmProg)
                Else
                    sSource = EmbeddedResources.GetString(14554)
                    LastAct = EmbeddedResources.GetString(14636)
                    LogWriter.ETR_WriteLogEntry(sSource, LastAct, False)
                    Return False
                End If
                ' The three-argument overload spreads the value 1 to every cell found draining to
                ' the pour point.
                bSuccess = ETR_Watershed(inRaster, outRaster, frmProg)
                Return bSuccess
            Catch ex As Exception
                sSource = ex.Message & LogWriter.ErrorDetails()
                LastAct = EmbeddedResources.GetString(14636)
                bSuccess = LogWriter.ETR_WriteLogEntry(sSource, LastAct, False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Spreads each pour point's value upstream. Every cell not equal to the output no-data
        ''' calls ETR_BasinCellD8, which gives its value to each neighbour that drains into it and
        ''' is still no-data, then recurses from there. Sweeps repeat until one sets nothing, so
        ''' cells skipped at the depth limit are reached in later sweeps. Large grids alternate row
        ''' and column tiles with one-cell overlaps, as ETR_PointFlow does.
        ''' </summary>
        Public Function ETR_Watershed(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, _
                                      ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Delineate watersheds for a pour point raster.
            'Input variables:
            '  inRaster: Flow direction raster.
            '  outRaster: Watershed raster, with pour points set and "no data" elsewhere.
            '  frmProg: Progress dialog.
            'Return:
            '  True for success.
            Dim iStep As Integer
            Dim iCurValue As Integer
            Dim bSuccess As Boolean
            Dim iGridIndex, iPercent As Integer
            Dim iDirGrid(0) As Integer
            Dim iPass, iPrevCount, nNext As Integer
            Dim iBasinGrid(0) As Integer
            nNext = 1
            iPrevCount = 0
            iCurValue = 0
            iPass = 0
            Dim iUpdateCount As Integer
            Dim dCellSize As Double
            Dim nRow As Integer
            Dim dNoData As Double
            Dim nCol As Integer
            Dim dBasinNoData As Double
            Dim lCount As Long
            Dim iRow, iCol As Integer
            Dim nTileCols, nTileRows, iLeftCols, iRightCols, iTopRows, iBottomRows, nColTiles, nRowTiles As Integer
            Dim lTileCount As Long
            Dim nReadStart, nReadCount, nStart, nCount, iTileIndex As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                nCol = inRaster.sizeX
                nRow = inRaster.sizeY
                dCellSize = inRaster.cellSize
                dNoData = inRaster.bandList(0).noDataValue
                dBasinNoData = outRaster.bandList(0).noDataValue

                bSuccess = RasterFileTools.ETR_RedimInteger(iDirGrid, nCol, nRow)
                If bSuccess Then
                    bSuccess = RasterFileTools.ETR_RedimInteger(iBasinGrid, nCol, nRow)
                End If

                ' Both full-size buffers were sized, so the whole grid is swept in memory.
                If bSuccess Then
                    ' Resets the depth record that ETR_BasinCellD8 raises.
                    maxRecursionDepth = 0
                    bSuccess = inRaster.readBlock(0, 0, nCol, nRow, iDirGrid)
                    If Not bSuccess Then
                        ETR_Watershed = False
                        Exit Function
                    End If
                    bSuccess = outRaster.readBlock(0, 0, nCol, nRow, iBasinGrid)
                    If Not bSuccess Then
                        ETR_Watershed = False
                        Exit Function
                    End If
                    lCount = 0
                    ' ETR_BasinCellD8 uses LastStatus as its nesting depth, so it starts from 0.
                    LogWriter.LastStatus = 0
                    Do
                        iUpdateCount = 0
                        iPass = iPass + 1
                        lCount = 0
                        iPrevCount = 0
                        For iRow = 0 To nRow - 1
                            If frmProg IsNot Nothing Then
                                iPercent = CInt(lCount * 100 \ nRow)
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress(EmbeddedResources.GetString(13632) & iPass.ToString, iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                                End If
                            End If
                            For iCol = 0 To nCol - 1
                                iGridIndex = iCol + iRow * nCol
                                iCurValue = iBasinGrid(iGridIndex)
                                ' Only cells with a basin value spread, and cells filled earlier
                                ' in the same sweep spread too.
                                If iCurValue <> CInt(dBasinNoData) Then
                                    ' A call that stops at the depth limit leaves upstream cells
                                    ' empty. A later sweep continues from the filled cells at that
                                    ' frontier.
                                    bSuccess = ETR_BasinCellD8(iDirGrid, iBasinGrid, iCol, iRow, nCol, _
                                                               nRow, dBasinNoData, iUpdateCount)
                                End If
                            Next
                            lCount = lCount + 1
                        Next
                    Loop While iUpdateCount > 0
                    'Write output.
                    bSuccess = outRaster.writeBlock(0, 0, nCol, nRow, iBasinGrid)
                Else
                    ReDim iDirGrid(0)
                    ReDim iBasinGrid(0)

                    ' Row tiles of full width and column tiles of full height, each up to 4194304
                    ' cells, as in ETR_PointFlow.
                    nTileRows = 4194304 \ nCol
                    nRowTiles = nRow \ nTileRows
                    nTileCols = 4194304 \ nRow
                    nColTiles = nCol \ nTileCols

                    'Alternate row tiles and column tiles until no cell changes.
                    Do
                        iUpdateCount = 0
                        iPass = iPass + 1
                        lTileCount = 0
                        iPrevCount = 0
                        For iTileIndex = 0 To nRowTiles
                            If frmProg IsNot Nothing Then
                                If nRowTiles = 0 Then
                                    iPercent = 50
                                Else
                                    iPercent = CInt(lTileCount * 100 \ nRowTiles)
                                End If
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress(EmbeddedResources.GetString(13632) & iPass.ToString, iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                                End If
                            End If
                            nStart = iTileIndex * nTileRows
                            nCount = nTileRows
                            If nStart = 0 Then
                                iTopRows = 0
                            Else
                                iTopRows = 1
                            End If
                            If (nStart + nCount) >= nRow Then
                                nCount = nRow - nStart
                                iBottomRows = 0
                            Else
                                iBottomRows = 1
                            End If
                            nReadStart = nStart - iTopRows
                            nReadCount = nCount + iTopRows + iBottomRows
                            ReDim iDirGrid(nCol * nReadCount - 1)
                            ReDim iBasinGrid(nCol * nReadCount - 1)
                            bSuccess = inRaster.readBlock(0, nReadStart, nCol, nReadCount, iDirGrid)
                            bSuccess = outRaster.readBlock(0, nReadStart, nCol, nReadCount, iBasinGrid)
                            If Not bSuccess Then
                                ETR_Watershed = False
                                Exit Function
                            End If
                            ' The depth counter is reset before each row tile.
                            LogWriter.LastStatus = 0
                            ' Every read row is swept, overlap rows included. A value on the
                            ' previous tile's edge row therefore spreads into this tile, and
                            ' values written into overlap rows are saved with the tile.
                            For iRow = 0 To nReadCount - 1
                                For iCol = 0 To nCol - 1
                                    iGridIndex = iCol + iRow * nCol
                                    iCurValue = iBasinGrid(iGridIndex)
                                    If iCurValue <> CInt(dBasinNoData) Then
                                        bSuccess = ETR_BasinCellD8(iDirGrid, iBasinGrid, iCol, iRow, nCol, _
                                                                   nReadCount, dBasinNoData, iUpdateCount)
                                    End If
                                Next
                            Next
                            'Write out the tile.
                            bSuccess = outRaster.writeBlock(0, nReadStart, nCol, nReadCount, iBasinGrid)
                            If Not bSuccess Then
                                ETR_Watershed = False
                                Exit Function
                            End If
                            lTileCount = lTileCount + 1
                        Next
                        ' No change in the row pass means the work is done, without a column pass.
                        If iUpdateCount = 0 Then Exit Do

                        iPass = iPass + 1
                        iUpdateCount = 0
                        lTileCount = 0
                        iPrevCount = 0
                        ' Column pass with one overlap column on each side; areas spread across
                        ' row-tile boundaries here, and vice versa.
                        For iTileIndex = 0 To nColTiles
                            If frmProg IsNot Nothing Then
                                If nColTiles = 0 Then
                                    iPercent = 50
                                Else
                                    iPercent = CInt(lTileCount * 100 \ nColTiles)
                                End If
                                If iPercent - iPrevCount >= nNext Then
                                    iPrevCount = (iPercent \ nNext) * nNext
                                    frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                                End If
                            End If
                            nStart = iTileIndex * nTileCols
                            nCount = nTileCols
                            If nStart = 0 Then
                                iLeftCols = 0
                            Else
                                iLeftCols = 1
                            End If
                            If (nStart + nCount) >= nCol Then
                                nCount = nCol - nStart
                                iRightCols = 0
                            Else
                                iRightCols = 1
                            End If
                            ' Read window with overlap; for example, a 2097-column tile starting
                            ' at column 2097 reads columns 2096 to 4194.
                            nReadStart = nStart - iLeftCols
                            nReadCount = nCount + iLeftCols + iRightCols
                            ReDim iDirGrid(nReadCount * nRow - 1)
                            ReDim iBasinGrid(nReadCount * nRow - 1)
                            bSuccess = inRaster.readBlock(nReadStart, 0, nReadCount, nRow, iDirGrid)
                            bSuccess = outRaster.readBlock(nReadStart, 0, nReadCount, nRow, iBasinGrid)
                            If Not bSuccess Then
                                ETR_Watershed = False
                                Exit Function
                            End If
                            For iRow = 0 To nRow - 1
                                For iCol = 0 To nReadCount - 1
                                    ' The column-tile index uses the strip width nReadCount.
                                    iGridIndex = iCol + iRow * nReadCount
                                    iCurValue = iBasinGrid(iGridIndex)
                                    If iCurValue <> CInt(dBasinNoData) Then
                                        bSuccess = ETR_BasinCellD8(iDirGrid, iBasinGrid, iCol, iRow, nReadCount, _
                                                                   nRow, dBasinNoData, iUpdateCount)
                                    End If
                                Next
                            Next
                            ' Writes the strip back, overlap columns included.
                            bSuccess = outRaster.writeBlock(nReadStart, 0, nReadCount, nRow, iBasinGrid)
                            If Not bSuccess Then
                                ETR_Watershed = False
                                Exit Function
                            End If
                            lTileCount = lTileCount + 1
                        Next
                    Loop While iUpdateCount > 0
                End If

                ETR_Watershed = bSuccess
            Catch ex As Exception
                LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.ErrorDetails(), EmbeddedResources.GetString(14673), False)
                ETR_Watershed = False
            End Try
        End Function

        ''' <summary>
        ''' Hands the cell's basin value to every neighbour that drains into it and still holds
        ''' basin no-data. Each such neighbour is counted in updateCount and recursed into, so one
        ''' call fills the reachable upstream area within the depth limit. Neighbours that already
        ''' carry a value are left alone, so where two basins meet, the first to arrive keeps the
        ''' cell. Callers judge progress by updateCount rather than by the Boolean result.
        ''' </summary>
        Public Function ETR_BasinCellD8(ByRef dirGrid As Integer(), _
                                        ByRef basinGrid As Integer(), _
                                        ByVal col As Integer, ByVal row As Integer, _
                                        ByVal blockW As Integer, ByVal blockH As Integer, _
                                        ByVal basinNodata As Double, _
                                        ByRef updateCount As Integer) As Boolean
            'Description:
            '  Internal subroutine for watershed delineation.
            '  Spreads the basin value of a cell to the upstream cells that flow into it.
            Dim nGridVal As Integer
            Dim bSuccess As Boolean = False
            Dim iGridIndex, iNeighborIndex As Integer

            Try
                ' Depth guard: past LogWriter.DefaultDelay nested calls nothing is spread, and the
                ' next sweep picks up from here.
                If LogWriter.LastStatus > LogWriter.DefaultDelay Then
                    Return False
                End If
                ' The normal return below takes this increment back.
                LogWriter.LastStatus = LogWriter.LastStatus + 1

                'Get basin value for cell
                iGridIndex = col + row * blockW
                ' The value this cell hands to every neighbour draining into it.
                nGridVal = basinGrid(iGridIndex)
                Dim iDir, curx, curz As Integer
                Dim l As Integer = 0
                Do
                    ' Neighbour l, with offsets running clockwise from east.
                    curx = col + colOffset(l)
                    curz = row + rowOffset(l)
                    If curx >= 0 And curx <= blockW - 1 Then
                        If curz >= 0 And curz <= blockH - 1 Then
                            iDir = dirGrid(curx + curz * blockW)
                            ' The neighbour drains here when its code points back at this cell;
                            ' for example, the southern neighbour (l = 2, row +1) must hold 64,
                            ' pointing north.
                            If iDir = inflowCode(l) Then
                                'This neighbouring cell flows into the current cell.
                                iNeighborIndex = curx + curz * blockW
                                ' Only empty neighbours are filled, so a cell keeps the first
                                ' basin value that reaches it and is filled at most once per run.
                                If basinGrid(iNeighborIndex) = CInt(basinNodata) Then
                                    basinGrid(iNeighborIndex) = nGridVal
                                    updateCount = updateCount + 1
                                    ' Recurses upstream from the newly filled neighbour, so one
                                    ' call fills the upstream area depth first.
                                    bSuccess = ETR_BasinCellD8(dirGrid, basinGrid, curx, curz, _
                                                               blockW, blockH, basinNodata, updateCount)
                                End If
                            End If
                        End If
                    End If
                    l = l + 1
                Loop While l <= 7

                ' Keeps the deepest nesting seen, read from LastStatus before it is taken back.
                If LogWriter.LastStatus > maxRecursionDepth Then
                    maxRecursionDepth = LogWriter.LastStatus
                End If

                LogWriter.LastStatus = LogWriter.LastStatus - 1
                Return bSuccess
            Catch ex As Exception
                ' Exceptions are logged and return False, and the driving sweep continues with the
                ' next cell.
                Dim bLogged As Boolean = LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetString(14696) & ex.Message & LogWriter.ErrorDetails(), _
                                                                      EmbeddedResources.GetString(14699), False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Moves a cell's value one step along its D8 direction and keeps going. If the downstream
        ''' cell is inside the block and still holds particle no-data, it receives the value and the
        ''' walk continues from there. The walk ends at a code of 0, a negative code or the
        ''' direction no-data. It also ends at an index beyond 7, the block edge, the depth limit,
        ''' or a cell that already has a value.
        ''' </summary>
        Public Function ETR_ParticleD8(ByRef dirGrid As Integer(), _
                                       ByRef particleGrid As Integer(), _
                                       ByVal col As Integer, ByVal row As Integer, _
                                       ByVal blockW As Integer, ByVal blockH As Integer, _
                                       ByVal dirNoData As Double, ByVal particleNodata As Double, _
                                       ByRef updateCount As Integer) As Boolean
            'Description:
            '  Internal subroutine for flow trace: moves the cell value one cell downstream.
            Dim bSuccess As Boolean = False
            Dim iLoc, iGridIndex As Integer

            Try
                ' Depth guard: past LogWriter.DefaultDelay the walk stops, and the next sweep
                ' continues it.
                If LogWriter.LastStatus > LogWriter.DefaultDelay Then
                    Return False
                End If
                LogWriter.LastStatus = LogWriter.LastStatus + 1
                iGridIndex = col + row * blockW
                Dim iDir, curx, curz As Integer
                'Get particle value for cell
                Dim iGridVal As Integer = particleGrid(iGridIndex)
                ' The cell's own direction; the value moves only along it.
                iDir = dirGrid(iGridIndex)
                ' A code of 0, a negative value or the direction no-data ends the walk.
                If iDir > 0 Then
                    If iDir <> CInt(dirNoData) Then
                        ' Code to neighbour index; for example, 4 gives 2, the cell below. CInt
                        ' rounds the logarithm, and an index above 7 ends the walk.
                        iLoc = CInt(Math.Log(iDir) / ln2)
                        If iLoc > 7 Then
                            Return False
                        End If
                        curx = col + colOffset(iLoc)
                        curz = row + rowOffset(iLoc)
                        If curx >= 0 And curx <= blockW - 1 Then
                            If curz >= 0 And curz <= blockH - 1 Then
                                ' Only an empty downstream cell takes the value, so where two
                                ' paths meet, the first to arrive keeps the cell and the later
                                ' walk stops.
                                If particleGrid(curx + curz * blockW) = CInt(particleNodata) Then
                                    particleGrid(curx + curz * blockW) = iGridVal
                                    updateCount = updateCount + 1
                                    ' Continues from the cell just filled, carrying the same
                                    ' value.
                                    bSuccess = ETR_ParticleD8(dirGrid, particleGrid, curx, curz, _
                                                              blockW, blockH, dirNoData, particleNodata, updateCount)
                                Else
                                    ' An already filled downstream cell ends the walk with False.
                                    LogWriter.LastStatus = LogWriter.LastStatus - 1
                                    Return False
                                End If
                            End If
                        End If
                    End If
                End If

                ' Callers judge progress by updateCount rather than by this result.
                LogWriter.LastStatus = LogWriter.LastStatus - 1
                Return bSuccess
            Catch ex As Exception
                Dim bLogged As Boolean = LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetString(14696) & ex.Message & LogWriter.ErrorDetails(), _
                                                                      EmbeddedResources.GetString(14730), False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes into outRaster a new ID for each direction-0 cell of inRaster, numbered 1, 2, 3…
        ''' in row-major order, and the output no-data everywhere else. The three-argument
        ''' ETR_Watershed can then grow one basin per outlet. No neighbours are consulted, so large
        ''' grids are done in independent row tiles, with the ID counter running on across tiles.
        ''' </summary>
        Public Function ETR_CreatePourPoints(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, _
                                             ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Create a pour point raster from a flow direction raster:
            '  each outlet cell (value 0) gets its own ID.
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim iGridIndex, iPercent As Integer
            Dim fGridVal As Single
            Dim iInGrid(0) As Integer
            Dim nZeroCount, iPrevCount, nNext As Integer
            Dim iOutGrid(0) As Integer
            nNext = 1
            iPrevCount = 0
            nZeroCount = 0
            Dim dCellSize As Double
            Dim nRow As Integer
            Dim dNoData As Double
            Dim nCol As Integer
            Dim dOutNoData As Double
            Dim lCount As Long
            Dim iRow, iCol, iTile As Integer
            Dim lTileCount As Long
            Dim nTiles, nStartRow, nRows, iTileIndex As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                nCol = inRaster.sizeX
                nRow = inRaster.sizeY
                dCellSize = inRaster.cellSize
                dNoData = inRaster.bandList(0).noDataValue
                ' Non-outlet cells get the output raster's no-data, so ETR_Watershed treats only
                ' outlets as sources.
                dOutNoData = outRaster.bandList(0).noDataValue

                ' Both buffers must fit for the in-memory path.
                bSuccess = RasterFileTools.ETR_RedimInteger(iInGrid, nCol, nRow)
                If bSuccess Then
                    bSuccess = RasterFileTools.ETR_RedimInteger(iOutGrid, nCol, nRow)
                End If

                If bSuccess Then
                    bSuccess = inRaster.readBlock(0, 0, nCol, nRow, iInGrid)
                    If Not bSuccess Then
                        ETR_CreatePourPoints = False
                        Exit Function
                    End If
                    lCount = 0
                    For iRow = 0 To nRow - 1
                        If frmProg IsNot Nothing Then
                            iPercent = CInt(lCount * 100 \ nRow)
                            If iPercent - iPrevCount >= nNext Then
                                iPrevCount = (iPercent \ nNext) * nNext
                                frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                            End If
                        End If
                        For iCol = 0 To nCol - 1
                            iGridIndex = iCol + iRow * nCol
                            fGridVal = iInGrid(iGridIndex)
                            ' A direction of 0 marks an outlet; any other value becomes no-data in
                            ' the output.
                            If fGridVal = 0 Then
                                nZeroCount = nZeroCount + 1
                                ' Outlet IDs run 1, 2, 3… in scan order, one per outlet, so each
                                ' outlet grows its own basin.
                                iOutGrid(iGridIndex) = nZeroCount
                            Else
                                iOutGrid(iGridIndex) = CInt(dOutNoData)
                            End If
                        Next
                        lCount = lCount + 1
                    Next
                    bSuccess = outRaster.writeBlock(0, 0, nCol, nRow, iOutGrid)
                Else
                    ReDim iInGrid(0)
                    ReDim iOutGrid(0)

                    ' Rows per tile. The cells need no neighbours, so tiles do not overlap.
                    iTile = 4194304 \ nCol
                    nTiles = nRow \ iTile
                    lTileCount = 0
                    For iTileIndex = 0 To nTiles
                        If frmProg IsNot Nothing Then
                            If nTiles = 0 Then
                                iPercent = 50
                            Else
                                iPercent = CInt(lTileCount * 100 \ nTiles)
                            End If
                            If iPercent - iPrevCount >= nNext Then
                                iPrevCount = (iPercent \ nNext) * nNext
                                frmProg.updateProgress("", iPrevCount.ToString & _
                                                       EmbeddedResources.GetString(7400), iPrevCount)
                            End If
                        End If

                        ' nZeroCount runs on across tiles, so IDs stay unique in the tiled path
                        ' too.
                        nStartRow = iTileIndex * iTile
                        nRows = iTile
                        If (nStartRow + nRows) >= nRow Then
                            nRows = nRow - nStartRow
                        End If
                        ReDim iInGrid(nCol * nRows - 1)
                        ReDim iOutGrid(nCol * nRows - 1)

                        bSuccess = inRaster.readBlock(0, nStartRow, nCol, nRows, iInGrid)
                        If Not bSuccess Then
                            ETR_CreatePourPoints = False
                            Exit Function
                        End If
                        For iRow = 0 To nRows - 1
                            For iCol = 0 To nCol - 1
                                iGridIndex = iCol + iRow * nCol
                                fGridVal = iInGrid(iGridIndex)
                                If fGridVal = 0 Then
                                    nZeroCount = nZeroCount + 1
                                    iOutGrid(iGridIndex) = nZeroCount
                                Else
                                    iOutGrid(iGridIndex) = CInt(dOutNoData)
                                End If
                            Next
                        Next

                        ' Writes each tile to its own rows.
                        bSuccess = outRaster.writeBlock(0, nStartRow, nCol, nRows, iOutGrid)
                        lTileCount = lTileCount + 1
                    Next
                End If

                ETR_CreatePourPoints = bSuccess
            Catch ex As Exception
                bSuccess = LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetString(14696) & ex.Message & LogWriter.ErrorDetails(), _
                                                       EmbeddedResources.GetString(14759), False)
                ETR_CreatePourPoints = False
            End Try
        End Function

        ''' <summary>
        ''' Copies pour points between rasters that may differ in extent and cell size. Every
        ''' pourRaster cell that is neither no-data nor 0 becomes a point at its cell centre. If
        ''' that centre lies inside outRaster's extent, it is converted to outRaster's column and
        ''' row and numbered afresh 1, 2, 3… in scan order. All points go to
        ''' outRaster.RasterizePoints in one call; with no points, the function returns False.
        ''' </summary>
        Public Function ETR_TransferPourPoints(ByRef pourRaster As clsRaster, ByRef outRaster As clsRaster, _
                                               ByRef frmProg As frmRun) As Boolean
            'Description:
            '  Transfer the pour points of one raster onto another raster.
            Dim iStep As Integer
            Dim bSuccess As Boolean
            Dim Pnts As SamplePoint
            Dim lstPnts As List(Of SamplePoint)
            Dim pointSet() As SamplePoint
            Dim iGridIndex, iPercent As Integer
            Dim fGridVal As Single
            Dim iPourGrid(0) As Integer
            Dim sx, sy, nPointID, iPrevCount, nNext As Integer
            nNext = 1
            iPrevCount = 0
            lstPnts = New List(Of SamplePoint)
            nPointID = 0
            Dim dCellSize, dXMin, dYMax As Double
            Dim nRow As Integer
            Dim dNoData As Double
            Dim nCol As Integer
            Dim dOutNoData, dOutCellSize As Double
            Dim outExtent As clsExtent
            Dim dX, dY As Double
            Dim lCount As Long
            Dim iRow, iCol As Integer
            Dim bInside As Boolean
            Dim iTile As Integer
            Dim lTileCount As Long
            Dim nTiles, nStartRow, nRows, iTileIndex As Integer

            Try
                If frmProg IsNot Nothing Then
                    Dim nStep As Integer = 100
                    LogWriter.ETR_SetStep(nStep, iStep, nNext)
                    frmProg.initStep(EmbeddedResources.GetString(7423), EmbeddedResources.GetString(7188), 0, iStep, nNext)
                    frmProg.Show()
                    Application.DoEvents()
                End If

                nCol = pourRaster.sizeX
                nRow = pourRaster.sizeY
                dCellSize = pourRaster.cellSize
                dXMin = pourRaster.xMin
                dYMax = pourRaster.yMax
                ' Output extent and cell size convert each point to outRaster's own grid, which
                ' may differ from pourRaster's.
                outExtent = outRaster.getExtent()
                dOutCellSize = outRaster.cellSize
                dNoData = pourRaster.bandList(0).noDataValue
                dOutNoData = outRaster.bandList(0).noDataValue

                ' Only the pour grid is buffered; a sizing failure switches to row tiles.
                bSuccess = RasterFileTools.ETR_RedimInteger(iPourGrid, nCol, nRow)
                If bSuccess Then
                    bSuccess = pourRaster.readBlock(0, 0, nCol, nRow, iPourGrid)
                    If Not bSuccess Then
                        ETR_TransferPourPoints = False
                        Exit Function
                    End If

                    lCount = 0
                    For iRow = 0 To nRow - 1
                        If frmProg IsNot Nothing Then
                            iPercent = CInt(lCount * 100 \ nRow)
                            If iPercent - iPrevCount >= nNext Then
                                iPrevCount = (iPercent \ nNext) * nNext
                                frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                            End If
                        End If
                        For iCol = 0 To nCol - 1
                            iGridIndex = iCol + iRow * nCol
                            fGridVal = iPourGrid(iGridIndex)
                            ' No-data cells are skipped; the Integer grid value is compared as
                            ' Single with the no-data cast to Single.
                            If fGridVal <> CSng(dNoData) Then
                                ' A value of 0 is not a pour point either; any other value,
                                ' positive or negative, is.
                                If fGridVal <> 0 Then
                                    dX = dXMin + (iCol + 0.5) * dCellSize
                                    dY = dYMax - (iRow + 0.5) * dCellSize
                                    ' Cell centres outside outRaster's extent are dropped.
                                    bInside = outExtent.contains(dX, dY)
                                    If bInside Then
                                        ' Points are numbered afresh in scan order; the original
                                        ' cell values are not carried over.
                                        nPointID = nPointID + 1
                                        ' Output column measured from the output extent's left
                                        ' edge; for example, xMin 100, cell size 30 and centre x
                                        ' 145 give column 1.
                                        sx = CInt(Math.Floor((dX - outExtent.xMin) / dOutCellSize))
                                        ' Output row counted down from the output extent's top.
                                        sy = CInt(Math.Floor((outExtent.yMax - dY) / dOutCellSize))
                                        Pnts = New SamplePoint(sx, sy, nPointID)
                                        lstPnts.Add(Pnts)
                                    End If
                                End If
                            End If
                        Next
                        lCount = lCount + 1
                    Next
                Else
                    'Grab the most rows possible in a tile.
                    iTile = 4194304 \ pourRaster.sizeX
                    ' The integer division already yields an integer, so Ceiling leaves it
                    ' unchanged; the loop from 0 to nTiles adds the remainder tile.
                    nTiles = CInt(Math.Ceiling(pourRaster.sizeY \ iTile))
                    lTileCount = 0

                    For iTileIndex = 0 To nTiles
                        If frmProg IsNot Nothing Then
                            iPercent = CInt(lTileCount * 100 \ nTiles)
                            If iPercent - iPrevCount >= nNext Then
                                ' Cancel is checked only when progress is about to advance;
                                ' cancelling logs a note and returns False.
                                If frmProg.cancelPressed Then
                                    Dim bLogged As Boolean = LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetString(8558), EmbeddedResources.GetString(8587), False)
                                    ETR_TransferPourPoints = False
                                    Exit Function
                                End If
                                iPrevCount = (iPercent \ nNext) * nNext
                                frmProg.updateProgress("", iPrevCount.ToString & EmbeddedResources.GetString(7400), iPrevCount)
                            End If
                        End If

                        nStartRow = iTileIndex * iTile
                        nRows = iTile
                        If (nStartRow + nRows) >= pourRaster.sizeY Then
                            nRows = pourRaster.sizeY - nStartRow
                        End If
                        ' Buffer for this tile only.
                        bSuccess = RasterFileTools.ETR_RedimInteger(iPourGrid, pourRaster.sizeX, nRows)
                        bSuccess = pourRaster.readBlock(0, nStartRow, pourRaster.sizeX, nRows, iPourGrid)
                        For iRow = 0 To nRows - 1
                            For iCol = 0 To nCol - 1
                                iGridIndex = iCol + iRow * nCol
                                fGridVal = iPourGrid(iGridIndex)
                                If fGridVal <> CSng(dNoData) Then
                                    If fGridVal <> 0 Then
                                        dX = dXMin + (iCol + 0.5) * dCellSize
                                        ' Tile row plus nStartRow gives the raster row for the
                                        ' centre's y.
                                        dY = dYMax - ((nStartRow + iRow) + 0.5) * dCellSize
                                        bInside = outExtent.contains(dX, dY)
                                        If bInside Then
                                            nPointID = nPointID + 1
                                            sx = CInt(Math.Floor((dX - outExtent.xMin) / dOutCellSize))
                                            sy = CInt(Math.Floor((outExtent.yMax - dY) / dOutCellSize))
                                            Pnts = New SamplePoint(sx, sy, nPointID)
                                            lstPnts.Add(Pnts)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                        lTileCount = lTileCount + 1
                    Next
                End If

                'Write the points to the output raster.
                pointSet = lstPnts.ToArray
                ' All points go to RasterizePoints in one call; with no pour points found, the
                ' function returns False without writing.
                If pointSet IsNot Nothing AndAlso pointSet.Length > 0 Then
                    bSuccess = outRaster.RasterizePoints(pointSet, False, False, frmProg)
                Else
                    bSuccess = False
                End If
                ETR_TransferPourPoints = bSuccess
            Catch ex As Exception
                ' An exception returns False without a log entry.
                ETR_TransferPourPoints = False
            End Try
        End Function
    End Module
End Namespace
