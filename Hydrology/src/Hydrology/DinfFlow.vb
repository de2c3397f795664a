' Computes D-infinity (Dinf) flow directions from an elevation raster, and Dinf flow accumulation
' from a direction raster, with an option to switch to D8 routing above an accumulation threshold.
' ETR_FlowDirDinf runs ETR_CellFlowDirDinf on every cell. It uses one whole-raster buffer when one
' can be allocated and otherwise works in row tiles that carry a one-row halo. The accumulation
' functions first count, for each cell, how many neighbours send it flow. They then scan again and
' again for cells whose count is zero and pass each one to a recursive per-cell routine, which
' moves accumulation downstream and decrements the receivers' counts. Recursion depth is capped
' through the shared LogWriter.LastStatus counter, so scans repeat until a full pass changes
' nothing; tiled runs keep the counts between tiles in a temporary Int32 GDAL raster, and
' ETR_FlowAccDinfM always runs tiled.
Imports OSGeo.GDAL
Imports DormeRia

Namespace Hydrology
Friend Module DinfFlow
#Region "ETR_FlowDirDinf"

    ''' <summary>
    ''' Offsets of the eight neighbours in the order NE, E, SE, S, SW, W, NW, N, with y growing
    ''' downward so -1 means the row above; inflowAngleMin and inflowAngleMax are indexed by the
    ''' same neighbour number.
    ''' </summary>
    Dim neighborDx As Integer() = {1, 1, 1, 0, -1, -1, -1, 0}
    Dim neighborDy As Integer() = {-1, 0, 1, 1, 1, 0, -1, -1}

    ''' <summary>
    ''' For neighbour k, the open interval of that neighbour's Dinf angle (degrees clockwise from
    ''' north, north stored as 360) in which part of its flow lands on the centre cell. Example: the
    ''' NE neighbour (k = 0) at 200 degrees splits between its S cell, which is east of the centre,
    ''' and its SW cell, which is the centre, so 200 lies in (180, 270). An angle exactly on a bound
    ''' sends everything to a single cell that is not the centre, so bounds are excluded.
    ''' </summary>
    Dim inflowAngleMin As Single() = {180, 225, 270, 315, 0, 45, 90, 135}
    ''' <summary>
    ''' Entry 3, the south neighbour, has a min of 315 above its max of 45 because its interval
    ''' wraps through north; the callers test it as above-min or below-max instead of between.
    ''' </summary>
    Dim inflowAngleMax As Single() = {270, 315, 360, 45, 90, 135, 180, 225}

    ''' <summary>
    ''' Neighbour offsets for a D8 code of 2^n, used by ETR_CellDinfAccM: n = 0 is east, and the
    ''' steps go clockwise through SE, S, SW, W, NW and N to NE at n = 7.
    ''' </summary>
    Dim d8Dx As Integer() = {1, 1, 0, -1, -1, -1, 0, 1}
    Dim d8Dy As Integer() = {0, 1, 1, 1, 0, -1, -1, -1}

    ''' <summary>
    ''' Fills outRaster's first band with a Dinf angle for each cell of inRaster's first band, and
    ''' returns False on a failed read or write or on any exception, which is logged. The whole
    ''' raster is read into one Single buffer when ETR_RedimSingle can size both buffers; otherwise
    ''' control jumps to dbExit and the raster is processed in row tiles. The return value is the
    ''' outcome of the last writeBlock.
    ''' </summary>
    Public Function ETR_FlowDirDinf(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As DormeRia.frmRun) As Boolean
        ETR_FlowDirDinf = False

        Try
            Dim i As Integer
            Dim lastReportedProg As Integer
            Dim currentCellProgress As Integer
            Dim reportingMultiplier As Integer = 1
            Dim yResult As Boolean

            If frmProg IsNot Nothing Then
                Call ETR_GetReportingSteps(100, i, reportingMultiplier)
                frmProg.initStep("Direction (Dinf)", "Calculating...", 0, i, reportingMultiplier)
                frmProg.Show()
                ' DoEvents lets the progress form paint before the blocking loop starts.
                Application.DoEvents()
            End If

            lastReportedProg = 0


            Dim blockW As Integer
            Dim blockH As Integer
            Dim cellSize As Double
            Dim inNodata As Double
            Dim outNodata As Double

            blockW = inRaster.sizeX
            blockH = inRaster.sizeY
            cellSize = inRaster.cellSize
            inNodata = inRaster.bandList.Item(0).noDataValue
            outNodata = outRaster.bandList.Item(0).noDataValue

            ' Both buffers are row-major with index col + row * blockW; fileData holds elevations
            ' and resultData holds angles.
            Dim fileData(0) As Single
            Dim resultData(0) As Single
            Dim currentPos As Integer
            Dim pointDirValue As Single

            ' If either full-size buffer cannot be allocated, the tiled path at dbExit is used
            ' instead of failing.
            If ETR_RedimSingle(fileData, blockW, blockH) = False Then GoTo dbExit
            If ETR_RedimSingle(resultData, blockW, blockH) = False Then GoTo dbExit

            ' A failed whole-raster read returns False at once; it does not fall back to tiles.
            If inRaster.readBlock(0, 0, blockW, blockH, fileData) = False Then
                ETR_FlowDirDinf = False
                Exit Function
            End If

            Dim blockRow As Integer
            Dim blockCol As Integer

            Dim lngPointCount As Long
            lngPointCount = 0

            ' Progress is rows done times 100 over the height, reported only when it has grown by
            ' at least reportingMultiplier since the last report, and rounded down to a multiple
            ' of it. Example: with a step of 5, 13 percent is shown as 10.
            For blockRow = 0 To blockH - 1
                If frmProg IsNot Nothing Then
                    currentCellProgress = lngPointCount * 100 \ blockH
                    If currentCellProgress - lastReportedProg >= reportingMultiplier Then
                        lastReportedProg = (currentCellProgress \ reportingMultiplier) * reportingMultiplier
                        frmProg.updateProgress("", (lastReportedProg).ToString + " % completed.", lastReportedProg)
                    End If
                End If

                For blockCol = 0 To blockW - 1
                    ' Each cell is computed independently from the read-only elevation buffer, so
                    ' visiting order does not matter; edge cells skip facets that leave the
                    ' buffer.
                    pointDirValue = ETR_CellFlowDirDinf(blockCol, blockRow, fileData, blockW, blockH, cellSize, inNodata, outNodata)
                    currentPos = blockCol + blockRow * blockW
                    resultData(currentPos) = pointDirValue
                Next
                lngPointCount = lngPointCount + 1
            Next


            ' The whole-raster result goes out in a single writeBlock, and GoTo dbNextBlock then
            ' skips the tiled path.
            yResult = outRaster.writeBlock(0, 0, blockW, blockH, resultData)

            GoTo dbNextBlock


dbExit:
            ' Tiled path: replacing the arrays with one-element arrays releases the failed buffers
            ' before the tiles are allocated.
            fileData = New Single(0) {}
            resultData = New Single(0) {}
            ' Each tile has optBufferSize rows, so it holds about 4,194,304 cells, and the loop
            ' runs numBlocks + 1 times so the rows after the last full tile are covered. Example:
            ' a width of 4096 gives 1024 rows per tile, and a height of 2500 gives numBlocks 2
            ' with tiles starting at rows 0, 1024 and 2048.
            Dim optBufferSize As Integer = 4194304 \ blockW
            Dim numBlocks As Integer = blockH \ optBufferSize
            Dim currentPointCount As Long
            currentPointCount = 0
            Dim tmpBlockHOffset As Integer
            Dim localResize As Integer
            Dim currentY As Integer
            Dim actualHeight As Integer
            Dim bufferStartRow As Integer
            Dim bufferEndRow As Integer
            Dim firstLoop As Integer
            Dim secondLoop As Integer


            For i = 0 To numBlocks

                If frmProg IsNot Nothing Then
                    ' With a single tile there is no fraction to report, so a fixed 50 percent is
                    ' shown.
                    If numBlocks = 0 Then
                        currentCellProgress = 50
                    Else
                        currentCellProgress = currentPointCount * 100 \ numBlocks
                    End If
                    If currentCellProgress - lastReportedProg >= reportingMultiplier Then
                        lastReportedProg = (currentCellProgress \ reportingMultiplier) * reportingMultiplier
                        frmProg.updateProgress("", (lastReportedProg).ToString + " % completed.", lastReportedProg)
                    End If
                End If

                currentY = i * optBufferSize
                actualHeight = optBufferSize

                ' Every tile except the first reads one extra row above, and every tile except the
                ' one reaching the bottom reads one extra row below. This lets cells on a tile's
                ' first and last rows see their real neighbours when facets are evaluated.
                If currentY = 0 Then
                    tmpBlockHOffset = 0
                Else
                    tmpBlockHOffset = 1
                End If
                If (currentY + actualHeight) >= blockH Then
                    actualHeight = blockH - currentY
                    localResize = 0
                Else
                    localResize = 1
                End If
                ' bufferStartRow is the first raster row read, and bufferEndRow is the number of
                ' rows read, not an end index. Example with 1024-row tiles on a 2500-row raster:
                ' the last tile has currentY 2048 and actualHeight 452, reads 453 rows starting at
                ' row 2047, and writes 452 rows starting at row 2048.
                bufferStartRow = currentY - tmpBlockHOffset
                bufferEndRow = actualHeight + tmpBlockHOffset + localResize


                ' fileData includes the halo rows, while resultData holds only the rows this tile
                ' owns.
                ReDim fileData(blockW * bufferEndRow - 1)
                ReDim resultData(blockW * actualHeight - 1)

                yResult = inRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, fileData)
                If yResult = False Then
                    ETR_FlowDirDinf = False
                    Exit Function
                End If

                For firstLoop = 0 To actualHeight - 1
                    For secondLoop = 0 To blockW - 1
                        ' The row index is shifted by tmpBlockHOffset into the buffer, and the
                        ' buffer height is passed as blockH, so halo rows serve as neighbours but
                        ' are never written from this tile.
                        pointDirValue = ETR_CellFlowDirDinf(secondLoop, firstLoop + tmpBlockHOffset, fileData, blockW, bufferEndRow, cellSize, inNodata, outNodata)
                        currentPos = secondLoop + firstLoop * blockW
                        resultData(currentPos) = pointDirValue
                    Next
                Next

                ' Only the tile's own rows are written back, starting at currentY.
                yResult = outRaster.writeBlock(0, currentY, blockW, actualHeight, resultData)
                If yResult = False Then
                    ETR_FlowDirDinf = False
                    Exit Function
                End If

                currentPointCount = currentPointCount + 1
            Next

dbNextBlock:
            ' Both paths end here and return the last write outcome.
            ETR_FlowDirDinf = yResult

        Catch ex As Exception
            ' Exceptions are logged with the version string and turned into False.
            Call ETR_WriteLogEntry(ex.Message + ETR_VersionString(), "ETR_FlowDirDinf", False)
            ETR_FlowDirDinf = False

        End Try

    End Function

    ''' <summary>
    ''' Returns the Dinf angle of cell (x, y) in a row-major buffer of blockW by blockH cells. The
    ''' angle is in degrees clockwise from north, in (0, 360], rounded to 0.1. The result is 0 when
    ''' no facet slopes down from the cell, and outNoData when the cell's elevation equals inNodata
    ''' or an exception occurs. The method examines the eight triangular facets, each made of the
    ''' cell, one cardinal neighbour and one diagonal neighbour, and keeps the steepest downward
    ''' slope.
    ''' </summary>
    Public Function ETR_CellFlowDirDinf(ByVal x As Integer, ByVal y As Integer, ByRef inData As Single(), ByVal blockW As Integer, ByVal blockH As Integer, ByVal dCellSize As Double, ByVal inNodata As Double, ByVal outNoData As Double) As Single
        Dim iDirection As Single
        Try

            Dim epsilon As Double
            Dim eac As Double

            Dim ac0 As Single
            Dim af0 As Single
            ' For facet k, ac0x is the multiple of pi/2 and ac0y is the sign af; together they
            ' turn the in-facet angle r into a counter-clockwise angle from east, af * r + ac *
            ' pi/2. Facet 0 spans east to NE, facet 1 spans north to NE, and so on around the
            ' circle.
            Dim ac0x As Integer() = {0, 1, 1, 2, 2, 3, 3, 4}
            Dim ac0y As Integer() = {1, -1, 1, -1, 1, -1, 1, -1}
            ' ac1x and ac1y locate each facet's cardinal neighbour e0 (E, N, N, W, W, S, S, E).
            ' af0x and af0y locate the diagonal neighbour e2 (NE, NE, NW, NW, SW, SW, SE, SE). A
            ' negative y offset means the row above.
            Dim ac1x As Integer() = {1, 0, 0, -1, -1, 0, 0, 1}
            Dim ac1y As Integer() = {0, -1, -1, 0, 0, 1, 1, 0}
            Dim af0x As Integer() = {1, 1, -1, -1, -1, -1, 1, 1}
            Dim af0y As Integer() = {-1, -1, -1, -1, 1, 1, 1, 1}

            ' epsilon is pi/4, the largest in-facet angle, and eac is the diagonal distance used
            ' when flow is pinned to a facet's diagonal edge.
            epsilon = Math.Atan(1)
            eac = dCellSize * Math.Sqrt(2)

            '       == elevation for (x,y)
            Dim e As Single
            ' The cell's own elevation, read with the same col + row * blockW indexing used for
            ' its neighbours.
            e = inData(x + y * blockW)

            Dim dMaxOutAf As Single

            If (e <> inNodata) Then

                Dim dMaxOutAc As Single
                Dim k0 As Integer

                ' dMaxOutAc starts at the smallest Single, so any facet with a lower corner
                ' replaces it; if no facet qualifies it stays negative and the cell gets 0.
                dMaxOutAc = Single.MinValue
                dMaxOutAf = 360#
                For k0 = 0 To 7 Step 1
                    ac0 = ac0x(k0)
                    af0 = ac0y(k0)

                    'For each facet
                    'calculate max downward slope
                    Dim e0_x As Integer
                    Dim e0_y As Integer
                    Dim e0_Data As Single
                    Dim e2_x As Integer
                    Dim e2_y As Integer
                    Dim e2_Data As Single

                    ' A facet is evaluated only if both of its neighbours lie inside the buffer;
                    ' in tiled mode the halo rows make this hold across tile seams.
                    e0_x = x + ac1x(k0)
                    e0_y = y + ac1y(k0)
                    e2_x = x + af0x(k0)
                    e2_y = y + af0y(k0)

                    If ((e0_x >= 0 And e0_x <= blockW - 1) And (e0_y >= 0 And e0_y <= blockH - 1) And (e2_x >= 0 And e2_x <= blockW - 1) And (e2_y >= 0 And e2_y <= blockH - 1)) Then

                        e0_Data = inData(x + ac1x(k0) + (y + ac1y(k0)) * blockW)
                        e2_Data = inData(x + af0x(k0) + (y + af0y(k0)) * blockW)

                        ' Facets that touch a nodata neighbour are ignored.
                        If (e0_Data <> inNodata) Then
                            If (e2_Data <> inNodata) Then

                                If ((e > e0_Data) And (e > e2_Data)) Then
                                    'Elevation vectors
                                    '(e0-e1, e1-e2, e2-e0) for triangular facets
                                    'Positive directions are of outflow
                                    Dim nS1, nS2, nAF As Single
                                    ' When both corners are lower, the plane through the three
                                    ' cells gives s1 along the cardinal edge and s2 across it,
                                    ' with direction r = atan(s2 / s1) and slope sqrt(s1^2 +
                                    ' s2^2). Example with cell size 10, e = 100, e0 = 90 and e2 =
                                    ' 85: s1 = 1, s2 = 0.5, r = 0.464 rad (26.6 degrees), and the
                                    ' slope is 1.118.
                                    Dim nr1 As Single

                                    nS1 = (e - e0_Data) / dCellSize
                                    If (nS1 = 0) Then
                                        nS1 = 0.00001
                                    End If
                                    nS2 = (e0_Data - e2_Data) / dCellSize
                                    nr1 = Math.Atan(nS2 / nS1)
                                    nAF = (nS1 ^ 2 + nS2 ^ 2) ^ 0.5
                                    If nS1 < 0 And nS2 < 0 Then
                                        nAF = -1 * nAF
                                    End If
                                    If nS1 < 0 And nS2 = 0 Then
                                        nAF = -1 * nAF
                                    End If
                                    If nS1 = 0 And nS2 < 0 Then
                                        nAF = -1 * nAF
                                    End If
                                    If nS1 = 0.001 And nS2 < 0 Then
                                        nAF = -1 * nAF
                                    End If
                                    ' If the plane's direction falls outside the facet, it is
                                    ' pinned to the nearer edge. An r below 0 becomes the cardinal
                                    ' direction with slope s1. An r above pi/4 becomes the
                                    ' diagonal, with the drop to e2 over the diagonal length.
                                    ' Example with e = 100, e0 = 99, e2 = 80 and cell size 10: s1
                                    ' = 0.1, s2 = 1.9, r is about 1.52 rad, so r becomes pi/4 and
                                    ' the slope is 20 / 14.14 = 1.414.
                                    If nr1 < 0 Or nr1 > epsilon Then
                                        If nr1 < 0 Then
                                            nr1 = 0
                                            nAF = nS1
                                        Else
                                            nr1 = epsilon
                                            nAF = (e - e2_Data) / eac
                                        End If
                                    End If

                                    ' Because the test uses >=, ties go to the later facet. The
                                    ' stored angle converts r to a counter-clockwise angle from
                                    ' east using the facet's af and ac. Example: facet 0 (af 1, ac
                                    ' 0) with r = 0.464 stores 0.464 rad.
                                    If nAF >= dMaxOutAc And nAF <> 0.00001 Then
                                        dMaxOutAc = nAF
                                        dMaxOutAf = af0 * nr1 + ac0 * (Math.PI / 2)
                                    End If
                                ElseIf (e > e0_Data) OrElse (e > e2_Data) Then
                                    'For triangular facets not downwardly sloping
                                    Dim nAF As Single
                                    Dim nr1 As Single

                                    ' When only one corner is lower, flow is taken along that edge
                                    ' alone. If e0 is lower, it goes along the cardinal edge with
                                    ' r = 0; otherwise it goes along the diagonal with r = pi/4
                                    ' and the drop over the diagonal length.
                                    If (e > e0_Data) Then
                                        nr1 = 0
                                        nAF = (e - e0_Data) / dCellSize
                                    Else
                                        nr1 = epsilon
                                        nAF = (e - e2_Data) / eac
                                    End If

                                    If nAF >= dMaxOutAc And nAF <> 0.00001 Then
                                        dMaxOutAc = nAF
                                        dMaxOutAf = af0 * nr1 + ac0 * (Math.PI / 2)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' When no facet had a lower corner, dMaxOutAc is still negative and the cell gets
                ' 0, which the accumulation passes treat as sending no flow.
                If dMaxOutAc <= 0 Then
                    dMaxOutAf = 0
                Else
                    ' Radians are converted to degrees and rounded to 0.1. Then 450 minus the
                    ' angle maps counter-clockwise-from-east to clockwise-from-north, and values
                    ' above 360 wrap down. East (0) becomes 90, north (90) becomes 360, west (180)
                    ' becomes 270 and south (270) becomes 180. The earlier 26.6 becomes 423.4 and
                    ' then 63.4. Because of the > 360 test, due north is stored as 360 and never
                    ' as 0.
                    dMaxOutAf = Math.Round(dMaxOutAf * (180 / Math.PI), 1)

                    dMaxOutAf = 360 - dMaxOutAf + 90
                    If dMaxOutAf > 360 Then
                        dMaxOutAf = dMaxOutAf - 360
                    End If
                End If

            Else
                dMaxOutAf = outNoData
            End If

            iDirection = dMaxOutAf

        Catch ex As Exception
            ' Any exception yields the output nodata value instead of propagating.
            iDirection = outNoData
        End Try

        Return iDirection
    End Function
#End Region

#Region "ETR_FlowAccDinf"
    ''' <summary>
    ''' Computes Dinf flow accumulation in outRaster from the Dinf angle raster inRaster. Each valid
    ''' cell starts at 1 and passes its total downstream, split between the two cells its angle lies
    ''' between. It returns the last write result, or False on failure or exception. As in
    ''' ETR_FlowDirDinf, the whole raster is used when the three buffers can be allocated, and row
    ''' tiles are used otherwise.
    ''' </summary>
    Public Function ETR_FlowAccDinf(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As DormeRia.frmRun) As Boolean
        ETR_FlowAccDinf = False
        Dim outdirectRaster As clsRaster = Nothing

        Try
            Dim i As Integer
            Dim lastReportedProg As Integer
            Dim currentCellProgress As Integer
            Dim reportingMultiplier As Integer = 1
            Dim result As Boolean

            If frmProg IsNot Nothing Then
                Call ETR_GetReportingSteps(100, i, reportingMultiplier)
                frmProg.initStep("Flow Accumulation (Dinf)", "Calculating...", 0, i, reportingMultiplier)
                frmProg.Show()
                Application.DoEvents()
            End If

            lastReportedProg = 0

            Dim blockW As Integer
            Dim blockH As Integer
            Dim cellSize As Double
            Dim inNodata As Double
            Dim outNodata As Double

            blockW = inRaster.sizeX
            blockH = inRaster.sizeY
            cellSize = inRaster.cellSize
            inNodata = inRaster.bandList.Item(0).noDataValue
            outNodata = outRaster.bandList.Item(0).noDataValue

            Dim fileData(0) As Single
            Dim resultData(0) As Single
            Dim noFlowData(0) As Integer
            If ETR_RedimSingle(fileData, blockW, blockH) = False Then GoTo dbExit
            If ETR_RedimSingle(resultData, blockW, blockH) = False Then GoTo dbExit
            If ETR_RedimInteger(noFlowData, blockW, blockH) = False Then GoTo dbExit

            If inRaster.readBlock(0, 0, blockW, blockH, fileData) = False Then
                ETR_FlowAccDinf = False
                Exit Function
            End If
            Dim lngPointCount As Long
            lngPointCount = 0

            Dim xx As Integer
            Dim yy As Integer
            Dim currentPos As Integer
            Dim currentValue As Single
            Dim newPoint As Integer
            Dim blockRow As Integer
            Dim blockCol As Integer
            Dim q As Integer

            ' First pass: for every valid cell, q counts the neighbours whose angle sends part of
            ' their flow into it. That count is stored in noFlowData and decremented as each donor
            ' is processed, so a cell is ready only once all of its inflow has arrived. Nodata
            ' cells get -1 so they are never picked up.
            For blockRow = 0 To blockH - 1
                If frmProg IsNot Nothing Then
                    currentCellProgress = lngPointCount * 100 \ blockH
                    If currentCellProgress - lastReportedProg >= reportingMultiplier Then
                        lastReportedProg = (currentCellProgress \ reportingMultiplier) * reportingMultiplier
                        frmProg.updateProgress("", (lastReportedProg).ToString + " % completed.", lastReportedProg)
                    End If
                End If

                For blockCol = 0 To blockW - 1
                    currentPos = blockCol + blockRow * blockW
                    currentValue = fileData(currentPos)
                    If currentValue <> inNodata Then

                        q = 0

                        For newPoint = 0 To 7
                            xx = blockCol + neighborDx(newPoint)
                            yy = blockRow + neighborDy(newPoint)
                            Dim new_Pos As Integer
                            Dim new_Value As Single
                            If (xx >= 0 And xx <= blockW - 1) And (yy >= 0 And yy <= blockH - 1) Then
                                new_Pos = xx + yy * blockW
                                new_Value = fileData(new_Pos)

                                ' Neighbours with an angle of 0 or less, or above 360, send no
                                ' flow and are not counted.
                                If (new_Value <= 0 Or (new_Value > 360)) Then
                                    Continue For
                                End If
                                ' The south neighbour (index 3) is tested as above 315 or below
                                ' 45, because its interval wraps through north.
                                If newPoint <> 3 Then
                                    If (new_Value > inflowAngleMin(newPoint) And new_Value < inflowAngleMax(newPoint)) Then
                                        q = q + 1
                                    End If
                                Else
                                    If new_Value > inflowAngleMin(newPoint) Then
                                        q = q + 1
                                    ElseIf new_Value < inflowAngleMax(newPoint) Then
                                        q = q + 1
                                    End If
                                End If
                            End If
                        Next
                        noFlowData(currentPos) = q
                        ' Each cell's own area counts as 1 unit before any inflow is added.
                        resultData(currentPos) = 1
                    Else
                        noFlowData(currentPos) = -1
                        resultData(currentPos) = outNodata
                    End If
                Next
                lngPointCount = lngPointCount + 1
            Next

            Dim q1 As Integer = 0
            lngPointCount = 0
            lastReportedProg = 0

            Dim tFlags As Integer

            ' Repeats full scans until one makes no update. ETR_CellDinfAcc returns early without
            ' marking a cell when the depth cap is hit, which leaves the cell's count at 0 so a
            ' later scan resumes from it. q1 counts the receiver updates made during the scan.
            Do
                q1 = 0
                lngPointCount = 0
                lastReportedProg = 0

            For blockRow = 0 To blockH - 1
                If frmProg IsNot Nothing Then
                    currentCellProgress = lngPointCount * 100 \ blockH
                    If currentCellProgress - lastReportedProg >= reportingMultiplier Then
                        lastReportedProg = (currentCellProgress \ reportingMultiplier) * reportingMultiplier
                        frmProg.updateProgress("", (lastReportedProg).ToString + " % completed.", lastReportedProg)
                    End If
                End If

                For blockCol = 0 To blockW - 1
                    currentPos = blockCol + blockRow * blockW
                    currentValue = fileData(currentPos)

                    If currentValue <> inNodata Then
                        tFlags = noFlowData(currentPos)
                        ' Only cells whose donors have all been processed (count 0) start a
                        ' downstream walk. Processed cells are set to -1 and skipped afterwards.
                        ' iTop and iBottom are 0 because the whole raster is in memory.
                        If tFlags = 0 Then result = ETR_CellDinfAcc(blockCol, blockRow, fileData, noFlowData, resultData, blockW, blockH, 0, 0, q1)
                    End If
                Next
                lngPointCount = lngPointCount + 1
            Next
            Loop While q1 > 0

            ' Write output raster
            result = outRaster.writeBlock(0, 0, blockW, blockH, resultData)
            GoTo dbNextBlock


dbExit:                ' To calculate Flow accumulation if ETR_RedimSingle failed for large rasters
            ' Replacing the arrays with one-element arrays releases the failed whole-raster
            ' buffers.
            fileData = New Single(0) {}
            resultData = New Single(0) {}
            noFlowData = New Integer(0) {}

            'we do this last loop in tiles

            Dim temp As String = LogWriter.GetTempFolder()
            ' Donor counts must survive between tiles and between repeated sweeps, so they are
            ' kept in a temporary single-band Int32 raster shaped like inRaster, with
            ' Integer.MinValue as its nodata value.
            Dim temp2 As String = ETR_GetTempRasterName("chunkySAAcc", "")
            Dim tempRasterPath As String = temp & "\" & temp2
            outdirectRaster = New clsRaster()
            Dim outdirectDataType As DataType = DataType.GDT_Int32
            Dim outdirectNoDataValue As Single = Integer.MinValue

            result = outdirectRaster.createFromRaster(tempRasterPath, inRaster, 1, outdirectNoDataValue, outdirectDataType)

            ' Tile sizing and halo rows follow the same scheme as ETR_FlowDirDinf: about 4,194,304
            ' cells per tile, one extra row above except on the first tile, and one extra row
            ' below except on the last.
            Dim optBufferSize As Integer = 4194304 \ blockW
            Dim numBlocks As Integer = blockH \ optBufferSize

            Dim curY As Integer
            Dim actualH As Integer
            Dim resizeH As Integer
            Dim offset1 As Integer
            Dim k As Integer
            Dim k1 As Integer
            Dim bufferStartRow As Integer
            Dim bufferEndRow As Integer
            Dim currentPointCount As Long

            currentPointCount = 0


            ' First tiled pass: computes the initial donor counts and the starting value of 1 per
            ' cell, one tile at a time.
            For i = 0 To numBlocks
                If frmProg IsNot Nothing Then
                    If numBlocks = 0 Then
                        currentCellProgress = 50  'if rows are less than ten takes first option
                    Else
                        currentCellProgress = currentPointCount * 100 \ numBlocks
                    End If
                    If currentCellProgress - lastReportedProg >= reportingMultiplier Then
                        lastReportedProg = (currentCellProgress \ reportingMultiplier) * reportingMultiplier
                        frmProg.updateProgress("", (lastReportedProg).ToString + " % completed.", lastReportedProg)
                    End If
                End If

                curY = i * optBufferSize
                actualH = optBufferSize

                If curY = 0 Then
                    offset1 = 0
                Else
                    offset1 = 1
                End If
                If (curY + actualH) >= blockH Then
                    actualH = blockH - curY
                    resizeH = 0
                Else
                    resizeH = 1
                End If
                bufferStartRow = curY - offset1
                bufferEndRow = actualH + offset1 + resizeH
                ReDim fileData(blockW * bufferEndRow - 1) 'in tile size
                ReDim resultData(blockW * bufferEndRow - 1)
                ReDim noFlowData(blockW * bufferEndRow - 1)
                ' The current output and count rasters are read as well, so the halo rows, which
                ' this pass does not recompute, are written back unchanged.
                result = inRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, fileData)
                result = outRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, resultData)
                result = outdirectRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, noFlowData)
                If result = False Then
                    ETR_FlowAccDinf = False
                    Exit Function
                End If

                ' Only the tile's own rows are recomputed. The halo rows are present so that
                ' neighbours across the seam are counted with their real angles, which matches the
                ' whole-raster pass.
                For k = offset1 To offset1 + actualH - 1
                    For k1 = 0 To blockW - 1
                        currentPos = k1 + k * blockW
                        currentValue = fileData(currentPos)
                        If currentValue <> inNodata Then
                            q = 0
                            For newPoint = 0 To 7
                                xx = k1 + neighborDx(newPoint)
                                yy = k + neighborDy(newPoint)
                                Dim new_Value As Single
                                ' Neighbour rows are bounded by the buffer height; on the first
                                ' and last tiles this bound coincides with the raster's top and
                                ' bottom edges.
                                If (xx >= 0 And xx <= blockW - 1) And (yy >= 0 And yy <= bufferEndRow - 1) Then
                                    new_Value = fileData(xx + yy * blockW)

                                    If (new_Value <= 0 Or (new_Value > 360)) Then
                                        Continue For
                                    End If
                                    If newPoint <> 3 Then
                                        If (new_Value > inflowAngleMin(newPoint) And new_Value < inflowAngleMax(newPoint)) Then
                                            q = q + 1
                                        End If
                                    Else
                                        If new_Value > inflowAngleMin(newPoint) Then
                                            q = q + 1
                                        ElseIf new_Value < inflowAngleMax(newPoint) Then
                                            q = q + 1
                                        End If
                                    End If
                                End If
                            Next
                            noFlowData(currentPos) = q
                            resultData(currentPos) = 1
                        Else
                            resultData(currentPos) = outNodata
                        End If
                    Next
                Next

                ' Write output raster
                If outRaster.writeBlock(0, bufferStartRow, blockW, bufferEndRow, resultData) = False Then
                    ETR_FlowAccDinf = False
                    Exit Function
                End If
                ' Counts are saved so that the next tile and the later sweeps see them.
                result = outdirectRaster.writeBlock(0, bufferStartRow, blockW, bufferEndRow, noFlowData)
                If result = False Then
                    ETR_FlowAccDinf = False
                    Exit Function
                End If

                currentPointCount = currentPointCount + 1
            Next

            'loop until no cell is left unresolved
            Dim resizeValue As Integer = 0
            Dim lastNumBlocks As Integer

            ' Each sweep visits every tile, and updates can cross seams. A receiver in a halo row
            ' is credited and decremented in this tile's buffer and written back with it, but the
            ' walk does not continue there. The tile that owns the row picks it up later in the
            ' same sweep if that tile comes next, or in the next sweep otherwise.
            Do
                q1 = 0
                resizeValue = resizeValue + 1
                currentPointCount = 0
                lastReportedProg = 0

                For i = 0 To numBlocks

                    If frmProg IsNot Nothing Then
                        If numBlocks = 0 Then
                            currentCellProgress = 50  'if rows are less than ten takes first option
                        Else
                            currentCellProgress = currentPointCount * 100 \ numBlocks
                        End If
                        If currentCellProgress - lastReportedProg >= reportingMultiplier Then
                            lastReportedProg = (currentCellProgress \ reportingMultiplier) * reportingMultiplier
                            frmProg.updateProgress("Flow Accumulation Loop " + resizeValue.ToString(), (lastReportedProg).ToString + " % completed.", lastReportedProg)
                        End If
                    End If

                    k = i * optBufferSize
                    lastNumBlocks = optBufferSize

                    If k = 0 Then
                        offset1 = 0
                    Else
                        offset1 = 1
                    End If
                    If (k + lastNumBlocks) >= blockH Then
                        lastNumBlocks = blockH - k
                        resizeH = 0
                    Else
                        resizeH = 1
                    End If

                    bufferStartRow = k - offset1
                    bufferEndRow = lastNumBlocks + offset1 + resizeH
                    ReDim fileData(blockW * bufferEndRow - 1) 'in tile size
                    ReDim resultData(blockW * bufferEndRow - 1)
                    ReDim noFlowData(blockW * bufferEndRow - 1)
                    result = inRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, fileData)
                    result = outRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, resultData)
                    result = outdirectRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, noFlowData)
                    If result = False Then
                        ETR_FlowAccDinf = False
                        Exit Function
                    End If

                    For k1 = offset1 To offset1 + lastNumBlocks - 1
                        For q = 0 To blockW - 1
                            currentPos = q + k1 * blockW
                            currentValue = fileData(currentPos)
                            If currentValue <> inNodata Then
                                tFlags = noFlowData(currentPos)
                                If tFlags = 0 Then
                                    ' offset1 and resizeH are passed as iTop and iBottom, so
                                    ' ETR_CellDinfAcc recurses only into rows this tile owns while
                                    ' still crediting receivers in halo rows; bufferEndRow is its
                                    ' row bound.
                                    result = ETR_CellDinfAcc(q, k1, fileData, noFlowData, resultData, blockW, bufferEndRow, offset1, resizeH, q1)
                                End If
                            Else
                                ' Nodata cells are set to the output nodata value on every sweep.
                                resultData(currentPos) = outNodata
                            End If
                        Next
                    Next

                    ' Write output raster
                    result = outRaster.writeBlock(0, bufferStartRow, blockW, bufferEndRow, resultData)
                    If result = False Then
                        ETR_FlowAccDinf = False
                        Exit Function
                    End If
                    result = outdirectRaster.writeBlock(0, bufferStartRow, blockW, bufferEndRow, noFlowData)
                    If result = False Then
                        ETR_FlowAccDinf = False
                        Exit Function
                    End If

                    currentPointCount = currentPointCount + 1
                Next

            Loop While q1 > 0

            ' The count raster is closed and deleted here on success, and in Finally otherwise.
            If outdirectRaster IsNot Nothing Then
                Dim tmpBool As Boolean
                tmpBool = outdirectRaster.ComputeStatsAndClose()
                Call outdirectRaster.deleteRaster() 'delete tmp file
                ' Clearing the reference keeps Finally from closing and deleting the temporary
                ' raster a second time.
                outdirectRaster = Nothing
            End If


dbNextBlock:
            ' Both paths end here and return the last read or write outcome.
            ETR_FlowAccDinf = result

        Catch ex As Exception
            Call ETR_WriteLogEntry(ex.Message + ETR_VersionString(), "ETR_FlowAccDinf", False)
            ETR_FlowAccDinf = False
        Finally
            ' Handles an early Exit Function or an exception, where the temporary count raster is
            ' still open.
            If outdirectRaster IsNot Nothing Then
                Call outdirectRaster.ComputeStatsAndClose()
                Call outdirectRaster.deleteRaster()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Processes one ready cell. It marks the cell -1 in tempGrid, splits the cell's accumulated
    ''' value between the two receivers its angle lies between, decrements each receiver's donor
    ''' count, and recurses into any receiver whose count reaches 0. All three grids are row-major
    ''' buffers of blockW by blockH. Receivers on rows below iTop or above blockH - 1 - iBottom are
    ''' credited but not entered. updateCount grows by one for each credited receiver. The method
    ''' returns False at the depth cap or on an exception, and otherwise returns the last recursive
    ''' call's result, which is False if no recursive call was made.
    ''' </summary>
    Public Function ETR_CellDinfAcc(ByVal col As Integer, ByVal row As Integer, ByRef inGrid() As Single, ByRef tempGrid() As Integer, ByRef resultGrid() As Single, ByVal blockW As Integer, ByVal blockH As Integer, ByVal iTop As Integer, ByVal iBottom As Integer, ByRef updateCount As Integer) As Boolean
        Try

            Dim ang As Single = Nothing
            Dim fac As Single = Nothing
            Dim opos As Integer
            Dim ia As Integer = Nothing
            Dim ib As Integer = Nothing
            Dim ic As Integer = Nothing
            Dim id As Integer = Nothing

            Dim di As Single
            Dim dj As Single
            Dim result As Boolean

            ' LogWriter.LastStatus serves as a shared recursion-depth counter: it is raised on
            ' entry and lowered before the normal return. Once it exceeds DefaultDelay, the call
            ' returns without marking the cell, so the cell's count stays 0 and the next outer
            ' scan restarts from it.
            If LogWriter.LastStatus <= LogWriter.DefaultDelay Then
                LogWriter.LastStatus = LogWriter.LastStatus + 1
                opos = blockW * row + col
                ' The cell is marked -1 before any flow moves, so no later scan processes it
                ' again.
                tempGrid(opos) = -1

                ' dj is the cell's Dinf angle, and di is its accumulated value, which is final
                ' because all of its donors have already been processed.
                dj = inGrid(opos)
                di = resultGrid(opos)

                ' Each 45-degree sector names two receivers: (ia, ib) gets fac, the share toward
                ' the sector's lower bound, and (ic, id) gets ang, the share toward the upper
                ' bound. The two shares add up to 1. Example: 63.4 lies in the 45 to 90 sector, so
                ' the NE cell gets (90 - 63.4) / 45 = 0.591 and the east cell gets 0.409. Angles
                ' of 0 or less and above 360 match no sector, so both shares stay 0.
                If dj > 0 And dj < 45 Then
                    fac = (45 - dj) / 45
                    ia = col
                    ib = row - 1
                    ang = dj / 45
                    ic = col + 1
                    id = row - 1
                ElseIf dj >= 45 And dj < 90 Then
                    fac = (90 - dj) / 45
                    ia = col + 1
                    ib = row - 1
                    ang = (dj - 45) / 45
                    ic = col + 1
                    id = row
                ElseIf dj >= 90 And dj < 135 Then
                    fac = (135 - dj) / 45
                    ia = col + 1
                    ib = row
                    ang = (dj - 90) / 45
                    ic = col + 1
                    id = row + 1
                ElseIf dj >= 135 And dj < 180 Then
                    fac = (180 - dj) / 45
                    ia = col + 1
                    ib = row + 1
                    ang = (dj - 135) / 45
                    ic = col
                    id = row + 1
                ElseIf dj >= 180 And dj < 225 Then
                    fac = (225 - dj) / 45
                    ia = col
                    ib = row + 1
                    ang = (dj - 180) / 45
                    ic = col - 1
                    id = row + 1
                ElseIf dj >= 225 And dj < 270 Then
                    fac = (270 - dj) / 45
                    ia = col - 1
                    ib = row + 1
                    ang = (dj - 225) / 45
                    ic = col - 1
                    id = row
                ElseIf dj >= 270 And dj < 315 Then
                    fac = (315 - dj) / 45
                    ia = col - 1
                    ib = row
                    ang = (dj - 270) / 45
                    ic = col - 1
                    id = row - 1
                ElseIf dj >= 315 And dj <= 360 Then
                    fac = (360 - dj) / 45
                    ia = col - 1
                    ib = row - 1
                    ang = (dj - 315) / 45
                    ic = col
                    id = row - 1
                End If

                ' A zero share is skipped entirely, so an angle on a sector bound touches only one
                ' receiver. This matches the donor count, which excludes bound angles.
                If fac > 0 Then
                    ' Receivers outside the buffer are not credited, so flow that leaves the
                    ' raster edge is not kept anywhere.
                    If (ia >= 0 And ia <= blockW - 1) And (ib >= 0 And ib <= blockH - 1) Then
                        Dim nCol As Integer
                        nCol = ia + ib * blockW
                        resultGrid(nCol) = resultGrid(nCol) + fac * di
                        tempGrid(nCol) = tempGrid(nCol) - 1
                        updateCount = updateCount + 1

                        ' When its last donor has been processed, the receiver is walked
                        ' immediately, depth first, if its row lies inside the tile's own rows;
                        ' otherwise it stays at 0 for a later scan or for the tile that owns it.
                        If tempGrid(nCol) = 0 Then
                            If ib >= iTop And ib <= blockH - 1 - iBottom Then
                                result = ETR_CellDinfAcc(ia, ib, inGrid, tempGrid, resultGrid, blockW, blockH, iTop, iBottom, updateCount)
                            End If
                        End If

                    End If
                End If

                If ang > 0 Then

                    If (ic >= 0 And ic <= blockW - 1) And (id >= 0 And id <= blockH - 1) Then
                        Dim nCol As Integer
                        nCol = ic + id * blockW
                        resultGrid(nCol) = resultGrid(nCol) + ang * di
                        tempGrid(nCol) = tempGrid(nCol) - 1
                        updateCount = updateCount + 1
                        If tempGrid(nCol) = 0 Then
                            If id >= iTop And id <= blockH - 1 - iBottom Then
                                result = ETR_CellDinfAcc(ic, id, inGrid, tempGrid, resultGrid, blockW, blockH, iTop, iBottom, updateCount)
                            End If
                        End If
                    End If
                End If
                ' Restoring the counter keeps the depth seen by sibling calls at this level
                ' unchanged.
                LogWriter.LastStatus = LogWriter.LastStatus - 1
            Else
                Return False
            End If
            Return result
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "ETR_FlowAccDinfM"
    ''' <summary>
    ''' Dinf flow accumulation in which a cell whose accumulated value has reached threshHold sends
    ''' its whole total along its D8 direction from dir8Raster instead of splitting it. It always
    ''' works in row tiles, using the same tile sizing, halo rows, temporary Int32 count raster and
    ''' repeat-until-no-update sweeps as the tiled path of ETR_FlowAccDinf. Both direction rasters
    ''' are read with the same block coordinates, so they must have the same dimensions. The method
    ''' returns the last write result, or False on failure or exception.
    ''' </summary>
    Public Function ETR_FlowAccDinfM(ByRef dirInfRaster As clsRaster, ByRef outRaster As clsRaster, ByVal threshHold As Double, ByRef dir8Raster As clsRaster, ByRef frmProg As DormeRia.frmRun) As Boolean
        ETR_FlowAccDinfM = False
        Dim outdirectRaster As clsRaster = Nothing


        Try
            Dim i As Integer
            Dim lastReportedProg As Integer
            Dim currentCellProgress As Integer
            Dim reportingMultiplier As Integer = 1
            Dim result As Boolean

            If frmProg IsNot Nothing Then
                Call ETR_GetReportingSteps(100, i, reportingMultiplier)
                frmProg.initStep("Flow Accumulation (Dinf)", "Calculating...", 0, i, reportingMultiplier)
                frmProg.Show()
                Application.DoEvents()
            End If

            Dim blockW As Integer
            Dim blockH As Integer
            Dim cellSize As Double
            Dim inNodata As Double
            Dim outNodata As Double

            blockW = dirInfRaster.sizeX
            blockH = dirInfRaster.sizeY
            cellSize = dirInfRaster.cellSize
            inNodata = dirInfRaster.bandList.Item(0).noDataValue
            outNodata = outRaster.bandList.Item(0).noDataValue

            Dim dirInfData As Single()
            Dim dir8Data As Single()
            Dim accData As Single()
            Dim noFlowData As Integer()

            Dim currentPos As Integer
            Dim currentValue As Single
            Dim newPoint As Integer
            Dim xx As Integer
            Dim yy As Integer
            Dim q As Integer
            Dim newPosData As Single
            Dim lngPointCount As Long
            Dim col As Integer
            Dim row As Integer

            ' Flow accumulation is calculated in tiles
            dirInfData = New Single(0) {}
            dir8Data = New Single(0) {}
            accData = New Single(0) {}
            noFlowData = New Integer(0) {}

            Dim temp As String = LogWriter.GetTempFolder()
            Dim temp2 As String = ETR_GetTempRasterName("chunkySAAcc", "")
            Dim tempRasterPath As String = temp & "\" & temp2
            outdirectRaster = New clsRaster()
            Dim outdirectDataType As DataType = DataType.GDT_Int32
            Dim outdirectNoDataValue As Single = Integer.MinValue
            ' The count raster copies dirInfRaster's size and holds, per cell, the number of
            ' donors not yet processed; processed cells and nodata cells hold -1.
            result = outdirectRaster.createFromRaster(tempRasterPath, dirInfRaster, 1, outdirectNoDataValue, outdirectDataType)

            Dim optBufferSize As Integer = 4194304 \ blockW
            Dim numBlocks As Integer = blockH \ optBufferSize
            Dim k As Integer
            Dim k1 As Integer
            Dim lastNumberOfBlocks As Integer
            Dim offset1 As Integer
            Dim offset2 As Integer
            Dim bufferStartRow As Integer
            Dim bufferEndRow As Integer

            lngPointCount = 0
            ' First pass: sets the initial donor counts from the Dinf angles and an initial
            ' accumulation of 1 per cell, for each tile's own rows.
            For i = 0 To numBlocks

                If frmProg IsNot Nothing Then
                    If numBlocks = 0 Then
                        currentCellProgress = 50
                    Else
                        currentCellProgress = lngPointCount * 100 \ numBlocks
                    End If
                    If currentCellProgress - lastReportedProg >= reportingMultiplier Then
                        lastReportedProg = (currentCellProgress \ reportingMultiplier) * reportingMultiplier
                        frmProg.updateProgress("", (lastReportedProg).ToString + " % completed.", lastReportedProg)
                    End If
                End If

                k = i * optBufferSize
                lastNumberOfBlocks = optBufferSize

                If k = 0 Then
                    offset1 = 0
                Else
                    offset1 = 1
                End If
                If (k + lastNumberOfBlocks) >= blockH Then
                    lastNumberOfBlocks = blockH - k
                    offset2 = 0
                Else
                    offset2 = 1
                End If

                bufferStartRow = k - offset1
                bufferEndRow = lastNumberOfBlocks + offset1 + offset2

                ReDim dirInfData(blockW * bufferEndRow - 1)
                ReDim dir8Data(blockW * bufferEndRow - 1)
                ReDim accData(blockW * bufferEndRow - 1)
                ReDim noFlowData(blockW * bufferEndRow - 1)
                result = dirInfRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, dirInfData)
                result = dir8Raster.readBlock(0, bufferStartRow, blockW, bufferEndRow, dir8Data)
                result = outRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, accData)
                result = outdirectRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, noFlowData)
                If result = False Then
                    ETR_FlowAccDinfM = False
                    Exit Function
                End If

                For row = offset1 To offset1 + lastNumberOfBlocks - 1
                    For col = 0 To blockW - 1
                        currentPos = col + row * blockW
                        currentValue = dirInfData(currentPos)
                        If currentValue <> inNodata Then
                            q = 0
                            For newPoint = 0 To 7
                                xx = col + neighborDx(newPoint)
                                yy = row + neighborDy(newPoint)
                                If (xx >= 0 And xx <= blockW - 1) And (yy >= 0 And yy <= bufferEndRow - 1) Then
                                    newPosData = dirInfData(xx + yy * blockW)
                                    If (newPosData <= 0 Or (newPosData > 360)) Then
                                        Continue For
                                    End If
                                    If newPoint <> 3 Then
                                        If (newPosData > inflowAngleMin(newPoint) And newPosData < inflowAngleMax(newPoint)) Then
                                            q = q + 1
                                        End If
                                    Else
                                        ' The south neighbour's interval wraps through north. An
                                        ' angle at or below 315 counts only when it is below 45,
                                        ' and an angle above 315 always counts, which is the same
                                        ' test as in ETR_FlowAccDinf.
                                        If newPosData <= inflowAngleMin(newPoint) Then
                                            If (newPosData < inflowAngleMax(newPoint)) Then
                                                q = q + 1
                                            End If

                                        Else
                                            q = q + 1
                                        End If
                                    End If
                                End If
                            Next

                            noFlowData(currentPos) = q
                            accData(currentPos) = 1
                        Else
                            noFlowData(currentPos) = -1
                            accData(currentPos) = outNodata
                        End If
                    Next
                Next

                ' Write output raster
                result = outRaster.writeBlock(0, bufferStartRow, blockW, bufferEndRow, accData)
                If result = False Then
                    ETR_FlowAccDinfM = False
                    Exit Function
                End If
                result = outdirectRaster.writeBlock(0, bufferStartRow, blockW, bufferEndRow, noFlowData)
                If result = False Then
                    ETR_FlowAccDinfM = False
                    Exit Function
                End If

                lngPointCount = lngPointCount + 1
            Next

            'loop until no source is left unresolved
            Dim numSourcesUnresolved As Integer = 0
            Dim attr As Integer
            Dim resizeValue As Integer = 0
            Dim reSizeH As Integer
            Dim resizePos As Integer


            ' Sweeps every tile until a full sweep decrements no count. Updates that cross seams
            ' travel through the halo rows written back with each tile, as in ETR_FlowAccDinf.
            Do
                numSourcesUnresolved = 0

                resizeValue = resizeValue + 1
                lngPointCount = 0
                lastReportedProg = 0

                For i = 0 To numBlocks
                    If frmProg IsNot Nothing Then
                        If numBlocks = 0 Then
                            currentCellProgress = 50  'if rows are less than ten takes first option
                        Else
                            currentCellProgress = lngPointCount * 100 \ numBlocks
                        End If
                        If currentCellProgress - lastReportedProg >= reportingMultiplier Then
                            lastReportedProg = (currentCellProgress \ reportingMultiplier) * reportingMultiplier
                            frmProg.updateProgress("Flow Accumulation Loop " + resizeValue.ToString(), (lastReportedProg).ToString + " % completed.", lastReportedProg)
                        End If
                    End If

                    resizePos = i * optBufferSize
                    reSizeH = optBufferSize

                    If resizePos = 0 Then
                        offset1 = 0
                    Else
                        offset1 = 1
                    End If
                    If (resizePos + reSizeH) >= blockH Then
                        reSizeH = blockH - resizePos
                        offset2 = 0
                    Else
                        offset2 = 1
                    End If

                    bufferStartRow = resizePos - offset1
                    bufferEndRow = reSizeH + offset1 + offset2
                    ReDim dirInfData(blockW * bufferEndRow - 1) 'in tile size
                    ReDim dir8Data(blockW * bufferEndRow - 1)
                    ReDim accData(blockW * bufferEndRow - 1)
                    ReDim noFlowData(blockW * bufferEndRow - 1)
                    result = dirInfRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, dirInfData)
                    result = dir8Raster.readBlock(0, bufferStartRow, blockW, bufferEndRow, dir8Data)
                    result = outRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, accData)
                    result = outdirectRaster.readBlock(0, bufferStartRow, blockW, bufferEndRow, noFlowData)
                    If result = False Then
                        ETR_FlowAccDinfM = False
                        Exit Function
                    End If

                    For k1 = offset1 To offset1 + reSizeH - 1
                        For col = 0 To blockW - 1
                            currentPos = col + k1 * blockW
                            currentValue = dirInfData(currentPos)
                            If currentValue <> inNodata Then
                                attr = noFlowData(currentPos)
                                If attr = 0 Then
                                    ' offset1 and offset2 limit recursion to the tile's own rows,
                                    ' and numSourcesUnresolved counts the receiver decrements made
                                    ' during this sweep.
                                    result = ETR_CellDinfAccM(col, k1, dirInfData, dir8Data, noFlowData, accData, threshHold, blockW, bufferEndRow, offset1, offset2, numSourcesUnresolved)
                                End If
                            Else
                                accData(currentPos) = outNodata
                            End If
                        Next
                    Next

                    ' Write output raster
                    result = outRaster.writeBlock(0, bufferStartRow, blockW, bufferEndRow, accData)
                    If result = False Then
                        ETR_FlowAccDinfM = False
                        Exit Function
                    End If
                    result = outdirectRaster.writeBlock(0, bufferStartRow, blockW, bufferEndRow, noFlowData)
                    If result = False Then
                        ETR_FlowAccDinfM = False
                        Exit Function
                    End If

                    lngPointCount = lngPointCount + 1
                Next

            Loop While numSourcesUnresolved > 0

            If outdirectRaster IsNot Nothing Then
                Dim tmpBool As Boolean
                tmpBool = outdirectRaster.ComputeStatsAndClose()
                tmpBool = outdirectRaster.deleteRaster() 'delete tmp file
                ' Clearing the reference after deletion keeps Finally from repeating the cleanup.
                outdirectRaster = Nothing
            End If

            ' Returning inside Try still runs Finally, which finds outdirectRaster already
            ' cleared.
            Return result
        Catch ex As Exception
            Call ETR_WriteLogEntry(ex.Message + ETR_VersionString(), "ETR_FlowAccDinfM", False)
            ETR_FlowAccDinfM = False
        Finally
            If outdirectRaster IsNot Nothing Then
                Call outdirectRaster.ComputeStatsAndClose()
                Call outdirectRaster.deleteRaster()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Processes one ready cell like ETR_CellDinfAcc, with one difference: if the cell's
    ''' accumulated value di is at least threshHold, di goes entirely to the D8 receiver named by
    ''' dir8Grid, and the Dinf receivers only have their donor counts decremented. Below the
    ''' threshold the Dinf split is identical. The depth cap through LogWriter.LastStatus, the iTop
    ''' and iBottom recursion bounds, updateCount and the return value all behave as in
    ''' ETR_CellDinfAcc.
    ''' </summary>
    Public Function ETR_CellDinfAccM(ByVal col As Integer, ByVal row As Integer, ByRef dirInfGrid() As Single, ByRef dir8Grid() As Single, ByRef tempGrid() As Integer, ByRef resultGrid() As Single, ByVal threshHold As Double, ByVal blockW As Integer, ByVal blockH As Integer, ByVal iTop As Integer, ByVal iBottom As Integer, ByRef updateCount As Integer) As Boolean
        Dim n As Integer
        Dim ang As Single = Nothing
        Dim fac As Single = Nothing
        Dim opos As Integer
        Dim ia As Integer = Nothing
        Dim ib As Integer = Nothing
        Dim ic As Integer = Nothing
        Dim id As Integer = Nothing

        Dim di As Single
        Dim result As Boolean

        Dim dirAngle As Single
        Dim fdir As Single
        ' tscale is ln 2, so ln(code) / tscale recovers n from a D8 code of 2^n.
        Dim tscale As Double = Math.Log(2)
        Dim colN As Integer
        Dim rowN As Integer
        Dim cpos As Integer

        Try
            If LogWriter.LastStatus <= LogWriter.DefaultDelay Then
                LogWriter.LastStatus = LogWriter.LastStatus + 1
                opos = blockW * row + col

                ' The cell is marked processed before any flow moves, so no later sweep starts
                ' from it again.
                tempGrid(opos) = -1
                dirAngle = dirInfGrid(opos)
                di = resultGrid(opos)

                ' di is final here because every donor has already passed on its flow, so the test
                ' compares the cell's complete accumulation. Example: with threshHold 100, a total
                ' of 99.5 is split by Dinf, and a total of 250 goes whole to the D8 cell.
                If di < threshHold Then
                    ' Uses the same sectors and shares as ETR_CellDinfAcc.
                    If dirAngle > 0 And dirAngle < 45 Then
                        fac = (45 - dirAngle) / 45
                        ia = col
                        ib = row - 1
                        ang = dirAngle / 45
                        ic = col + 1
                        id = row - 1
                    ElseIf dirAngle >= 45 And dirAngle < 90 Then
                        fac = (90 - dirAngle) / 45
                        ia = col + 1
                        ib = row - 1
                        ang = (dirAngle - 45) / 45
                        ic = col + 1
                        id = row
                    ElseIf dirAngle >= 90 And dirAngle < 135 Then
                        fac = (135 - dirAngle) / 45
                        ia = col + 1
                        ib = row
                        ang = (dirAngle - 90) / 45
                        ic = col + 1
                        id = row + 1
                    ElseIf dirAngle >= 135 And dirAngle < 180 Then
                        fac = (180 - dirAngle) / 45
                        ia = col + 1
                        ib = row + 1
                        ang = (dirAngle - 135) / 45
                        ic = col
                        id = row + 1
                    ElseIf dirAngle >= 180 And dirAngle < 225 Then
                        fac = (225 - dirAngle) / 45
                        ia = col
                        ib = row + 1
                        ang = (dirAngle - 180) / 45
                        ic = col - 1
                        id = row + 1
                    ElseIf dirAngle >= 225 And dirAngle < 270 Then
                        fac = (270 - dirAngle) / 45
                        ia = col - 1
                        ib = row + 1
                        ang = (dirAngle - 225) / 45
                        ic = col - 1
                        id = row
                    ElseIf dirAngle >= 270 And dirAngle < 315 Then
                        fac = (315 - dirAngle) / 45
                        ia = col - 1
                        ib = row
                        ang = (dirAngle - 270) / 45
                        ic = col - 1
                        id = row - 1
                    ElseIf dirAngle >= 315 And dirAngle <= 360 Then
                        fac = (360 - dirAngle) / 45
                        ia = col - 1
                        ib = row - 1
                        ang = (dirAngle - 315) / 45
                        ic = col
                        id = row - 1
                    End If

                    If fac > 0 Then
                        If (ia >= 0 And ia <= blockW - 1) And (ib >= 0 And ib <= blockH - 1) Then
                            Dim curPos As Integer
                            curPos = ia + ib * blockW
                            resultGrid(curPos) = resultGrid(curPos) + fac * di
                            tempGrid(curPos) = tempGrid(curPos) - 1
                            updateCount = updateCount + 1
                            If tempGrid(curPos) = 0 Then
                                If ib >= iTop And ib <= blockH - 1 - iBottom Then
                                    result = ETR_CellDinfAccM(ia, ib, dirInfGrid, dir8Grid, tempGrid, resultGrid, threshHold, blockW, blockH, iTop, iBottom, updateCount)
                                End If
                            End If
                        End If
                    End If

                    If ang > 0 Then
                        If (ic >= 0 And ic <= blockW - 1) And (id >= 0 And id <= blockH - 1) Then
                            Dim curPos As Integer
                            curPos = ic + id * blockW
                            resultGrid(curPos) = resultGrid(curPos) + ang * di
                            tempGrid(curPos) = tempGrid(curPos) - 1
                            updateCount = updateCount + 1
                            If tempGrid(curPos) = 0 Then
                                If id >= iTop And id <= blockH - 1 - iBottom Then
                                    result = ETR_CellDinfAccM(ic, id, dirInfGrid, dir8Grid, tempGrid, resultGrid, threshHold, blockW, blockH, iTop, iBottom, updateCount)
                                End If
                            End If
                        End If
                    End If
                Else
                    ' The shares are still computed above the threshold, but only to find which
                    ' Dinf receivers need their counts decremented.
                    If dirAngle > 0 And dirAngle < 45 Then
                        fac = (45 - dirAngle) / 45
                        ia = col
                        ib = row - 1
                        ang = dirAngle / 45
                        ic = col + 1
                        id = row - 1
                    ElseIf dirAngle >= 45 And dirAngle < 90 Then
                        fac = (90 - dirAngle) / 45
                        ia = col + 1
                        ib = row - 1
                        ang = (dirAngle - 45) / 45
                        ic = col + 1
                        id = row
                    ElseIf dirAngle >= 90 And dirAngle < 135 Then
                        fac = (135 - dirAngle) / 45
                        ia = col + 1
                        ib = row
                        ang = (dirAngle - 90) / 45
                        ic = col + 1
                        id = row + 1
                    ElseIf dirAngle >= 135 And dirAngle < 180 Then
                        fac = (180 - dirAngle) / 45
                        ia = col + 1
                        ib = row + 1
                        ang = (dirAngle - 135) / 45
                        ic = col
                        id = row + 1
                    ElseIf dirAngle >= 180 And dirAngle < 225 Then
                        fac = (225 - dirAngle) / 45
                        ia = col
                        ib = row + 1
                        ang = (dirAngle - 180) / 45
                        ic = col - 1
                        id = row + 1
                    ElseIf dirAngle >= 225 And dirAngle < 270 Then
                        fac = (270 - dirAngle) / 45
                        ia = col - 1
                        ib = row + 1
                        ang = (dirAngle - 225) / 45
                        ic = col - 1
                        id = row
                    ElseIf dirAngle >= 270 And dirAngle < 315 Then
                        fac = (315 - dirAngle) / 45
                        ia = col - 1
                        ib = row
                        ang = (dirAngle - 270) / 45
                        ic = col - 1
                        id = row - 1
                    ElseIf dirAngle >= 315 And dirAngle <= 360 Then
                        fac = (360 - dirAngle) / 45
                        ia = col - 1
                        ib = row - 1
                        ang = (dirAngle - 315) / 45
                        ic = col
                        id = row - 1
                    End If

                    ' above the threshold the whole flow follows the D8 direction
                    fdir = CInt(dir8Grid(opos))

                    ' D8 codes of 0 or less send no flow. Otherwise n = CInt(log2 code) indexes
                    ' d8Dx and d8Dy. Example: code 8 gives ln 8 / ln 2 = 3 and offset (-1, 1), the
                    ' cell below and to the left. Only the D8 receiver's accumulation changes
                    ' here.
                    If fdir > 0 Then
                        n = CInt(Math.Log(fdir) / tscale)
                        colN = col + d8Dx(n)
                        rowN = row + d8Dy(n)

                        If (colN >= 0 And colN <= blockW - 1) And (rowN >= 0 And rowN <= blockH - 1) Then
                            cpos = colN + rowN * blockW
                            resultGrid(cpos) = resultGrid(cpos) + di
                        End If
                    End If

                    ' Above the threshold these Dinf receivers get no flow but are still
                    ' decremented, because their donor counts were built from Dinf directions and
                    ' include this cell. Without the decrement they would never reach 0. These
                    ' decrements also add to updateCount.
                    If fac > 0 Then
                        If (ia >= 0 And ia <= blockW - 1) And (ib >= 0 And ib <= blockH - 1) Then
                            Dim curPos As Integer
                            curPos = ia + ib * blockW
                            tempGrid(curPos) = tempGrid(curPos) - 1
                            updateCount = updateCount + 1
                            If tempGrid(curPos) = 0 Then
                                If ib >= iTop And ib <= blockH - 1 - iBottom Then
                                    result = ETR_CellDinfAccM(ia, ib, dirInfGrid, dir8Grid, tempGrid, resultGrid, threshHold, blockW, blockH, iTop, iBottom, updateCount)
                                End If
                            End If
                        End If
                    End If

                    If ang > 0 Then
                        If (ic >= 0 And ic <= blockW - 1) AndAlso (id >= 0 And id <= blockH - 1) Then
                            Dim curPos As Integer
                            curPos = ic + id * blockW
                            tempGrid(curPos) = tempGrid(curPos) - 1
                            updateCount = updateCount + 1
                            If tempGrid(curPos) = 0 Then
                                If id >= iTop And id <= blockH - 1 - iBottom Then
                                    result = ETR_CellDinfAccM(ic, id, dirInfGrid, dir8Grid, tempGrid, resultGrid, threshHold, blockW, blockH, iTop, iBottom, updateCount)
                                End If
                            End If
                        End If
                    End If
                End If

                LogWriter.LastStatus = LogWriter.LastStatus - 1
            Else
                Return False
            End If

            Return result
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region


End Module
End Namespace
