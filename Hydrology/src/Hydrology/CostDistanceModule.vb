' Computes cost-weighted distance and cost allocation rasters from vector sources. There are two
' ways to price a step: from a cost raster, where a step costs the mean of the two cells' costs,
' or from a cost carried outward from each point source. Each entry function reads whole grids
' into arrays when it can; otherwise it falls back to a disk-based variant that works on strips of
' the rasters. Source cells are seeded first, through VectorRasterizer results and seeding
' helpers. All relaxation routines share the kernel arrays below and repeat rounds of four
' directional sweeps until a round lowers nothing. Allocation variants copy a label with every
' improved distance.
Option Strict Off
Option Explicit On

Imports OSGeo.GDAL
Imports OSGeo.OGR

Imports DormeRia

Namespace Hydrology
    Partial Module CostDistanceModule

        ''' <summary>
        ''' Column offsets of a neighbour, paired by index with kerD's row offsets. Rows grow
        ''' downward in the flat index col + row * width. So index 0 is the right neighbour, 1
        ''' lower-right, 2 below, 3 lower-left, 4 left, 5 upper-left, 6 above and 7 upper-right.
        ''' Indexes 8 and 9 repeat 0 and 1, so the last sweep can loop i = 6 To 9 without wrapping
        ''' the index.
        ''' </summary>
        Private kerR() As Integer = {1, 1, 0, -1, -1, -1, 0, 1, 1, 1}
        ''' <summary>
        ''' Row offsets matching kerR index for index. Changing one array without the other breaks
        ''' every sweep, because each sweep's range of i is chosen so that it only pushes to cells
        ''' that sweep visits later.
        ''' </summary>
        Private kerD() As Integer = {0, 1, 1, 1, 0, -1, -1, -1, 0, 1}

        ''' <summary>
        ''' Multiplier for the diagonal moves, about 1.4142, so a diagonal step counts as the
        ''' diagonal length of a square cell rather than its side.
        ''' </summary>
        Private kerSqrt As Double = Math.Sqrt(2)
        ''' <summary>
        ''' Step length in cells for each kernel index: 1 where kerR or kerD is zero, and kerSqrt
        ''' where both are nonzero. For example, index 3 (one left, one down) gives kerSqrt. With
        ''' cell size 10 and a mean cost of 2, that step adds 2 * 1.4142 * 10 = 28.28 to the
        ''' distance.
        ''' </summary>
        Private kerDist() As Double = {1, kerSqrt, 1, kerSqrt, 1, kerSqrt, 1, kerSqrt, 1, kerSqrt}


        ''' <summary>
        ''' Builds a cost-weighted distance raster in outRaster from inLayer's features, with
        ''' costRaster giving the cost of each cell. outRaster's current values are the starting
        ''' distances, and its no-data value marks cells not yet reached. costRaster is read with
        ''' outRaster's width and height, so the two must match. When both grids can be allocated
        ''' and read, the work is done in arrays and written back in one block. Otherwise a
        ''' disk-based path edits outRaster directly. Any exception is logged and returns False.
        ''' </summary>
        Function ETR_CostDistanceRaster(ByRef inLayer As clsLayer, ByRef outRaster As clsRaster, ByRef costRaster As clsRaster, _
                                        ByVal dMaxCost As Double, _
                                        ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Calculates the cost weighted distance raster
            '*****************************************************

            Dim bSuccess As Boolean
            Dim gridDistance(0) As Single
            Dim gridCost(0) As Single
            Dim lyrType As wkbGeometryType
            Dim dNodata, dNodataCost As Double
            Dim iWidth, iHeight As Integer
            Dim pD1() As SamplePoint
            Dim pD2 As List(Of clsPolyRange)

            Try
                iWidth = outRaster.sizeX
                iHeight = outRaster.sizeY

                dNodata = outRaster.bandList.Item(0).noDataValue
                dNodataCost = costRaster.bandList.Item(0).noDataValue
                lyrType = inLayer.geometryType

                ' Allocates a width * height Single array through the shared helper. A False
                ' result from either allocation or either read sends the whole run to the
                ' disk-based branch further down instead of failing.
                bSuccess = RasterFileTools.ETR_RedimSingle(gridDistance, iWidth, iHeight)
                If (bSuccess = True) Then
                    bSuccess = RasterFileTools.ETR_RedimSingle(gridCost, iWidth, iHeight)
                    If (bSuccess = True) Then
                        bSuccess = costRaster.readBlock(0, 0, iWidth, iHeight, gridCost)
                        ' The distance grid is read only when the cost read succeeded, so the
                        ' branch below follows the first read that fails.
                        If (bSuccess = True) Then
                            bSuccess = outRaster.readBlock(0, 0, iWidth, iHeight, gridDistance)
                        End If
                    End If
                End If

                ' In-memory path: seed source cells into the arrays, relax the whole grid, then
                ' write gridDistance back over outRaster in one call.
                If (bSuccess = True) Then
                    ' Each geometry test also accepts the 2.5D type code, and both lead
                    ' to the same branch. Keep the pairs together when editing these tests.
                    If (lyrType = wkbGeometryType.wkbPoint) Or (lyrType = wkbGeometryType.wkbPoint25D) Then
                        ' Rasterises the point features onto outRaster's grid, taking values from
                        ' inLayer.valueField. A Nothing or empty result skips seeding, so the
                        ' relaxation then starts only from distances already present in the grid.
                        pD1 = VectorRasterizer.ETR_PointsToCells(inLayer.hLayer, outRaster, inLayer.valueField, frmProg)
                        If Not (pD1 Is Nothing) AndAlso (pD1.Length > 0) Then
                            ' Nothing goes where ETR_CostAllocationRaster passes its allocation
                            ' grid, since only distances are produced here. The cost raster's
                            ' no-data value is handed over together with the cost grid.
                            bSuccess = ETR_CostDistGrid(pD1, gridDistance, Nothing, gridCost, iWidth, dNodataCost)
                        End If
                    ElseIf (lyrType = wkbGeometryType.wkbLineString) Or (lyrType = wkbGeometryType.wkbLineString25D) Then
                        ' Line features come back in the same SamplePoint form as points, so they
                        ' share the same seeding call.
                        pD1 = VectorRasterizer.ETR_PolylinesToCells(inLayer.hLayer, outRaster, inLayer.valueField, False, frmProg)
                        If Not (pD1 Is Nothing) AndAlso (pD1.Length > 0) Then
                            bSuccess = ETR_CostDistGrid(pD1, gridDistance, Nothing, gridCost, iWidth, dNodataCost)
                        End If
                    ElseIf (lyrType = wkbGeometryType.wkbPolygon) Or (lyrType = wkbGeometryType.wkbPolygon25D) Then
                        ' Polygons arrive as a list of clsPolyRange rather than as cells, and use
                        ' a range-based seeding helper. The list's Count is read directly, so a
                        ' Nothing result would raise, and the Catch below would log it and return
                        ' False.
                        pD2 = VectorRasterizer.ETR_PolygonsToRanges(inLayer.hLayer, outRaster, inLayer.valueField, frmProg)
                        If (pD2.Count > 0) Then
                            bSuccess = ETR_CostDistPRanges(pD2, gridDistance, gridCost, iWidth, dNodataCost, True)
                        End If
                    End If

                    ' Runs whatever the layer's geometry was. A layer of any other geometry type
                    ' adds no seeds, but still has outRaster's existing distances relaxed and
                    ' written back.
                    bSuccess = ETR_CostDistanceR(gridDistance, gridCost, dNodata, dNodataCost, iWidth, iHeight, _
                                                 outRaster.cellSize, dMaxCost, frmProg)
                    If (bSuccess = True) Then
                        ' The cost grid is released before the write, so only the distance array
                        ' is still referenced while the block is written.
                        gridCost = Nothing
                        bSuccess = outRaster.WriteFloatBlock(gridDistance)
                    End If

                Else
                    ' Disk-based path: both arrays are shrunk to one element so a partly allocated
                    ' or read grid is not kept alive while the raster-backed helpers run.
                    ReDim gridDistance(0)
                    ReDim gridCost(0)

                    If (lyrType = wkbGeometryType.wkbPoint) Or (lyrType = wkbGeometryType.wkbPoint25D) Then
                        pD1 = VectorRasterizer.ETR_PointsToCells(inLayer.hLayer, outRaster, inLayer.valueField, frmProg)
                        If Not (pD1 Is Nothing) AndAlso (pD1.Length > 0) Then
                            ' Seeds point cells directly into outRaster on disk, with costs read
                            ' from costRaster. Nothing takes the allocation raster's place, as in
                            ' the in-memory branch.
                            bSuccess = ETR_CostDistSources(pD1, outRaster, Nothing, costRaster)
                        End If
                    ElseIf (lyrType = wkbGeometryType.wkbLineString) Or (lyrType = wkbGeometryType.wkbLineString25D) Then
                        pD1 = VectorRasterizer.ETR_PolylinesToCells(inLayer.hLayer, outRaster, inLayer.valueField, False, frmProg)
                        If Not (pD1 Is Nothing) AndAlso (pD1.Length > 0) Then
                            bSuccess = ETR_CostDistSources(pD1, outRaster, Nothing, costRaster)
                        End If
                    ElseIf (lyrType = wkbGeometryType.wkbPolygon) Or (lyrType = wkbGeometryType.wkbPolygon25D) Then
                        pD2 = VectorRasterizer.ETR_PolygonsToRanges(inLayer.hLayer, outRaster, inLayer.valueField, frmProg)
                        If (pD2.Count > 0) Then
                            ' Polygon ranges are seeded through the disk-based range helper, which
                            ' works on the raster objects instead of arrays.
                            bSuccess = ETR_CostDistSPRanges(pD2, outRaster, Nothing, costRaster)
                        End If
                    End If

                    ' Relaxes outRaster strip by strip against costRaster. Only this call's result
                    ' decides whether the branch reports success.
                    bSuccess = ETR_CostDistanceRInc(outRaster, costRaster, dMaxCost, frmProg)
                    If (bSuccess = True) Then
                        Return True
                    End If
                End If

                ' Reached after the in-memory write, or after the disk branch when its relaxation
                ' returned False.
                Return bSuccess

            Catch excep As Exception
                ' Exceptions from any step, including the seeding helpers and the raster write,
                ' end here and are reported as False instead of propagating to the caller.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Cost Distance Raster Error", False)
                Return False
            End Try

        End Function

        '********************************************* ********************************************
        'Secondary FUNCTIONS
        '********************************************* ********************************************

        Function ETR_CostDistanceR(ByRef gridDistance() As Single, ByRef gridCost() As Single, _
                                   ByVal dNodata As Double, ByVal dNodataCost As Double, _
                                    ByVal iWidth As Integer, ByVal iHeight As Integer, _
                                    ByVal dCellSize As Double, ByVal dMaxCost As Double, _
                                   ByRef frmProg As frmRun) As Boolean
            ' Relaxes gridDistance in place. Every cell with a distance below dMaxCost offers each
            ' neighbour its distance plus the mean of the two cells' costs, times the step length
            ' and dCellSize. The neighbour keeps the offer if it had no distance or the offer is
            ' lower. gridCost is only read. Both arrays hold iWidth * iHeight cells in row-major
            ' order. Rounds of four sweeps repeat until a round changes nothing, so the result
            ' does not depend on where the sources lie.
            Dim bMakePass As Boolean
            Dim iPass, i, row, col, iii As Integer
            Dim gCost, gVal, gDist, newDist As Single
            Dim iStep As Integer
            Dim x, y As Integer

            Try
                'Display the form
                If Not (frmProg Is Nothing) Then
                    ' Shows the shared progress form before the loop. The step value sent below
                    ' cycles from 1 to 10 rather than counting toward an end, since the number of
                    ' rounds is not known in advance.
                    frmProg.initStep("Calculating cost weighted distance", "", 0, 10, 1)
                    frmProg.Show()
                    ' DoEvents processes pending window messages so the form can paint before the
                    ' long loop takes over the calling thread.
                    System.Windows.Forms.Application.DoEvents()
                End If

                bMakePass = False
                iPass = 0

                ' One round is four sweeps. Any fill or lowering in any sweep sets bMakePass. The
                ' loop ends only after a round in which no cell was changed, meaning no offer was
                ' below an existing value or into a no-data cell.
                Do
                    bMakePass = False
                    iPass = iPass + 1

                    If Not (frmProg Is Nothing) Then
                        ' The step value cycles 1 through 10: iPass 1 gives 2, iPass 9 gives 10,
                        ' and iPass 10 gives 1. iPass rises four times per round, once before each
                        ' sweep.
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    'Pass one from top left to bottom right
                    row = 0
                    Do Until (row > (iHeight - 1))
                        col = 0
                        Do Until (col > (iWidth - 1))
                            ' Flat row-major index of the origin cell. The same variable is reused
                            ' for the neighbour below. That is harmless because the origin's
                            ' distance and cost are cached in gDist and gCost first, and the loop
                            ' itself runs on row and col.
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            ' If the no-data value is below dMaxCost, unreached cells pass this
                            ' test too. That is why the next test is needed to keep them from
                            ' spreading a no-data value as if it were a distance.
                            If (gDist < dMaxCost) Then      'if this source is within range, calculate distance, and see if any lower
                                If (gDist <> dNodata) Then      'if we have not passed no-distance areas, don't do anything
                                    gCost = gridCost(iii)       'first thing, get the origin cell's cost

                                    'check the cell to the left and above in turn
                                    For i = 0 To 3
                                        ' With i from 0 to 3, the neighbours are right,
                                        ' lower-right, below and lower-left. All of them are
                                        ' visited later in this top-to-bottom, left-to-right
                                        ' sweep, so a value written here spreads again before the
                                        ' sweep ends.
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        ' Neighbours outside the grid are skipped rather than
                                        ' wrapped. Without the column test, a column of -1 or
                                        ' iWidth would land on an edge cell of the adjacent row in
                                        ' the flat array.
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                'get the location of the neighbor, and get its cell value
                                                iii = x + (y * iWidth)
                                                gVal = gridCost(iii)
                                                ' A neighbour whose cost is the cost raster's
                                                ' no-data value is never entered. Such cells act as
                                                ' barriers that paths must go around.
                                                If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                    ' The step cost is the mean of the two cells' costs
                                                    ' times the step length times the cell size.
                                                    ' Example: gDist 10, gCost 2, gVal 4, a diagonal
                                                    ' step and cell size 30 give 10 + 3 * 1.4142 * 30 =
                                                    ' 137.28.
                                                    newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * dCellSize
                                                    ' Offers above dMaxCost are dropped, so cells beyond
                                                    ' the limit keep their no-data value. An offer
                                                    ' exactly equal to dMaxCost is kept, but that cell
                                                    ' then fails the strict gDist < dMaxCost test and
                                                    ' spreads no further.
                                                    If (newDist <= dMaxCost) Then
                                                        'if the neighbor is within range, assign the current distance value to it if (1) it has no distance value yet, or, (2) if this new distance is lower than its current distance value
                                                        If (gridDistance(iii) = dNodata) Then       'No distance value (Edge of the raster)
                                                            ' Filling a no-data cell counts as a change. A
                                                            ' source with room to spread therefore always forces
                                                            ' at least one more round, in which its new
                                                            ' neighbours spread in turn.
                                                            gridDistance(iii) = newDist             'Set the distance to the current distance  value
                                                            bMakePass = True                        'assure at least one more pass is needed
                                                        ElseIf (newDist < gridDistance(iii)) Then   'Has a distance, see if this is lower
                                                            ' Only a strictly lower offer replaces a value. An
                                                            ' equal offer sets nothing and does not set
                                                            ' bMakePass, so ties cannot keep the rounds going.
                                                            gridDistance(iii) = newDist
                                                            bMakePass = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                            col = col + 1
                        Loop
                        row = row + 1
                    Loop

                    'Pass two from bottom right to top left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Reverse row-major sweep from the bottom-right cell. Example on a 3 by 3 grid
                    ' with one source in the bottom-right corner: the first sweep cannot move it,
                    ' since its right and lower neighbours are off the grid. This sweep carries it
                    ' to every other cell in one pass.
                    row = iHeight - 1
                    Do Until (row < 0)
                        col = iWidth - 1
                        Do Until (col < 0)
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodata) Then
                                    gCost = gridCost(iii)

                                    'check the cell to the right and below in turn
                                    For i = 4 To 7
                                        ' With i from 4 to 7, the neighbours are left, upper-left,
                                        ' above and upper-right. These are exactly the cells this
                                        ' reverse sweep visits after the current one.
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                gVal = gridCost(iii)
                                                ' Every sweep applies the same barrier, limit and
                                                ' strictly-lower rules as the first. Changing a rule
                                                ' in one sweep alone makes the result depend on
                                                ' sweep order.
                                                If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                    newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * dCellSize
                                                    If (newDist <= dMaxCost) Then
                                                        If (gridDistance(iii) = dNodata) Then
                                                            gridDistance(iii) = newDist
                                                            bMakePass = True
                                                        ElseIf (newDist < gridDistance(iii)) Then
                                                            gridDistance(iii) = newDist
                                                            bMakePass = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                            col = col - 1
                        Loop
                        row = row - 1
                    Loop

                    'Pass 3 from top right to bottom left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column-major sweep: columns from right to left, each column read top to
                    ' bottom. iii still uses row * iWidth, but consecutive visits are iWidth cells
                    ' apart in the array.
                    col = iWidth - 1
                    Do Until (col < 0)
                        row = 0
                        Do Until (row > (iHeight - 1))
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodata) Then
                                    gCost = gridCost(iii)

                                    'check the cell to the upper right and the right in turn
                                    For i = 2 To 5
                                        ' With i from 2 to 5, the neighbours are below,
                                        ' lower-left, left and upper-left. Below lies later in the
                                        ' current column, and the other three lie in the next
                                        ' column this sweep visits.
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                gVal = gridCost(iii)
                                                If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                    newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * dCellSize
                                                    If (newDist <= dMaxCost) Then
                                                        If (gridDistance(iii) = dNodata) Then
                                                            gridDistance(iii) = newDist
                                                            bMakePass = True
                                                        ElseIf (newDist < gridDistance(iii)) Then
                                                            gridDistance(iii) = newDist
                                                            bMakePass = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                            row = row + 1
                        Loop
                        col = col - 1
                    Loop

                    'Pass four from bottom left to top right
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column-major sweep from the left column, each column read bottom to top. It
                    ' is the mirror of the previous sweep.
                    col = 0
                    Do Until (col > (iWidth - 1))
                        row = iHeight - 1
                        Do Until (row < 0)
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodata) Then
                                    gCost = gridCost(iii)

                                    'check the cell to the upper left and the upper in turn
                                    For i = 6 To 9
                                        ' With i from 6 to 9, the neighbours are above,
                                        ' upper-right, right and lower-right. Entries 8 and 9 of
                                        ' the kernel arrays repeat 0 and 1 so this range stays
                                        ' contiguous.
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                gVal = gridCost(iii)
                                                If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                    newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * dCellSize
                                                    If (newDist <= dMaxCost) Then
                                                        If (gridDistance(iii) = dNodata) Then
                                                            gridDistance(iii) = newDist
                                                            bMakePass = True
                                                        ElseIf (newDist < gridDistance(iii)) Then
                                                            gridDistance(iii) = newDist
                                                            bMakePass = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                            row = row - 1
                        Loop
                        col = col + 1
                    Loop
                Loop Until (bMakePass = False)

                'assign success, and exit
                ETR_CostDistanceR = True

            Catch excep As Exception
                ' On an exception the array may be partly relaxed. The caller only sees False, and
                ' in that case skips writing the grid.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Cost Distance Grid Error", False)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Disk-based version of ETR_CostDistanceR. distRaster is read and written; costRaster is
        ''' only read. Both must have costRaster's width and height. Sweeps one and two load strips
        ''' of whole rows, and sweeps three and four load strips of whole columns. Each strip is
        ''' written back before the next is read. Neighbours are reached only within the loaded
        ''' strip, so values cross strip borders through the row or column that adjacent strips
        ''' share. More rounds may therefore be needed than in memory.
        ''' </summary>
        Function ETR_CostDistanceRInc(ByRef distRaster As clsRaster, ByRef costRaster As clsRaster, ByVal dMaxCost As Double, _
                              ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Uses the incremental approach for large grids
            '*****************************************************

            Dim iPass, i, row, col, iii As Integer
            Dim gCostW(0) As Single
            Dim gDistW(0) As Single
            Dim gCost, gVal, gDist, newDist As Single
            Dim iStep As Integer
            Dim x, y As Integer
            Dim bFoundBetter As Boolean
            Dim dNodata, dNodataCost As Double


            'Loop variables
            Dim iWidth, iHeight, iDiv, iDivX As Integer
            Dim yBuff, yMax, yLoop, yOffset As Integer
            Dim xBuff, xMax, xLoop, xOffset As Integer
            Dim cSizeRaster As Double


            Try

                If Not (frmProg Is Nothing) Then
                    frmProg.initStep("Calculating cost weighted distance", "", 0, 10, 0)
                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                'Precalculate values and read info
                iWidth = costRaster.sizeX
                iHeight = costRaster.sizeY
                ' Unreached cells are recognised by distRaster's no-data value, and the step
                ' length also uses distRaster's cell size. Only the cost raster supplies the
                ' dimensions.
                dNodata = distRaster.bandList.Item(0).noDataValue
                dNodataCost = costRaster.bandList.Item(0).noDataValue
                cSizeRaster = distRaster.cellSize

                'Determine block heights and widths
                iDiv = (4 * 1024 * 1024) \ iWidth
                ' Number of row strips. With iHeight 5000 and iDiv 2048 it is 5000 \ 2048 + 1 = 3,
                ' at row offsets 0, 2048 and 4096.
                yMax = iHeight \ iDiv + 1
                ' Columns per strip for sweeps three and four, found the same way from the height.
                ' With iHeight 5000 it is 4194304 \ 5000 = 838.
                iDivX = (4 * 1024 * 1024) \ iHeight
                ' Number of column strips. With iWidth 2048 and iDivX 838 it is 2048 \ 838 + 1 =
                ' 3, at column offsets 0, 838 and 1676.
                xMax = iWidth \ iDivX + 1

                bFoundBetter = False
                iPass = 0

                'Loop
                Do

                    ' Reset at the start of each round. Any fill or lowering in any strip of any
                    ' sweep sets it, so only a round that changes nothing on disk ends the loop.
                    bFoundBetter = False
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    'Pass one from top left to bottom right
                    For yLoop = 0 To (yMax - 1)
                        ' Each strip starts iDiv rows after the previous one but spans iDiv + 1
                        ' rows, so its last row is the next strip's first row. That shared row is
                        ' how a value found in one strip reaches the next, once the strip has been
                        ' written to disk.
                        yOffset = yLoop * iDiv
                        yBuff = iDiv + 1
                        'Make sure the height is adjusted
                        If (yOffset + yBuff) > (iHeight) Then
                            yBuff = iHeight - yOffset
                        End If

                        'Read the dist and cost rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        GC.Collect()
                        ReDim gCostW(iWidth * yBuff - 1)
                        ReDim gDistW(iWidth * yBuff - 1)

                        ' Buffers are in strip-local order. Cell (col, row) of the strip is at col
                        ' + row * iWidth, and row 0 is raster row yOffset.
                        costRaster.readBlock(0, yOffset, iWidth, yBuff, gCostW)
                        distRaster.readBlock(0, yOffset, iWidth, yBuff, gDistW)

                        'Process the cells
                        For row = 0 To (yBuff - 1)
                            For col = 0 To (iWidth - 1)
                                iii = col + (row * iWidth)

                                'get the distance for the cell
                                gDist = gDistW(iii)

                                'if this cell's distance is within range, calculate its neighbor's distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    ' The no-data value is narrowed to Single before it is
                                    ' compared with the Single cell value. A no-data value that a
                                    ' Single cannot hold exactly still matches cells that store
                                    ' it.
                                    If (gDist <> CSng(dNodata)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the left and above in turn
                                        For i = 0 To 3
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (iWidth - 1)) Then
                                                ' Neighbour rows are bounded by the strip, not the
                                                ' raster. A cell on the strip's last row cannot push
                                                ' below it; its value crosses when the next strip,
                                                ' which starts on that row, is processed.
                                                If (y >= 0) And (y <= (yBuff - 1)) Then
                                                    'get the location of the neighbor, and get its cell value
                                                    iii = x + (y * iWidth)
                                                    gVal = gCostW(iii)
                                                    If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                        ' Same step formula as the in-memory routine, with
                                                        ' the cell size taken from distRaster.
                                                        newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * cSizeRaster
                                                        If (newDist <= dMaxCost) Then
                                                            If (gDistW(iii) = dNodata) Then       'No distance value (Edge of the raster)
                                                                gDistW(iii) = newDist             'Set the distance to the current distance  value
                                                                bFoundBetter = True                       'assure another run is done
                                                            ElseIf (newDist < gDistW(iii)) Then   'Has a distance, see if this is lower
                                                                gDistW(iii) = newDist
                                                                bFoundBetter = True                       'assure another run is done
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next col
                        Next row

                        'Write to disk
                        distRaster.writeBlock(0, yOffset, iWidth, yBuff, gDistW)
                    Next yLoop

                    'Pass two from bottom right to top left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Row strips are visited from the bottom, matching this sweep's upward pushes.
                    ' A strip's first row, edited here, is the previous strip's last row, and is
                    ' read again when that strip loads next.
                    For yLoop = (yMax - 1) To 0 Step -1
                        yOffset = yLoop * iDiv
                        yBuff = iDiv + 1
                        'Make sure the height is adjusted
                        If (yOffset + yBuff) > iHeight Then
                            yBuff = iHeight - yOffset
                        End If

                        'Read the dist and cost rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        GC.Collect()
                        ReDim gCostW(iWidth * yBuff - 1)
                        ReDim gDistW(iWidth * yBuff - 1)

                        costRaster.readBlock(0, yOffset, iWidth, yBuff, gCostW)
                        distRaster.readBlock(0, yOffset, iWidth, yBuff, gDistW)

                        ' Reverse row-major order within the strip, so the neighbours 4 to 7 that
                        ' it pushes to are visited later within the same strip.
                        For row = (yBuff - 1) To 0 Step -1
                            For col = (iWidth - 1) To 0 Step -1
                                iii = col + (row * iWidth)

                                'get the distance
                                gDist = gDistW(iii)

                                'if this cell is within range, calculate distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodata)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the right and below
                                        For i = 4 To 7
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (iWidth - 1)) Then
                                                If (y >= 0) And (y <= (yBuff - 1)) Then
                                                    iii = x + (y * iWidth)
                                                    gVal = gCostW(iii)
                                                    If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                        newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * cSizeRaster
                                                        If (newDist <= dMaxCost) Then
                                                            If (gDistW(iii) = dNodata) Then       'No distance value (Edge of the raster)
                                                                gDistW(iii) = newDist             'Set the distance to the current distance  value
                                                                bFoundBetter = True                       'assure another run is done
                                                            ElseIf (newDist < gDistW(iii)) Then   'Has a distance, see if this is lower
                                                                gDistW(iii) = newDist
                                                                bFoundBetter = True                       'assure another run is done
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next col
                        Next row

                        'Write to disk
                        distRaster.writeBlock(0, yOffset, iWidth, yBuff, gDistW)
                    Next yLoop

                    'Pass 3 from top right to bottom left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column strips are taken from the right, matching sweep three's leftward
                    ' pushes. Each spans iDivX + 1 columns and shares its first column with the
                    ' last column of the strip to its left.
                    For xLoop = (xMax - 1) To 0 Step -1
                        xOffset = xLoop * iDivX
                        xBuff = iDivX + 1
                        'Make sure the width is adjusted
                        If (xOffset + xBuff) > iWidth Then
                            xBuff = iWidth - xOffset
                        End If

                        'Read the dist and cost rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        GC.Collect()
                        ReDim gCostW(iHeight * xBuff - 1)
                        ReDim gDistW(iHeight * xBuff - 1)

                        ' A column strip is read as xBuff columns by the full height, so its
                        ' buffer is row-major with row length xBuff rather than iWidth.
                        costRaster.readBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        distRaster.readBlock(xOffset, 0, xBuff, iHeight, gDistW)

                        For col = (xBuff - 1) To 0 Step -1
                            For row = 0 To (iHeight - 1)
                                ' The index uses xBuff, the strip width. Using iWidth here would
                                ' address cells outside this strip's layout.
                                iii = col + (row * xBuff)
                                gDist = gDistW(iii)

                                'If this is within range, go find its neighbor's distance, and see if any better
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodata)) Then
                                        gCost = gCostW(iii)           'first get the value of the cost for the origin cell

                                        'check the cell to the upper right and the right in turn
                                        For i = 2 To 5
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            ' Column bounds are the strip's. Pushes to the left
                                            ' stop at the strip's first column, which the next
                                            ' strip to the left re-reads as its last column.
                                            If (x >= 0) And (x <= (xBuff - 1)) Then
                                                If (y >= 0) And (y <= (iHeight - 1)) Then
                                                    iii = x + (y * xBuff)
                                                    gVal = gCostW(iii)
                                                    If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                        newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * cSizeRaster
                                                        If (newDist <= dMaxCost) Then
                                                            If (gDistW(iii) = dNodata) Then
                                                                gDistW(iii) = newDist
                                                                bFoundBetter = True
                                                            ElseIf (newDist < gDistW(iii)) Then
                                                                gDistW(iii) = newDist
                                                                bFoundBetter = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next row
                        Next col

                        'Write to disk
                        distRaster.writeBlock(xOffset, 0, xBuff, iHeight, gDistW)
                    Next xLoop

                    'Pass 4 from bottom left to top right
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column strips are taken from the left for sweep four, which pushes right.
                    ' Each strip's last column is the next strip's first.
                    For xLoop = 0 To (xMax - 1)
                        xOffset = xLoop * iDivX
                        xBuff = iDivX + 1
                        'Make sure the width is adjusted
                        If (xOffset + xBuff) > iWidth Then
                            xBuff = iWidth - xOffset
                        End If

                        'Read the dist and cost rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        GC.Collect()
                        ReDim gCostW(iHeight * xBuff - 1)
                        ReDim gDistW(iHeight * xBuff - 1)

                        costRaster.readBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        distRaster.readBlock(xOffset, 0, xBuff, iHeight, gDistW)

                        For col = 0 To (xBuff - 1)
                            ' Columns left to right, each read bottom to top, so that neighbours 6
                            ' to 9 come later in the strip.
                            For row = (iHeight - 1) To 0 Step -1
                                iii = col + (row * xBuff)
                                gDist = gDistW(iii)

                                'if this is within range, calculate distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodata)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the upper left and the upper in turn
                                        For i = 6 To 9
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (xBuff - 1)) Then
                                                If (y >= 0) And (y <= (iHeight - 1)) Then
                                                    iii = x + (y * xBuff)
                                                    gVal = gCostW(iii)
                                                    If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                        newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * cSizeRaster
                                                        If (newDist <= dMaxCost) Then
                                                            If (gDistW(iii) = dNodata) Then
                                                                gDistW(iii) = newDist
                                                                bFoundBetter = True                       'assure another run is done
                                                            ElseIf (newDist < gDistW(iii)) Then
                                                                gDistW(iii) = newDist
                                                                bFoundBetter = True                       'assure another run is done
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next row
                        Next col

                        'Write to disk
                        distRaster.writeBlock(xOffset, 0, xBuff, iHeight, gDistW)
                    Next xLoop
                Loop Until (bFoundBetter = False)

                'clear memory
                ReDim gCostW(0)
                ' Once the rounds end, both buffers are shrunk and a collection is forced, as is
                ' done between strips.
                ReDim gDistW(0)
                GC.Collect()

                'assign success, and exit
                ETR_CostDistanceRInc = True

            Catch excep As Exception
                ' Strips already written stay on disk, so distRaster may hold partly relaxed
                ' values when False is returned.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Cost Distance Incremental Error", False)
                Return False
            End Try

        End Function


        '********************************************* ********************************************
        'Similar cost allocation
        '********************************************* ********************************************

        Function ETR_CostAllocationRaster(ByRef inLayer As clsLayer, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster, _
                                        ByVal dMaxCost As Double, _
                                        ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Calculates the cost allocation raster
            '*****************************************************

            Dim bSuccess As Boolean
            ' Fills allocRaster so that each reached cell holds the label carried from the source
            ' that reaches it at the lowest cost-weighted distance over costRaster. allocRaster's
            ' current integers are the starting labels, and distances start empty. In memory,
            ' labels are relaxed together with a distance grid and written back. Otherwise a
            ' temporary Float32 raster holds the distances on disk. Returns the last step's
            ' result, or False after logging an exception.
            Dim gridCost(0) As Single
            Dim gridDistance(0) As Single
            Dim iAllocTemp(0) As Integer
            Dim iWidth, iHeight As Integer
            Dim dNodata, dNodataAlloc, dNodataCost, cSize As Double
            Dim pD1() As SamplePoint
            Dim pD2 As List(Of clsPolyRange)
            Dim lyrType As wkbGeometryType
            Dim strPath, strFName, strFName2 As String
            Dim dtRaster As DataType
            Dim tmpRaster As clsRaster
            Dim sNodata As Single

            Try
                'Get the dimensions for everything
                iWidth = allocRaster.sizeX
                iHeight = allocRaster.sizeY
                ' Single.MinValue is the lowest Single value widened to Double, so Single
                ' cells filled with it compare equal to dNodata. It matches sNodata, used for the
                ' temporary raster in the disk branch, so unreached cells look the same in both
                ' branches.
                dNodata = Single.MinValue
                dNodataAlloc = allocRaster.bandList.Item(0).noDataValue
                dNodataCost = costRaster.bandList.Item(0).noDataValue
                cSize = allocRaster.cellSize

                ' Gives both seed containers a valid object before the geometry branch replaces
                ' one of them.
                ReDim pD1(0)
                pD2 = New List(Of clsPolyRange)
                lyrType = inLayer.geometryType

                'Make the redimensions
                bSuccess = RasterFileTools.ETR_RedimSingle(gridDistance, iWidth, iHeight)
                If (bSuccess = True) Then
                    bSuccess = RasterFileTools.ETR_RedimSingle(gridCost, iWidth, iHeight)
                    If (bSuccess = True) Then
                        ' Labels are kept as Integers read from allocRaster, so the values written
                        ' back are whole numbers whatever the sources held.
                        bSuccess = RasterFileTools.ETR_RedimInteger(iAllocTemp, iWidth, iHeight)
                        If (bSuccess = True) Then
                            'Read the cost and allocation rasters
                            bSuccess = costRaster.readBlock(0, 0, iWidth, iHeight, gridCost)
                            ' The allocation grid is read, and the distance grid is then filled
                            ' with dNodata, so no cell has a distance until the seeding helper
                            ' writes one. The branch follows the first of these calls that
                            ' fails.
                            If (bSuccess = True) Then
                                bSuccess = allocRaster.readBlock(0, 0, iWidth, iHeight, iAllocTemp)
                            End If

                            'Initialize the distance raster
                            If (bSuccess = True) Then
                                bSuccess = RasterFileTools.ETR_InitSingle(gridDistance, dNodata)
                            End If
                        End If
                    End If
                End If

                If (bSuccess = True) Then
                    'source-based cost allocation...
                    If (lyrType = wkbGeometryType.wkbPoint) Or (lyrType = wkbGeometryType.wkbPoint25D) Then
                        ' Sources are rasterised on allocRaster's grid, which matches the layout
                        ' of the arrays read above.
                        pD1 = VectorRasterizer.ETR_PointsToCells(inLayer.hLayer, allocRaster, inLayer.valueField, frmProg)
                        If Not (pD1 Is Nothing) AndAlso (pD1.Length > 0) Then
                            ' Unlike the distance-only entry point, the seeding helper receives
                            ' the allocation grid alongside the distance grid. The relaxation
                            ' later copies whatever labels the source cells hold.
                            bSuccess = ETR_CostDistGrid(pD1, gridDistance, iAllocTemp, gridCost, iWidth, dNodataCost)
                        End If

                    ElseIf (lyrType = wkbGeometryType.wkbLineString) Or (lyrType = wkbGeometryType.wkbLineString25D) Then
                        pD1 = VectorRasterizer.ETR_PolylinesToCells(inLayer.hLayer, allocRaster, inLayer.valueField, False, frmProg)
                        If Not (pD1 Is Nothing) AndAlso (pD1.Length > 0) Then
                            bSuccess = ETR_CostDistGrid(pD1, gridDistance, iAllocTemp, gridCost, iWidth, dNodataCost)
                        End If

                    ElseIf (lyrType = wkbGeometryType.wkbPolygon) Or (lyrType = wkbGeometryType.wkbPolygon25D) Then
                        pD2 = VectorRasterizer.ETR_PolygonsToRanges(inLayer.hLayer, allocRaster, inLayer.valueField, frmProg)
                        If (pD2.Count > 0) Then
                            ' The polygon helper receives the distance and cost grids but not
                            ' iAllocTemp, so it cannot change the labels read from allocRaster.
                            bSuccess = ETR_CostDistPRanges(pD2, gridDistance, gridCost, iWidth, dNodataCost, True)
                        End If
                    End If

                    'Run cost allocation distance algorithm
                    bSuccess = ETR_CostAllocR(gridDistance, gridCost, iAllocTemp, dNodata, dNodataCost, iWidth, iHeight, _
                                              cSize, dMaxCost, frmProg)

                    'Did it succeed
                    If (bSuccess = True) Then
                        'Release memory
                        gridCost = Nothing
                        ' Only the labels are written to disk. The distances computed alongside
                        ' them are dropped here.
                        gridDistance = Nothing

                        'Write changes to its disk
                        bSuccess = allocRaster.WriteIntBlock(iAllocTemp)
                    End If
                Else
                    'Use a temporary distance raster and calculate the allocation incrementally
                    ReDim gridDistance(0)
                    ReDim gridCost(0)

                    ' Disk path: a temporary raster named ET_ plus a generated name, in the log
                    ' writer's temp folder, holds the distances.
                    strPath = LogWriter.ETR_TempFolderPath()
                    strFName = RasterFileTools.ETR_GetTempRasterName("IDT", String.Empty)
                    strFName2 = strPath & "ET_" & strFName

                    tmpRaster = New clsRaster
                    dtRaster = DataType.GDT_Float32
                    sNodata = Single.MinValue
                    ' The temporary raster is built from costRaster's layout as Float32, with
                    ' Single.MinValue as no-data, the same marker the in-memory branch uses.
                    bSuccess = tmpRaster.createFromRaster(strFName2, costRaster, 1, sNodata, dtRaster)

                    If (lyrType = wkbGeometryType.wkbPoint) Or (lyrType = wkbGeometryType.wkbPoint25D) Then
                        ' Sources are rasterised against tmpRaster, which shares costRaster's
                        ' grid.
                        pD1 = VectorRasterizer.ETR_PointsToCells(inLayer.hLayer, tmpRaster, inLayer.valueField, frmProg)
                        If Not (pD1 Is Nothing) AndAlso (pD1.Length > 0) Then
                            ' Seeds distances into tmpRaster and labels into allocRaster, with
                            ' costs read from costRaster. These three rasters are then passed on
                            ' to the incremental relaxation.
                            bSuccess = ETR_CostDistSources(pD1, tmpRaster, allocRaster, costRaster)
                        End If
                    ElseIf (lyrType = wkbGeometryType.wkbLineString) Or (lyrType = wkbGeometryType.wkbLineString25D) Then
                        pD1 = VectorRasterizer.ETR_PolylinesToCells(inLayer.hLayer, tmpRaster, inLayer.valueField, False, frmProg)
                        If Not (pD1 Is Nothing) AndAlso (pD1.Length > 0) Then
                            bSuccess = ETR_CostDistSources(pD1, tmpRaster, allocRaster, costRaster)
                        End If
                    ElseIf (lyrType = wkbGeometryType.wkbPolygon) Or (lyrType = wkbGeometryType.wkbPolygon25D) Then
                        pD2 = VectorRasterizer.ETR_PolygonsToRanges(inLayer.hLayer, tmpRaster, inLayer.valueField, frmProg)
                        If (pD2.Count > 0) Then
                            bSuccess = ETR_CostDistSPRanges(pD2, tmpRaster, allocRaster, costRaster)
                        End If
                    End If

                    'Incrementally calculate the cost allocation
                    bSuccess = ETR_CostAllocRInc(tmpRaster, allocRaster, costRaster, dMaxCost, frmProg)
                End If

                ETR_CostAllocationRaster = bSuccess

            Catch excep As Exception
                ' Exceptions from any step end here, are logged under the allocation title, and
                ' become False.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Cost Allocation Raster Error", False)
                Return False
            End Try

        End Function

        '********************************************* ********************************************
        'Secondary FUNCTIONS
        '********************************************* ********************************************

        Function ETR_CostAllocR(ByRef gridDistance() As Single, ByRef gridCost() As Single, ByRef gridAlloc() As Integer, _
                               ByVal dNodataDist As Double, ByVal dNodataCost As Double, _
                                ByVal iWidth As Integer, ByVal iHeight As Integer, _
                                ByVal dCellSize As Double, ByVal dMaxCost As Double, _
                                 ByRef frmProg As frmRun) As Boolean
            ' Same relaxation as ETR_CostDistanceR, with gridAlloc updated in step. Whenever a
            ' neighbour's distance is filled or lowered, the neighbour also takes the origin
            ' cell's label. Each reached cell therefore ends with the label of the path that gave
            ' it its final distance. Labels of cells never reached are left as they were passed
            ' in.
            Dim bMakePass As Boolean
            Dim iPass, i, row, col, iii As Integer
            Dim gAll As Integer
            Dim gCost, gVal, gDist, newDist As Single
            Dim iStep As Integer
            Dim x, y As Integer

            Try
                'Display the form
                If Not (frmProg Is Nothing) Then
                    frmProg.initStep("Calculating cost weighted distance", "", 0, 10, 1)
                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                bMakePass = False
                iPass = 0

                Do
                    bMakePass = False
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    'Pass one from top left to bottom right
                    row = 0
                    Do Until (row > (iHeight - 1))
                        col = 0
                        Do Until (col > (iWidth - 1))
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            ' The origin's label is read before the neighbour loop, because iii is
                            ' overwritten with neighbour indexes inside it.
                            gAll = gridAlloc(iii)
                            If (gDist < dMaxCost) Then      'if this source is within range, calculate distance, and see if any lower
                                If (gDist <> dNodataDist) Then      'if we have not passed no-distance areas, don't do anything
                                    gCost = gridCost(iii)       'first thing, get the origin cell's cost

                                    'check the cell to the left and above in turn
                                    For i = 0 To 3
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                'get the location of the neighbor, and get its cell value
                                                iii = x + (y * iWidth)
                                                gVal = gridCost(iii)
                                                If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                    newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * dCellSize
                                                    If (newDist <= dMaxCost) Then
                                                        'if the neighbor is within range, assign the current distance value to it if (1) it has no distance value yet, or, (2) if this new distance is lower than its current distance value
                                                        If (gridDistance(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                            gridDistance(iii) = newDist             'Set the distance to the current distance  value
                                                            ' In this routine the label is written in both
                                                            ' places a distance is written. Splitting them would
                                                            ' leave a cell with one source's label and another
                                                            ' source's distance.
                                                            gridAlloc(iii) = gAll                       'Set the allocation to the current cell's allocation
                                                            bMakePass = True                        'assure at least one more pass is needed
                                                        ElseIf (newDist < gridDistance(iii)) Then   'Has a distance, see if this is lower
                                                            ' Ties keep the first label. Take one row, cost 1
                                                            ' and cell size 1, with sources labelled 1 at column
                                                            ' 0 and 2 at column 4, both at distance 0. Sweep one
                                                            ' gives column 2 distance 2 with label 1. Sweep
                                                            ' two's offer of 2 from label 2 is not lower, so
                                                            ' column 2 keeps label 1, while column 3 drops from
                                                            ' 3 to 1 and takes label 2.
                                                            gridDistance(iii) = newDist
                                                            gridAlloc(iii) = gAll
                                                            bMakePass = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                            col = col + 1
                        Loop
                        row = row + 1
                    Loop


                    'Pass two from bottom right to top left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Reverse sweep with the same rules. gAll is re-read for every cell, so a
                    ' label written earlier in this sweep spreads further.
                    row = iHeight - 1
                    Do Until (row < 0)
                        col = iWidth - 1
                        Do Until (col < 0)
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            ' Read from the same index as gDist, so the label offered always
                            ' belongs to the cell whose distance is offered.
                            gAll = gridAlloc(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodataDist) Then
                                    gCost = gridCost(iii)       'first thing, get the origin cell's cost

                                    'check the cell to the right and below in turn
                                    For i = 4 To 7
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                gVal = gridCost(iii)
                                                If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                    newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * dCellSize
                                                    If (newDist <= dMaxCost) Then
                                                        If (gridDistance(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                            gridDistance(iii) = newDist             'Set the distance to the current distance  value
                                                            gridAlloc(iii) = gAll         'Set the allocation to the current cell's allocation
                                                            bMakePass = True
                                                        ElseIf (newDist < gridDistance(iii)) Then   'Has a distance, see if this is lower
                                                            gridDistance(iii) = newDist
                                                            gridAlloc(iii) = gAll
                                                            bMakePass = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                            col = col - 1
                        Loop
                        row = row - 1
                    Loop


                    'Pass 3 from top right to bottom left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Right-to-left column sweep. Labels move with the distances exactly as in the
                    ' row sweeps.
                    col = iWidth - 1
                    Do Until (col < 0)
                        row = 0
                        Do Until (row > (iHeight - 1))
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            gAll = gridAlloc(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodataDist) Then
                                    gCost = gridCost(iii)       'first thing, get the origin cell's cost

                                    'check the cell to the upper right and the right in turn
                                    For i = 2 To 5
                                        ' Neighbours 2 to 5: below, lower-left, left and
                                        ' upper-left. Each inherits gAll on any change.
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                gVal = gridCost(iii)
                                                If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                    newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * dCellSize
                                                    If (newDist <= dMaxCost) Then
                                                        If (gridDistance(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                            gridDistance(iii) = newDist             'Set the distance to the current distance  value
                                                            gridAlloc(iii) = gAll         'Set the allocation to the current cell's allocation
                                                            bMakePass = True
                                                        ElseIf (newDist < gridDistance(iii)) Then   'Has a distance, see if this is lower
                                                            gridDistance(iii) = newDist
                                                            gridAlloc(iii) = gAll
                                                            bMakePass = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                            row = row + 1
                        Loop
                        col = col - 1
                    Loop


                    'Pass four from bottom left to top right
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Last sweep of the round, left to right, each column bottom to top.
                    col = 0
                    Do Until (col > (iWidth - 1))
                        row = iHeight - 1
                        Do Until (row < 0)
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            gAll = gridAlloc(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodataDist) Then
                                    gCost = gridCost(iii)       'first thing, get the origin cell's cost

                                    'check the cell to the upper left and the upper in turn
                                    For i = 6 To 9
                                        ' Neighbours 6 to 9: above, upper-right, right and
                                        ' lower-right, through the repeated kernel entries.
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                gVal = gridCost(iii)
                                                If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                    newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * dCellSize
                                                    If (newDist <= dMaxCost) Then
                                                        If (gridDistance(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                            gridDistance(iii) = newDist             'Set the distance to the current distance  value
                                                            gridAlloc(iii) = gAll         'Set the allocation to the current cell's allocation
                                                            bMakePass = True
                                                        ElseIf (newDist < gridDistance(iii)) Then   'Has a distance, see if this is lower
                                                            gridDistance(iii) = newDist
                                                            gridAlloc(iii) = gAll
                                                            bMakePass = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                            row = row - 1
                        Loop
                        col = col + 1
                    Loop
                Loop Until (bMakePass = False)

                'assign success, and exit
                ETR_CostAllocR = True

            Catch excep As Exception
                ' Both grids may be partly updated on an exception. The caller then skips writing
                ' the labels.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Cost Allocation Grid Error", False)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Disk-based counterpart of ETR_CostAllocR. distRaster and allocRaster are read and
        ''' written strip by strip; costRaster is only read. All three must share costRaster's size.
        ''' For each strip the distance and label buffers are both written back before the next
        ''' strip loads, so the shared border row or column carries both values into the next strip.
        ''' </summary>
        Function ETR_CostAllocRInc(ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster, _
                                   ByVal dMaxCost As Double, _
                                  ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Uses the incremental approach for large grids
            '*****************************************************

            Dim iPass, i, row, col, iii As Integer
            Dim gAll As Integer
            Dim gCostW(0) As Single
            Dim gDistW(0) As Single
            Dim iAllocW(0) As Integer
            Dim gCost, gVal, gDist, newDist As Single
            Dim iStep As Integer
            Dim x, y As Integer
            Dim bFoundBetter As Boolean
            Dim dNodataCost, dNodataDist, dNodataAlloc As Double


            'Loop variables
            Dim iWidth, iHeight, iDiv, iDivX As Integer
            Dim yBuff, yMax, yLoop, yOffset As Integer
            Dim xBuff, xMax, xLoop, xOffset As Integer
            Dim cSizeRaster As Double


            Try

                If Not (frmProg Is Nothing) Then
                    frmProg.initStep("Calculating cost weighted distance", "", 0, 10, 1)
                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                'Precalculate values and read info
                iWidth = costRaster.sizeX
                iHeight = costRaster.sizeY
                dNodataDist = distRaster.bandList.Item(0).noDataValue
                dNodataCost = costRaster.bandList.Item(0).noDataValue
                dNodataAlloc = allocRaster.bandList.Item(0).noDataValue
                cSizeRaster = distRaster.cellSize

                'Determine block heights and widths
                iDiv = (4 * 1024 * 1024) \ iWidth
                ' Same strip sizing as ETR_CostDistanceRInc. Each strip overlaps its neighbour by
                ' one row, or by one column in the column sweeps, and that overlap is what lets
                ' values cross strip borders.
                yMax = iHeight \ iDiv + 1
                iDivX = (4 * 1024 * 1024) \ iHeight
                xMax = iWidth \ iDivX + 1

                bFoundBetter = False
                iPass = 0

                'Loop
                Do

                    bFoundBetter = False
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    'Pass one from top left to bottom right
                    For yLoop = 0 To (yMax - 1)
                        yOffset = yLoop * iDiv
                        yBuff = iDiv + 1
                        'Make sure the height is adjusted
                        If (yOffset + yBuff) > (iHeight) Then
                            yBuff = iHeight - yOffset
                        End If

                        'Read the dist, cost and allocation rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        ' The label buffer is freed and resized with the other two, so each strip
                        ' needs three arrays of iWidth * yBuff cells.
                        ReDim iAllocW(0)
                        GC.Collect()
                        ReDim gCostW(iWidth * yBuff - 1)
                        ReDim gDistW(iWidth * yBuff - 1)
                        ReDim iAllocW(iWidth * yBuff - 1)

                        costRaster.readBlock(0, yOffset, iWidth, yBuff, gCostW)
                        distRaster.readBlock(0, yOffset, iWidth, yBuff, gDistW)
                        ' Labels are read for the same window as distances and costs, so index iii
                        ' names the same cell in all three buffers.
                        allocRaster.readBlock(0, yOffset, iWidth, yBuff, iAllocW)

                        'Process the cells
                        For row = 0 To (yBuff - 1)
                            For col = 0 To (iWidth - 1)
                                iii = col + (row * iWidth)

                                'get the distance and allocation for the cell
                                gDist = gDistW(iii)
                                ' The label is read before the neighbour loop reuses iii for
                                ' neighbour indexes.
                                gAll = iAllocW(iii)
                                'If this cell's distance is within range, calculate its neighbor's distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the left and above in turn
                                        For i = 0 To 3
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (iWidth - 1)) Then
                                                ' Rows are bounded by the strip, so labels cross
                                                ' into the next strip only through the shared row.
                                                If (y >= 0) And (y <= (yBuff - 1)) Then
                                                    'get the location of the neighbor, and get its cell value
                                                    iii = x + (y * iWidth)
                                                    gVal = gCostW(iii)
                                                    If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                        newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * cSizeRaster
                                                        If (newDist <= dMaxCost) Then
                                                            If (gDistW(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                                gDistW(iii) = newDist                     'Set the distance to the current distance  value
                                                                iAllocW(iii) = gAll                       'Set the allocation to the current cell's allocation
                                                                bFoundBetter = True                       'assure another run is done
                                                            ElseIf (newDist < gDistW(iii)) Then   'Has a distance, see if this is lower
                                                                gDistW(iii) = newDist
                                                                iAllocW(iii) = gAll
                                                                bFoundBetter = True                       'assure another run is done
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next col
                        Next row

                        'Write to disk
                        distRaster.writeBlock(0, yOffset, iWidth, yBuff, gDistW)
                        ' Labels are written after distances for each strip. Both must be on disk
                        ' before the next strip is read, because that strip re-reads the shared
                        ' row.
                        allocRaster.writeBlock(0, yOffset, iWidth, yBuff, iAllocW)
                    Next yLoop

                    'Pass two from bottom right to top left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Bottom-up strip order for the reverse sweep, so the shared row carries both
                    ' values upward.
                    For yLoop = (yMax - 1) To 0 Step -1
                        yOffset = yLoop * iDiv
                        yBuff = iDiv + 1
                        'Make sure the height is adjusted
                        If (yOffset + yBuff) > iHeight Then
                            yBuff = iHeight - yOffset
                        End If

                        'Read the dist, cost and allocation rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        ReDim iAllocW(0)
                        GC.Collect()
                        ReDim gCostW(iWidth * yBuff - 1)
                        ReDim gDistW(iWidth * yBuff - 1)
                        ReDim iAllocW(iWidth * yBuff - 1)

                        costRaster.readBlock(0, yOffset, iWidth, yBuff, gCostW)
                        distRaster.readBlock(0, yOffset, iWidth, yBuff, gDistW)
                        ' All three buffers are read for the same window before any cell is
                        ' processed.
                        allocRaster.readBlock(0, yOffset, iWidth, yBuff, iAllocW)

                        For row = (yBuff - 1) To 0 Step -1
                            For col = (iWidth - 1) To 0 Step -1
                                iii = col + (row * iWidth)

                                'get the distance and allocation
                                gDist = gDistW(iii)
                                gAll = iAllocW(iii)
                                'If this cell's distance is within range, calculate its neighbor's distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the right and below
                                        For i = 4 To 7
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (iWidth - 1)) Then
                                                If (y >= 0) And (y <= (yBuff - 1)) Then
                                                    iii = x + (y * iWidth)
                                                    gVal = gCostW(iii)
                                                    If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                        newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * cSizeRaster
                                                        If (newDist <= dMaxCost) Then
                                                            If (gDistW(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                                gDistW(iii) = newDist             'Set the distance to the current distance  value
                                                                iAllocW(iii) = gAll         'Set the allocation to the current cell's allocation
                                                                bFoundBetter = True                       'assure another run is done
                                                            ElseIf (newDist < gDistW(iii)) Then   'Has a distance, see if this is lower
                                                                gDistW(iii) = newDist
                                                                iAllocW(iii) = gAll
                                                                bFoundBetter = True                       'assure another run is done
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next col
                        Next row

                        'Write to disk
                        distRaster.writeBlock(0, yOffset, iWidth, yBuff, gDistW)
                        allocRaster.writeBlock(0, yOffset, iWidth, yBuff, iAllocW)
                    Next yLoop

                    'Pass 3 from top right to bottom left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column strips from the right for sweep three. Each shares its first column
                    ' with the strip to its left.
                    For xLoop = (xMax - 1) To 0 Step -1
                        xOffset = xLoop * iDivX
                        xBuff = iDivX + 1
                        'Make sure the width is adjusted
                        If (xOffset + xBuff) > iWidth Then
                            xBuff = iWidth - xOffset
                        End If

                        'Read the dist, cost and allocation rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        ReDim iAllocW(0)
                        GC.Collect()
                        ReDim gCostW(iHeight * xBuff - 1)
                        ReDim gDistW(iHeight * xBuff - 1)
                        ReDim iAllocW(iHeight * xBuff - 1)

                        costRaster.readBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        distRaster.readBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        allocRaster.readBlock(xOffset, 0, xBuff, iHeight, iAllocW)

                        For col = (xBuff - 1) To 0 Step -1
                            For row = 0 To (iHeight - 1)
                                ' Strip-local index with row length xBuff, the same for all three
                                ' buffers.
                                iii = col + (row * xBuff)
                                gDist = gDistW(iii)
                                gAll = iAllocW(iii)

                                'If this is within range, go find its neighbor's distance, and see if any better
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)           'first get the value of the cost for the origin cell

                                        'check the cell to the upper right and the right in turn
                                        For i = 2 To 5
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            ' Columns are bounded by the strip, so leftward pushes
                                            ' stop at the shared column.
                                            If (x >= 0) And (x <= (xBuff - 1)) Then
                                                If (y >= 0) And (y <= (iHeight - 1)) Then
                                                    iii = x + (y * xBuff)
                                                    gVal = gCostW(iii)
                                                    If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                        newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * cSizeRaster
                                                        If (newDist <= dMaxCost) Then
                                                            If (gDistW(iii) = dNodataDist) Then
                                                                gDistW(iii) = newDist
                                                                iAllocW(iii) = gAll                      'Set the allocation to the current cell's allocation
                                                                bFoundBetter = True
                                                            ElseIf (newDist < gDistW(iii)) Then
                                                                gDistW(iii) = newDist
                                                                iAllocW(iii) = gAll                      'Set the allocation to the current cell's allocation
                                                                bFoundBetter = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next row
                        Next col

                        'Write to disk
                        distRaster.writeBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        ' Labels are written back with the distances, for the whole column strip.
                        allocRaster.writeBlock(xOffset, 0, xBuff, iHeight, iAllocW)
                    Next xLoop

                    'Pass 4 from bottom left to top right
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column strips from the left for sweep four, whose pushes go right.
                    For xLoop = 0 To (xMax - 1)
                        xOffset = xLoop * iDivX
                        xBuff = iDivX + 1
                        'Make sure the width is adjusted
                        If (xOffset + xBuff) > iWidth Then
                            xBuff = iWidth - xOffset
                        End If

                        'Read the dist, cost and allocation rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        ReDim iAllocW(0)
                        GC.Collect()
                        ReDim gCostW(iHeight * xBuff - 1)
                        ReDim gDistW(iHeight * xBuff - 1)
                        ReDim iAllocW(iHeight * xBuff - 1)

                        costRaster.readBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        distRaster.readBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        allocRaster.readBlock(xOffset, 0, xBuff, iHeight, iAllocW)

                        For col = 0 To (xBuff - 1)
                            For row = (iHeight - 1) To 0 Step -1
                                ' Strip-local index, columns left to right, rows from the bottom.
                                iii = col + (row * xBuff)
                                gDist = gDistW(iii)
                                gAll = iAllocW(iii)

                                'if this is within range, calculate distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the upper left and the upper in turn
                                        For i = 6 To 9
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (xBuff - 1)) Then
                                                If (y >= 0) And (y <= (iHeight - 1)) Then
                                                    iii = x + (y * xBuff)
                                                    gVal = gCostW(iii)
                                                    If (gVal <> dNodataCost) Then       'if we are not into no-cost areas
                                                        newDist = gDist + (((gCost + gVal) / 2) * kerDist(i)) * cSizeRaster
                                                        If (newDist <= dMaxCost) Then
                                                            If (gDistW(iii) = dNodataDist) Then
                                                                gDistW(iii) = newDist
                                                                iAllocW(iii) = gAll
                                                                bFoundBetter = True                       'assure another run is done
                                                            ElseIf (newDist < gDistW(iii)) Then
                                                                gDistW(iii) = newDist
                                                                iAllocW(iii) = gAll
                                                                bFoundBetter = True                       'assure another run is done
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next row
                        Next col

                        'Write to disk
                        distRaster.writeBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        ' The last strip of the round is written before the loop tests for
                        ' changes.
                        allocRaster.writeBlock(xOffset, 0, xBuff, iHeight, iAllocW)
                    Next xLoop
                Loop Until (bFoundBetter = False)

                'clear memory
                ReDim gCostW(0)
                ReDim gDistW(0)
                ReDim iAllocW(0)
                GC.Collect()
                ETR_CostAllocRInc = True

            Catch excep As Exception
                ' Strips already written keep their updated distances and labels when False is
                ' returned.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Cost Allocation Incremental Error", False)
                Return False
            End Try

        End Function

        '********************************************* ********************************************
        'Source based cost distance
        '********************************************* ********************************************

        Function ETR_CostDistanceSource(ByRef inLayer As clsLayer, ByRef outRaster As clsRaster, _
                               ByVal dMaxCost As Double, _
                                ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Calculates the cost distance raster from a source layer
            '*****************************************************
            Dim bSuccess As Boolean
            ' Computes a distance raster from point sources without a cost raster: the cost stored
            ' at each source is carried to the cells it reaches and multiplies every step.
            ' outRaster's existing values are the starting distances. Only point layers are
            ' accepted; any other geometry logs an error and returns False. In memory, distances
            ' are relaxed and written back. Otherwise a temporary raster holds the carried costs
            ' on disk.
            Dim gridDistance(0) As Single
            Dim gridCost(0) As Single
            Dim iWidth, iHeight As Integer
            Dim dNodata As Double
            Dim lyrType As wkbGeometryType
            Dim tmpXYZ() As clsXYZt
            Dim tmpRaster As clsRaster
            Dim strFName, strFName2 As String
            Dim strPath As String
            Dim iAllocTemp() As Integer
            Dim strMsg, strTitle As String
            Dim bCancel As Boolean

            Try
                'Initialize maxcost to the largest value possible
                If (dMaxCost = 0) Then
                    ' A dMaxCost of 0 means no limit. Single.MaxValue is the largest Single
                    ' value, so every finite distance below it passes the range tests.
                    dMaxCost = Single.MaxValue
                End If

                'Initialize some variables for processing
                iWidth = outRaster.sizeX
                iHeight = outRaster.sizeY
                dNodata = outRaster.bandList.Item(0).noDataValue
                lyrType = inLayer.geometryType

                'Make the redimensions
                bSuccess = RasterFileTools.ETR_RedimSingle(gridDistance, iWidth, iHeight)
                If (bSuccess = True) Then
                    ' gridCost holds the cost carried from each source.
                    bSuccess = RasterFileTools.ETR_RedimSingle(gridCost, iWidth, iHeight)
                    If (bSuccess = True) Then
                        'Read the existing source layer
                        bSuccess = outRaster.readBlock(0, 0, iWidth, iHeight, gridDistance)
                    End If
                End If

                'Loop the point source layer to source raster, and assign that value to the cell
                If (bSuccess = True) Then
                    If (lyrType = wkbGeometryType.wkbPoint) Or (lyrType = wkbGeometryType.wkbPoint25D) Then
                        ' String.Empty sits where ETR_CostAllocationSource passes
                        ' inLayer.valueField, and inLayer.valueField sits where that function
                        ' passes its weight field.
                        tmpXYZ = VectorRasterizer.ETR_PointsToCellsW(inLayer.hLayer, outRaster, String.Empty, inLayer.valueField)
                        If Not (tmpXYZ Is Nothing) AndAlso (tmpXYZ.Length > 0) Then
                            ' No labels are produced here, so Nothing goes in the allocation
                            ' position.
                            iAllocTemp = Nothing
                            ' The output raster's no-data value goes where
                            ' ETR_CostAllocationSource passes its own no-data marker for costs.
                            bSuccess = ETR_CostDistGridT(tmpXYZ, gridDistance, iAllocTemp, gridCost, iWidth, dNodata)
                        End If
                    Else
                        'Error, point based source raster
                        strMsg = "Error: " & LogWriter.GetErrorStackText()
                        ' Non-point layers are rejected before any relaxation. In the in-memory
                        ' branch outRaster has only been read so far, so it is left unchanged.
                        strTitle = "Cost Distance Calculation Error"
                        bCancel = False
                        Call LogWriter.ETR_WriteLogEntry(strMsg, strTitle, bCancel)
                        Return False
                    End If

                    'Run cost-distance algorithm
                    bSuccess = ETR_CostDistanceS(gridDistance, gridCost, dNodata, iWidth, iHeight, outRaster.cellSize, dMaxCost, frmProg)

                    'Did it succeed
                    If (bSuccess = True) Then
                        ' Carried costs are not saved. Only the distances are written back.
                        gridCost = Nothing

                        'Write changes to its disk
                        bSuccess = outRaster.WriteFloatBlock(gridDistance)
                    End If
                Else
                    'If it doesn't exist, create a copy of the output raster and calculate the incremental source
                    ReDim gridDistance(0)
                    ReDim gridCost(0)

                    ' Disk path: a temporary raster named ET_ plus a generated name, in the temp
                    ' folder.
                    strPath = LogWriter.ETR_TempFolderPath()
                    strFName = RasterFileTools.ETR_GetTempRasterName("IDT", "")
                    strFName2 = strPath & "ET_" & strFName

                    'Create the temporary raster
                    tmpRaster = New clsRaster
                    ' The temporary raster takes outRaster's layout and holds the carried cost of
                    ' each cell during the run.
                    bSuccess = tmpRaster.createFromRasterEmpty(strFName2, outRaster)

                    If (lyrType = wkbGeometryType.wkbPoint) Or (lyrType = wkbGeometryType.wkbPoint25D) Then
                        ' Point cells are computed on outRaster's grid, which the temporary raster
                        ' shares.
                        tmpXYZ = VectorRasterizer.ETR_PointsToCellsW(inLayer.hLayer, outRaster, String.Empty, inLayer.valueField)
                        If Not (tmpXYZ Is Nothing) AndAlso (tmpXYZ.Length > 0) Then
                            ' outRaster takes the distance position and tmpRaster the cost
                            ' position, in the same order ETR_CostAllocationSource uses.
                            bSuccess = ETR_CostDistSourcesT(tmpXYZ, outRaster, Nothing, tmpRaster)
                        End If
                    Else
                        'Error, point based source raster
                        strMsg = "Error: " & LogWriter.GetErrorStackText()
                        strTitle = "Cost Distance Calculation Error"
                        bCancel = False
                        Call LogWriter.ETR_WriteLogEntry(strMsg, strTitle, bCancel)
                        Return False
                    End If

                    'Incrementally calculate the cost distance rasters
                    bSuccess = ETR_CostDistanceSInc(outRaster, tmpRaster, dMaxCost, frmProg)

                    ' A successful relaxation returns True at once. Otherwise bSuccess, which is
                    ' then False, is assigned below.
                    If (bSuccess = True) Then
                        Return True
                    End If
                End If

                ETR_CostDistanceSource = bSuccess

            Catch excep As Exception
                ' Exceptions are logged under the same title as the geometry error.
                strMsg = excep.Message & LogWriter.GetErrorStackText()
                strTitle = "Cost Distance Calculation Error"
                bCancel = False
                Call LogWriter.ETR_WriteLogEntry(strMsg, strTitle, bCancel)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Relaxes gridDistance with no cost raster. A step from a cell costs that cell's gridCost
        ''' value times the step length times dCellSize. A neighbour whose distance is filled or
        ''' lowered also takes the origin's gridCost value, so each reached cell carries the cost of
        ''' the source whose path won, and later steps from it use that cost. No cell acts as a
        ''' barrier, since no cost no-data value is tested. Rounds of four sweeps repeat until one
        ''' changes nothing.
        ''' </summary>
        Function ETR_CostDistanceS(ByRef gridDistance() As Single, ByRef gridCost() As Single, _
                                    ByVal dNodata As Double, _
                                    ByVal iWidth As Integer, ByVal iHeight As Integer, _
                                    ByVal dCellSize As Double, ByVal dMaxCost As Double, _
                                    ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Calculates cost distance from source
            '*****************************************************
            Dim bMakePass As Boolean
            Dim iPass, i, row, col, iii As Integer
            Dim gCost, gDist, newDist As Single
            Dim iStep As Integer
            Dim x, y As Integer

            Try
                If Not (frmProg Is Nothing) Then
                    frmProg.initStep("Calculating cost weighted distance", "", 0, 10, 1)
                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                bMakePass = False
                iPass = 0

                Do
                    bMakePass = False
                    iPass = iPass + 1

                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    'Pass one from top left to bottom right
                    For row = 0 To (iHeight - 1)
                        For col = 0 To (iWidth - 1)
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            If (gDist < dMaxCost) Then      'if this source is within range, calculate distance, and see if any lower
                                ' As in the cost-raster routine, the no-data value may pass the
                                ' range test, so this test keeps unreached cells from spreading.
                                If (gDist <> dNodata) Then      'if we have not passed no-distance areas, don't do anything
                                    gCost = gridCost(iii)       'first thing, get the origin cell's cost

                                    'check the cell to the left and above in turn
                                    For i = 0 To 3
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                'get the location of the neighbor
                                                iii = x + (y * iWidth)
                                                ' Example: a source at distance 0 with gCost 3, cell
                                                ' size 10 and a diagonal step gives 3 * 1.4142 * 10
                                                ' = 42.43. A straight step from that cell then adds
                                                ' 3 * 10 = 30, giving 72.43, because the cost came
                                                ' along.
                                                newDist = gDist + (gCost * kerDist(i)) * dCellSize
                                                If (newDist <= dMaxCost) Then
                                                    'if the neighbor is within range, assign the current distance value to it if (1) it has no distance value yet, or, (2) if this new distance is lower than its current distance value
                                                    If (gridDistance(iii) = dNodata) Then       'No distance value (Edge of the raster)
                                                        gridDistance(iii) = newDist             'Set the distance to the current distance  value
                                                        ' Copying the cost with the distance is what lets
                                                        ' one source's cost travel. If a lower offer from
                                                        ' another source later replaces this distance, the
                                                        ' cost is replaced with it.
                                                        gridCost(iii) = gCost       'Set the cost to the origin cell's cost
                                                        bMakePass = True                        'assure at least one more pass is needed
                                                    ElseIf (newDist < gridDistance(iii)) Then   'Has a distance, see if this is lower
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        bMakePass = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                        Next col
                    Next row

                    'Pass two from bottom right to top left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Reverse row-major sweep pushing to neighbours 4 to 7. The carried cost moves
                    ' with every change.
                    For row = (iHeight - 1) To 0 Step -1
                        For col = (iWidth - 1) To 0 Step -1
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodata) Then
                                    gCost = gridCost(iii)

                                    'check the cell to the right and below in turn
                                    For i = 4 To 7
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                newDist = gDist + (gCost * kerDist(i)) * dCellSize
                                                If (newDist <= dMaxCost) Then
                                                    If (gridDistance(iii) = dNodata) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        bMakePass = True
                                                    ElseIf (newDist < gridDistance(iii)) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        bMakePass = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                        Next col
                    Next row

                    'Pass 3 from top right to bottom left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Right-to-left column sweep, each column top to bottom, pushing to neighbours
                    ' 2 to 5.
                    For col = (iWidth - 1) To 0 Step -1
                        For row = 0 To (iHeight - 1)
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodata) Then
                                    gCost = gridCost(iii)

                                    'check the cell to the upper right and the right in turn
                                    For i = 2 To 5
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                newDist = gDist + (gCost * kerDist(i)) * dCellSize
                                                If (newDist <= dMaxCost) Then
                                                    If (gridDistance(iii) = dNodata) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        bMakePass = True
                                                    ElseIf (newDist < gridDistance(iii)) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        bMakePass = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                        Next row
                    Next col


                    'Pass four from bottom left to top right
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Left-to-right column sweep, each column bottom to top, pushing to neighbours
                    ' 6 to 9.
                    For col = 0 To (iWidth - 1)
                        For row = (iHeight - 1) To 0 Step -1
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodata) Then
                                    gCost = gridCost(iii)

                                    'check the cell to the upper left and the upper in turn
                                    For i = 6 To 9
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                newDist = gDist + (gCost * kerDist(i)) * dCellSize
                                                If (newDist <= dMaxCost) Then
                                                    If (gridDistance(iii) = dNodata) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        bMakePass = True
                                                    ElseIf (newDist < gridDistance(iii)) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        bMakePass = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                        Next row
                    Next col
                Loop Until (bMakePass = False)

                'assign success, and exit
                ETR_CostDistanceS = True

            Catch excep As Exception
                ' gridDistance and gridCost may both be partly updated. The caller writes nothing
                ' when False comes back.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Source Cost Distance Grid Error", False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Disk-based counterpart of ETR_CostDistanceS. distRaster holds distances and costRaster
        ''' the carried costs, and both are read and written back strip by strip. Sizes come from
        ''' costRaster, so the two must match. Because the carried costs change during the run,
        ''' costRaster is working state here rather than an input left unchanged.
        ''' </summary>
        Function ETR_CostDistanceSInc(ByRef distRaster As clsRaster, ByRef costRaster As clsRaster, ByVal dMaxCost As Double, ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Uses the incremental approach for large grids
            '*****************************************************
            Dim iPass, i, row, col, iii As Integer
            Dim gCostW(0) As Single
            Dim gDistW(0) As Single
            Dim gCost, gDist, newDist As Single
            Dim iStep As Integer
            Dim x, y As Integer
            Dim bFoundBetter As Boolean
            Dim dNodataCost, dNodataDist As Double


            'Loop variables
            Dim iWidth, iHeight, iDiv, iDivX As Integer
            Dim yBuff, yMax, yLoop, yOffset As Integer
            Dim xBuff, xMax, xLoop, xOffset As Integer
            Dim cSizeRaster As Double

            Try
                If Not (frmProg Is Nothing) Then
                    frmProg.initStep("Calculating cost weighted distance", "", 0, 10, 1)
                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                'Precalculate values and read info
                iWidth = costRaster.sizeX
                iHeight = costRaster.sizeY
                dNodataDist = distRaster.bandList.Item(0).noDataValue
                dNodataCost = costRaster.bandList.Item(0).noDataValue
                cSizeRaster = distRaster.cellSize

                'Determine block heights and widths
                iDiv = (4 * 1024 * 1024) \ iWidth
                yMax = iHeight \ iDiv + 1
                iDivX = (4 * 1024 * 1024) \ iHeight
                xMax = iWidth \ iDivX + 1

                bFoundBetter = False
                iPass = 0

                'Loop
                Do

                    bFoundBetter = False
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    'Pass one from top left to bottom right
                    For yLoop = 0 To (yMax - 1)
                        yOffset = yLoop * iDiv
                        yBuff = iDiv + 1
                        'Make sure the height is adjusted
                        If (yOffset + yBuff) > (iHeight) Then
                            yBuff = iHeight - yOffset
                        End If

                        'Read the dist and cost rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        GC.Collect()
                        ReDim gCostW(iWidth * yBuff - 1)
                        ReDim gDistW(iWidth * yBuff - 1)

                        costRaster.readBlock(0, yOffset, iWidth, yBuff, gCostW)
                        ' Distance and cost buffers come from the same window, so index iii names
                        ' the same cell in both.
                        distRaster.readBlock(0, yOffset, iWidth, yBuff, gDistW)

                        'Process the cells
                        For row = 0 To (yBuff - 1)
                            For col = 0 To (iWidth - 1)
                                iii = col + (row * iWidth)
                                gDist = gDistW(iii)

                                'if this cell's distance is within range, calculate its neighbor's distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the left and above in turn
                                        For i = 0 To 3
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (iWidth - 1)) Then
                                                If (y >= 0) And (y <= (yBuff - 1)) Then
                                                    'get the location of the neighbor
                                                    iii = x + (y * iWidth)
                                                    ' No cost raster value is blended in. The step uses
                                                    ' only the origin's carried cost, as in the
                                                    ' in-memory routine.
                                                    newDist = gDist + (gCost * kerDist(i)) * cSizeRaster
                                                    If (newDist <= dMaxCost) Then
                                                        If (gDistW(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                            gDistW(iii) = newDist             'Set the distance to the current distance  value
                                                            ' The carried cost is updated in the strip buffer.
                                                            ' It reaches disk with the distances when the strip
                                                            ' is written back.
                                                            gCostW(iii) = gCost
                                                            bFoundBetter = True                       'assure another run is done
                                                        ElseIf (newDist < gDistW(iii)) Then   'Has a distance, see if this is lower
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            bFoundBetter = True                       'assure another run is done
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next col
                        Next row

                        'Write to disk
                        distRaster.writeBlock(0, yOffset, iWidth, yBuff, gDistW)
                        ' Costs are written back with distances, so the shared border row gives
                        ' the next strip both values.
                        costRaster.writeBlock(0, yOffset, iWidth, yBuff, gCostW)
                    Next yLoop

                    'Pass two from bottom right to top left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Bottom-up strip order for the reverse sweep, so changes cross upward through
                    ' the shared row.
                    For yLoop = (yMax - 1) To 0 Step -1
                        yOffset = yLoop * iDiv
                        yBuff = iDiv + 1
                        'Make sure the height is adjusted
                        If (yOffset + yBuff) > iHeight Then
                            yBuff = iHeight - yOffset
                        End If

                        'Read the dist and cost rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        GC.Collect()
                        ReDim gCostW(iWidth * yBuff - 1)
                        ReDim gDistW(iWidth * yBuff - 1)

                        costRaster.readBlock(0, yOffset, iWidth, yBuff, gCostW)
                        distRaster.readBlock(0, yOffset, iWidth, yBuff, gDistW)

                        For row = (yBuff - 1) To 0 Step -1
                            For col = (iWidth - 1) To 0 Step -1
                                iii = col + (row * iWidth)

                                'get the distance
                                gDist = gDistW(iii)

                                'If this cell's distance is within range, calculate its neighbor's distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the right and below
                                        For i = 4 To 7
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (iWidth - 1)) Then
                                                If (y >= 0) And (y <= (yBuff - 1)) Then
                                                    iii = x + (y * iWidth)
                                                    newDist = gDist + (gCost * kerDist(i)) * cSizeRaster
                                                    If (newDist <= dMaxCost) Then
                                                        If (gDistW(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                            gDistW(iii) = newDist             'Set the distance to the current distance  value
                                                            gCostW(iii) = gCost
                                                            bFoundBetter = True                       'assure another run is done
                                                        ElseIf (newDist < gDistW(iii)) Then   'Has a distance, see if this is lower
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            bFoundBetter = True                       'assure another run is done
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next col
                        Next row

                        'Write to disk
                        distRaster.writeBlock(0, yOffset, iWidth, yBuff, gDistW)
                        costRaster.writeBlock(0, yOffset, iWidth, yBuff, gCostW)
                    Next yLoop

                    'Pass 3 from top right to bottom left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column strips from the right for sweep three. Each shares its first column
                    ' with the strip to its left.
                    For xLoop = (xMax - 1) To 0 Step -1
                        xOffset = xLoop * iDivX
                        xBuff = iDivX + 1
                        'Make sure the width is adjusted
                        If (xOffset + xBuff) > iWidth Then
                            xBuff = iWidth - xOffset
                        End If

                        'Read the dist and cost rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        GC.Collect()
                        ReDim gCostW(iHeight * xBuff - 1)
                        ReDim gDistW(iHeight * xBuff - 1)

                        costRaster.readBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        distRaster.readBlock(xOffset, 0, xBuff, iHeight, gDistW)

                        For col = (xBuff - 1) To 0 Step -1
                            For row = 0 To (iHeight - 1)
                                ' Strip-local index with row length xBuff, the width of this
                                ' column strip.
                                iii = col + (row * xBuff)
                                gDist = gDistW(iii)

                                'If this is within range, go find its neighbor's distance, and see if any better
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)           'first get the value of the cost for the origin cell

                                        'check the cell to the upper right and the right in turn
                                        For i = 2 To 5
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (xBuff - 1)) Then
                                                If (y >= 0) And (y <= (iHeight - 1)) Then
                                                    iii = x + (y * xBuff)
                                                    newDist = gDist + (gCost * kerDist(i)) * cSizeRaster
                                                    If (newDist <= dMaxCost) Then
                                                        If (gDistW(iii) = dNodataDist) Then
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            bFoundBetter = True
                                                        ElseIf (newDist < gDistW(iii)) Then
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            bFoundBetter = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next row
                        Next col

                        'Write to disk
                        distRaster.writeBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        ' Both rasters are updated for the whole column strip before the next one
                        ' is read.
                        costRaster.writeBlock(xOffset, 0, xBuff, iHeight, gCostW)
                    Next xLoop

                    'Pass 4 from bottom left to top right
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column strips from the left for sweep four, whose pushes go right.
                    For xLoop = 0 To (xMax - 1)
                        xOffset = xLoop * iDivX
                        xBuff = iDivX + 1
                        'Make sure the width is adjusted
                        If (xOffset + xBuff) > iWidth Then
                            xBuff = iWidth - xOffset
                        End If

                        'Read the dist and cost rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        GC.Collect()
                        ReDim gCostW(iHeight * xBuff - 1)
                        ReDim gDistW(iHeight * xBuff - 1)

                        costRaster.readBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        distRaster.readBlock(xOffset, 0, xBuff, iHeight, gDistW)

                        For col = 0 To (xBuff - 1)
                            For row = (iHeight - 1) To 0 Step -1
                                iii = col + (row * xBuff)
                                gDist = gDistW(iii)

                                'if this is within range, calculate distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the upper left and the upper in turn
                                        For i = 6 To 9
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (xBuff - 1)) Then
                                                If (y >= 0) And (y <= (iHeight - 1)) Then
                                                    iii = x + (y * xBuff)
                                                    newDist = gDist + (gCost * kerDist(i)) * cSizeRaster
                                                    If (newDist <= dMaxCost) Then
                                                        If (gDistW(iii) = dNodataDist) Then
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            bFoundBetter = True                       'assure another run is done
                                                        ElseIf (newDist < gDistW(iii)) Then
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            bFoundBetter = True                       'assure another run is done
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next row
                        Next col

                        'Write to disk
                        distRaster.writeBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        ' Last write of the round. The loop then ends only if no strip reported a
                        ' change.
                        costRaster.writeBlock(xOffset, 0, xBuff, iHeight, gCostW)
                    Next xLoop
                Loop Until (bFoundBetter = False)

                'clear memory
                ReDim gCostW(0)
                ReDim gDistW(0)
                GC.Collect()

                'assign success, and exit
                ETR_CostDistanceSInc = True

            Catch excep As Exception
                ' Both rasters may hold partly relaxed values when False is returned.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Source Cost Distance Incremental Error", False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Computes allocation labels from point sources that each carry a cost, with distances
        ''' relaxed as in ETR_CostDistanceS. Points are read with inLayer.valueField and
        ''' sWeightField. allocRaster's current integers are the starting labels. Only point layers
        ''' are accepted. In memory, the labels are written back in one block. Otherwise two
        ''' temporary Float32 rasters hold distances and carried costs while allocRaster is edited
        ''' on disk.
        ''' </summary>
        Function ETR_CostAllocationSource(ByRef inLayer As clsLayer, ByRef allocRaster As clsRaster, ByVal sWeightField As String, _
                                          ByVal dMaxCost As Double, _
                                          ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Calculates the cost allocation raster from a weighted point source layer
            '*****************************************************

            Dim bSuccess As Boolean
            Dim gridCost(0) As Single
            Dim gridDistance(0) As Single
            Dim iAllocTemp(0) As Integer
            Dim iWidth, iHeight As Integer
            Dim dNodata, dNodataAlloc, cSize As Double
            Dim dNodataCost As Double
            Dim tmpXYZ() As clsXYZt
            Dim lyrType As wkbGeometryType
            Dim strPath As String
            Dim strFName, strFName1, strFName2, strFName3 As String
            Dim dtRaster As DataType
            Dim dtRaster1 As DataType
            Dim tmpRaster As clsRaster
            Dim tmpCostRaster As clsRaster
            Dim strMsg, strTitle As String
            Dim bCancel As Boolean

            Try
                'Initialize maximum cost if it is not set
                If (dMaxCost = 0) Then
                    ' As in ETR_CostDistanceSource, a dMaxCost of 0 lifts the limit.
                    dMaxCost = Single.MaxValue
                End If

                'Get the dimensions for everything
                iWidth = allocRaster.sizeX
                iHeight = allocRaster.sizeY
                cSize = allocRaster.cellSize
                ' Distances use Single.MinValue as their no-data marker, independent of any
                ' raster's own no-data value.
                dNodata = Single.MinValue
                dNodataAlloc = allocRaster.bandList.Item(0).noDataValue
                ' Passed to the seeding helper as the no-data value for costs. ETR_CostAllocS
                ' itself tests no cost no-data value.
                dNodataCost = Single.MinValue
                lyrType = inLayer.geometryType

                'Make the redimensions
                bSuccess = RasterFileTools.ETR_RedimSingle(gridDistance, iWidth, iHeight)
                If (bSuccess = True) Then
                    bSuccess = RasterFileTools.ETR_RedimSingle(gridCost, iWidth, iHeight)
                    If (bSuccess = True) Then
                        bSuccess = RasterFileTools.ETR_RedimInteger(iAllocTemp, iWidth, iHeight)
                        If (bSuccess = True) Then
                            'Read the allocation raster
                            bSuccess = allocRaster.readBlock(0, 0, iWidth, iHeight, iAllocTemp)

                            'Initialize the distance raster
                            If (bSuccess = True) Then
                                ' Distances are filled with the marker, so only seeded cells start
                                ' as reached. gridCost is neither read nor filled before seeding.
                                bSuccess = RasterFileTools.ETR_InitSingle(gridDistance, dNodata)
                            End If
                        End If
                    End If
                End If

                If (bSuccess = True) Then
                    'source-based cost allocation...
                    If (lyrType = wkbGeometryType.wkbPoint) Or (lyrType = wkbGeometryType.wkbPoint25D) Then
                        ' Unlike ETR_CostDistanceSource, inLayer.valueField comes before the
                        ' weight field here.
                        tmpXYZ = VectorRasterizer.ETR_PointsToCellsW(inLayer.hLayer, allocRaster, inLayer.valueField, sWeightField)
                        If Not (tmpXYZ Is Nothing) AndAlso (tmpXYZ.Length > 0) Then
                            ' Receives labels, distances and costs together, with the
                            ' Single.MinValue marker for costs.
                            bSuccess = ETR_CostDistGridT(tmpXYZ, gridDistance, iAllocTemp, gridCost, iWidth, dNodataCost)
                        End If
                    Else
                        'Error, point based source raster
                        strMsg = "Error: " & LogWriter.GetErrorStackText()
                        strTitle = "Cost Allocation Calculation Error"
                        bCancel = False
                        Call LogWriter.ETR_WriteLogEntry(strMsg, strTitle, bCancel)
                        Return False
                    End If

                    'Run cost allocation distance algorithm
                    bSuccess = ETR_CostAllocS(iAllocTemp, gridDistance, gridCost, dNodata, iWidth, iHeight, _
                                              cSize, dMaxCost, frmProg)

                    'Did it succeed
                    If (bSuccess = True) Then
                        'Release memory
                        gridCost = Nothing
                        ' Only labels are written. Distances and carried costs are released first.
                        gridDistance = Nothing

                        'Write changes to its disk
                        bSuccess = allocRaster.WriteIntBlock(iAllocTemp)
                    End If
                Else
                    'If it doesn't exist, create temporary rasters and calculate the incremental source
                    ReDim gridDistance(0)
                    ReDim gridCost(0)
                    ' Disk path: all three arrays are shrunk so none of them stays allocated.
                    ReDim iAllocTemp(0)

                    'Create the temporary rasters
                    strPath = LogWriter.ETR_TempFolderPath()
                    strFName = RasterFileTools.ETR_GetTempRasterName("IDT", "")
                    strFName2 = strPath & "ET_" & strFName

                    dtRaster = DataType.GDT_Float32
                    tmpCostRaster = New clsRaster
                    ' First temporary Float32 raster in allocRaster's layout. It is later passed
                    ' in the cost position.
                    bSuccess = tmpCostRaster.createFromRaster(strFName2, allocRaster, dtRaster)

                    strFName1 = RasterFileTools.ETR_GetTempRasterName("IDT", "")
                    strFName3 = strPath & "ET_" & strFName1

                    dtRaster1 = DataType.GDT_Float32
                    tmpRaster = New clsRaster
                    ' Second temporary raster with its own generated name. It is passed in the
                    ' distance position.
                    bSuccess = tmpRaster.createFromRaster(strFName3, allocRaster, dtRaster1)

                    If (lyrType = wkbGeometryType.wkbPoint) Or (lyrType = wkbGeometryType.wkbPoint25D) Then
                        tmpXYZ = VectorRasterizer.ETR_PointsToCellsW(inLayer.hLayer, allocRaster, inLayer.valueField, sWeightField)
                        If Not (tmpXYZ Is Nothing) AndAlso (tmpXYZ.Length > 0) Then
                            ' tmpRaster takes the distance position and tmpCostRaster the cost
                            ' position, with labels going into allocRaster.
                            bSuccess = ETR_CostDistSourcesT(tmpXYZ, tmpRaster, allocRaster, tmpCostRaster)
                        End If
                    Else
                        'Error, point based source raster
                        strMsg = "Error: " & LogWriter.GetErrorStackText()
                        strTitle = "Cost Allocation Calculation Error"
                        bCancel = False
                        Call LogWriter.ETR_WriteLogEntry(strMsg, strTitle, bCancel)
                        ' Rejection happens after the temporary rasters were created, so they are
                        ' not used further on this path.
                        Return False
                    End If

                    'Incrementally calculate the cost allocation rasters
                    bSuccess = ETR_CostAllocSInc(allocRaster, tmpRaster, tmpCostRaster, dMaxCost, frmProg)
                End If

                ETR_CostAllocationSource = bSuccess

            Catch excep As Exception
                ' Same logging as the geometry error, under the allocation title.
                strMsg = excep.Message & LogWriter.GetErrorStackText()
                strTitle = "Cost Allocation Calculation Error"
                bCancel = False
                Call LogWriter.ETR_WriteLogEntry(strMsg, strTitle, bCancel)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Combines ETR_CostDistanceS with labels. On every fill or lowering, a neighbour takes the
        ''' new distance, the origin's carried cost and its label together. The argument order puts
        ''' gridAlloc first, unlike ETR_CostAllocR.
        ''' </summary>
        Function ETR_CostAllocS(ByRef gridAlloc() As Integer, ByRef gridDistance() As Single, ByRef gridCost() As Single, _
                                   ByVal dNodataDist As Double, _
                                ByVal iWidth As Integer, ByVal iHeight As Integer, _
                                ByVal dCellSize As Double, ByVal dMaxCost As Double, _
                                 ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Calculates cost allocation from source cell
            '*****************************************************
            Dim bMakePass As Boolean
            Dim iPass, i, row, col, iii As Integer
            Dim gAll As Integer
            Dim gCost, gDist, newDist As Single
            Dim iStep As Integer
            Dim x, y As Integer

            Try
                'Display the form
                If Not (frmProg Is Nothing) Then
                    frmProg.initStep("Calculating cost weighted distance", "", 0, 10, 1)
                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                bMakePass = False
                iPass = 0

                Do
                    bMakePass = False
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    'Pass one from top left to bottom right
                    For row = 0 To (iHeight - 1)
                        For col = 0 To (iWidth - 1)
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            ' The label is read before iii is reused for neighbour indexes.
                            gAll = gridAlloc(iii)
                            If (gDist < dMaxCost) Then      'if this source is within range, calculate distance, and see if any lower
                                If (gDist <> dNodataDist) Then      'if we have not passed no-distance areas, don't do anything
                                    gCost = gridCost(iii)       'first thing, get the origin cell's cost

                                    'check the cell to the left and above in turn
                                    For i = 0 To 3
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                'get the location of the neighbor
                                                iii = x + (y * iWidth)
                                                ' Example with cell size 1: a cell two straight
                                                ' steps from a source of cost 3 is offered 6, and
                                                ' four steps from a source of cost 1 is offered 4.
                                                ' It ends with the second source's label and a
                                                ' carried cost of 1.
                                                newDist = gDist + (gCost * kerDist(i)) * dCellSize
                                                If (newDist <= dMaxCost) Then
                                                    'if the neighbor is within range, assign the current distance value to it if (1) it has no distance value yet, or, (2) if this new distance is lower than its current distance value
                                                    If (gridDistance(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                        gridDistance(iii) = newDist             'Set the distance to the current distance  value
                                                        gridCost(iii) = gCost       'Set the cost to the origin cell's cost
                                                        ' Label, cost and distance are set together in every
                                                        ' branch of this routine, so they always describe
                                                        ' the same winning path.
                                                        gridAlloc(iii) = gAll
                                                        bMakePass = True                        'assure at least one more pass is needed
                                                    ElseIf (newDist < gridDistance(iii)) Then   'Has a distance, see if this is lower
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        gridAlloc(iii) = gAll
                                                        bMakePass = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                        Next col
                    Next row

                    'Pass two from bottom right to top left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Reverse row-major sweep. All three arrays are updated on each change.
                    For row = (iHeight - 1) To 0 Step -1
                        For col = (iWidth - 1) To 0 Step -1
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            gAll = gridAlloc(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodataDist) Then
                                    gCost = gridCost(iii)

                                    'check the cell to the right and below in turn
                                    For i = 4 To 7
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                newDist = gDist + (gCost * kerDist(i)) * dCellSize
                                                If (newDist <= dMaxCost) Then
                                                    If (gridDistance(iii) = dNodataDist) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        gridAlloc(iii) = gAll
                                                        bMakePass = True
                                                    ElseIf (newDist < gridDistance(iii)) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        gridAlloc(iii) = gAll
                                                        bMakePass = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                        Next col
                    Next row


                    'Pass 3 from top right to bottom left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Right-to-left column sweep, each column top to bottom, neighbours 2 to 5.
                    For col = (iWidth - 1) To 0 Step -1
                        For row = 0 To (iHeight - 1)
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            gAll = gridAlloc(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodataDist) Then
                                    gCost = gridCost(iii)

                                    'check the cell to the upper right and the right in turn
                                    For i = 2 To 5
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                newDist = gDist + (gCost * kerDist(i)) * dCellSize
                                                If (newDist <= dMaxCost) Then
                                                    If (gridDistance(iii) = dNodataDist) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        gridAlloc(iii) = gAll
                                                        bMakePass = True
                                                    ElseIf (newDist < gridDistance(iii)) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        gridAlloc(iii) = gAll
                                                        bMakePass = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                        Next row
                    Next col

                    'Pass four from bottom left to top right
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Left-to-right column sweep, each column bottom to top, neighbours 6 to 9.
                    For col = 0 To (iWidth - 1)
                        For row = (iHeight - 1) To 0 Step -1
                            iii = col + (row * iWidth)
                            gDist = gridDistance(iii)
                            gAll = gridAlloc(iii)
                            If (gDist < dMaxCost) Then
                                If (gDist <> dNodataDist) Then
                                    gCost = gridCost(iii)

                                    'check the cell to the upper left and the upper in turn
                                    For i = 6 To 9
                                        x = col + kerR(i)
                                        y = row + kerD(i)
                                        If (x >= 0) And (x <= (iWidth - 1)) Then
                                            If (y >= 0) And (y <= (iHeight - 1)) Then
                                                iii = x + (y * iWidth)
                                                newDist = gDist + (gCost * kerDist(i)) * dCellSize
                                                If (newDist <= dMaxCost) Then
                                                    If (gridDistance(iii) = dNodataDist) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        gridAlloc(iii) = gAll
                                                        bMakePass = True
                                                    ElseIf (newDist < gridDistance(iii)) Then
                                                        gridDistance(iii) = newDist
                                                        gridCost(iii) = gCost
                                                        gridAlloc(iii) = gAll
                                                        bMakePass = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next i
                                End If
                            End If
                        Next row
                    Next col
                Loop Until (bMakePass = False)

                'assign success, and exit
                ETR_CostAllocS = True

            Catch excep As Exception
                ' All three arrays may be partly updated. The caller writes no labels on False.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Source Cost Allocation Grid Error", False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Disk-based counterpart of ETR_CostAllocS. For each strip, cost, distance and label
        ''' buffers are read from costRaster, distRaster and allocRaster, and all three are written
        ''' back. The parameter order puts allocRaster first, unlike ETR_CostAllocRInc. Sizes come
        ''' from costRaster, so all three rasters must match it.
        ''' </summary>
        Function ETR_CostAllocSInc(ByRef allocRaster As clsRaster, ByRef distRaster As clsRaster, ByRef costRaster As clsRaster, ByVal dMaxCost As Double, _
                                 ByRef frmProg As frmRun) As Boolean
            '*****************************************************
            'Uses the incremental approach for large grids (source-based layer)
            '*****************************************************

            Dim iPass, i, row, col, iii As Integer
            Dim gAll As Integer
            Dim gCostW(0) As Single
            Dim gDistW(0) As Single
            Dim iAllocW(0) As Integer
            Dim gCost, gDist, newDist As Single
            Dim iStep As Integer
            Dim x, y As Integer
            Dim bFoundBetter As Boolean
            Dim dNodataCost, dNodataDist, dNodataAlloc As Double


            'Loop variables
            Dim iWidth, iHeight, iDiv, iDivX As Integer
            Dim yBuff, yMax, yLoop, yOffset As Integer
            Dim xBuff, xMax, xLoop, xOffset As Integer
            Dim cSizeRaster As Double


            Try
                'Display the form
                If Not (frmProg Is Nothing) Then
                    frmProg.initStep("Calculating cost weighted distance", "", 0, 10, 1)
                    frmProg.Show()
                    System.Windows.Forms.Application.DoEvents()
                End If

                'Precalculate values and read info
                iWidth = costRaster.sizeX
                iHeight = costRaster.sizeY
                dNodataDist = distRaster.bandList.Item(0).noDataValue
                ' The cost raster's no-data value is read here, but the step test below checks no
                ' cost no-data value.
                dNodataCost = costRaster.bandList.Item(0).noDataValue
                dNodataAlloc = allocRaster.bandList.Item(0).noDataValue
                cSizeRaster = distRaster.cellSize

                'Determine block heights and widths
                iDiv = (4 * 1024 * 1024) \ iWidth
                yMax = iHeight \ iDiv + 1
                iDivX = (4 * 1024 * 1024) \ iHeight
                xMax = iWidth \ iDivX + 1

                bFoundBetter = False
                iPass = 0

                'Loop
                Do

                    bFoundBetter = False
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    'Pass one from top left to bottom right
                    For yLoop = 0 To (yMax - 1)
                        yOffset = yLoop * iDiv
                        yBuff = iDiv + 1
                        'Make sure the height is adjusted
                        If (yOffset + yBuff) > (iHeight) Then
                            yBuff = iHeight - yOffset
                        End If

                        'Read the dist, cost and allocation rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        ReDim iAllocW(0)
                        GC.Collect()
                        ReDim gCostW(iWidth * yBuff - 1)
                        ReDim gDistW(iWidth * yBuff - 1)
                        ' Three buffers per strip, all sized iWidth * yBuff, are resized together.
                        ReDim iAllocW(iWidth * yBuff - 1)

                        costRaster.readBlock(0, yOffset, iWidth, yBuff, gCostW)
                        distRaster.readBlock(0, yOffset, iWidth, yBuff, gDistW)
                        ' All three buffers are read for the same window, so iii names the same
                        ' cell in each.
                        allocRaster.readBlock(0, yOffset, iWidth, yBuff, iAllocW)

                        'Process the cells
                        For row = 0 To (yBuff - 1)
                            For col = 0 To (iWidth - 1)
                                iii = col + (row * iWidth)

                                'get the distance and allocation for the cell
                                gDist = gDistW(iii)
                                gAll = iAllocW(iii)
                                'If this cell's distance is within range, calculate its neighbor's distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the left and above in turn
                                        For i = 0 To 3
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (iWidth - 1)) Then
                                                ' Rows are bounded by the strip. Distance, cost and
                                                ' label cross into the next strip only through the
                                                ' shared row.
                                                If (y >= 0) And (y <= (yBuff - 1)) Then
                                                    'get the location of the neighbor
                                                    iii = x + (y * iWidth)
                                                    ' The step uses the origin's carried cost from the
                                                    ' strip buffer, as in the in-memory routine.
                                                    newDist = gDist + (gCost * kerDist(i)) * cSizeRaster
                                                    If (newDist <= dMaxCost) Then
                                                        If (gDistW(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                            gDistW(iii) = newDist                     'Set the distance to the current distance  value
                                                            gCostW(iii) = gCost
                                                            iAllocW(iii) = gAll                       'Set the allocation to the current cell's allocation
                                                            bFoundBetter = True                       'assure another run is done
                                                        ElseIf (newDist < gDistW(iii)) Then   'Has a distance, see if this is lower
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            iAllocW(iii) = gAll
                                                            bFoundBetter = True                       'assure another run is done
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next col
                        Next row

                        'Write to disk
                        distRaster.writeBlock(0, yOffset, iWidth, yBuff, gDistW)
                        ' Carried costs are written back after distances.
                        costRaster.writeBlock(0, yOffset, iWidth, yBuff, gCostW)
                        ' Labels are written last. All three are on disk before the next strip,
                        ' which shares a row, is read.
                        allocRaster.writeBlock(0, yOffset, iWidth, yBuff, iAllocW)
                    Next yLoop

                    'Pass two from bottom right to top left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Bottom-up strip order for the reverse sweep, matching its upward pushes.
                    For yLoop = (yMax - 1) To 0 Step -1
                        yOffset = yLoop * iDiv
                        yBuff = iDiv + 1
                        'Make sure the height is adjusted
                        If (yOffset + yBuff) > iHeight Then
                            yBuff = iHeight - yOffset
                        End If

                        'Read the dist, cost and allocation rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        ReDim iAllocW(0)
                        GC.Collect()
                        ReDim gCostW(iWidth * yBuff - 1)
                        ReDim gDistW(iWidth * yBuff - 1)
                        ReDim iAllocW(iWidth * yBuff - 1)

                        costRaster.readBlock(0, yOffset, iWidth, yBuff, gCostW)
                        distRaster.readBlock(0, yOffset, iWidth, yBuff, gDistW)
                        allocRaster.readBlock(0, yOffset, iWidth, yBuff, iAllocW)

                        For row = (yBuff - 1) To 0 Step -1
                            For col = (iWidth - 1) To 0 Step -1
                                iii = col + (row * iWidth)

                                'get the distance and allocation
                                gDist = gDistW(iii)
                                gAll = iAllocW(iii)
                                'If this cell's distance is within range, calculate its neighbor's distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the right and below
                                        For i = 4 To 7
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (iWidth - 1)) Then
                                                If (y >= 0) And (y <= (yBuff - 1)) Then
                                                    iii = x + (y * iWidth)
                                                    newDist = gDist + (gCost * kerDist(i)) * cSizeRaster
                                                    If (newDist <= dMaxCost) Then
                                                        If (gDistW(iii) = dNodataDist) Then       'No distance value (Edge of the raster)
                                                            gDistW(iii) = newDist             'Set the distance to the current distance  value
                                                            gCostW(iii) = gCost
                                                            iAllocW(iii) = gAll         'Set the allocation to the current cell's allocation
                                                            bFoundBetter = True                       'assure another run is done
                                                        ElseIf (newDist < gDistW(iii)) Then   'Has a distance, see if this is lower
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            iAllocW(iii) = gAll
                                                            bFoundBetter = True                       'assure another run is done
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next col
                        Next row

                        'Write to disk
                        distRaster.writeBlock(0, yOffset, iWidth, yBuff, gDistW)
                        costRaster.writeBlock(0, yOffset, iWidth, yBuff, gCostW)
                        allocRaster.writeBlock(0, yOffset, iWidth, yBuff, iAllocW)
                    Next yLoop

                    'Pass 3 from top right to bottom left
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column strips from the right for sweep three. Each shares its first column
                    ' with the strip to its left.
                    For xLoop = (xMax - 1) To 0 Step -1
                        xOffset = xLoop * iDivX
                        xBuff = iDivX + 1
                        'Make sure the width is adjusted
                        If (xOffset + xBuff) > iWidth Then
                            xBuff = iWidth - xOffset
                        End If

                        'Read the dist, cost and allocation rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        ReDim iAllocW(0)
                        GC.Collect()
                        ReDim gCostW(iHeight * xBuff - 1)
                        ReDim gDistW(iHeight * xBuff - 1)
                        ReDim iAllocW(iHeight * xBuff - 1)

                        costRaster.readBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        distRaster.readBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        allocRaster.readBlock(xOffset, 0, xBuff, iHeight, iAllocW)

                        For col = (xBuff - 1) To 0 Step -1
                            For row = 0 To (iHeight - 1)
                                ' Strip-local index with row length xBuff, used for all three
                                ' buffers.
                                iii = col + (row * xBuff)
                                gDist = gDistW(iii)
                                gAll = iAllocW(iii)
                                'If this is within range, go find its neighbor's distance, and see if any better
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)           'first get the value of the cost for the origin cell

                                        'check the cell to the upper right and the right in turn
                                        For i = 2 To 5
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (xBuff - 1)) Then
                                                If (y >= 0) And (y <= (iHeight - 1)) Then
                                                    iii = x + (y * xBuff)
                                                    newDist = gDist + (gCost * kerDist(i)) * cSizeRaster
                                                    If (newDist <= dMaxCost) Then
                                                        If (gDistW(iii) = dNodataDist) Then
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            iAllocW(iii) = gAll                      'Set the allocation to the current cell's allocation
                                                            bFoundBetter = True
                                                        ElseIf (newDist < gDistW(iii)) Then
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            iAllocW(iii) = gAll                      'Set the allocation to the current cell's allocation
                                                            bFoundBetter = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next row
                        Next col

                        'Write to disk
                        distRaster.writeBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        ' Costs and labels for the column strip follow the distances to disk.
                        costRaster.writeBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        allocRaster.writeBlock(xOffset, 0, xBuff, iHeight, iAllocW)
                    Next xLoop

                    'Pass 4 from bottom left to top right
                    iPass = iPass + 1
                    If Not (frmProg Is Nothing) Then
                        iStep = (iPass Mod 10) + 1
                        frmProg.updateProgress("Calculating cost weighted distance", "Pass", iStep)
                    End If

                    ' Column strips from the left for sweep four, whose pushes go right.
                    For xLoop = 0 To (xMax - 1)
                        xOffset = xLoop * iDivX
                        xBuff = iDivX + 1
                        'Make sure the width is adjusted
                        If (xOffset + xBuff) > iWidth Then
                            xBuff = iWidth - xOffset
                        End If

                        'Read the dist, cost and allocation rasters
                        ReDim gCostW(0)
                        ReDim gDistW(0)
                        ReDim iAllocW(0)
                        GC.Collect()
                        ReDim gCostW(iHeight * xBuff - 1)
                        ReDim gDistW(iHeight * xBuff - 1)
                        ReDim iAllocW(iHeight * xBuff - 1)

                        costRaster.readBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        distRaster.readBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        allocRaster.readBlock(xOffset, 0, xBuff, iHeight, iAllocW)

                        For col = 0 To (xBuff - 1)
                            For row = (iHeight - 1) To 0 Step -1
                                ' Strip-local index, columns left to right, rows from the bottom.
                                iii = col + (row * xBuff)
                                gDist = gDistW(iii)
                                gAll = iAllocW(iii)
                                'if this is within range, calculate distance, and see if any lower
                                If (gDist < dMaxCost) Then
                                    If (gDist <> CSng(dNodataDist)) Then
                                        gCost = gCostW(iii)       'first thing, get the origin cell's cost

                                        'check the cell to the upper left and the upper in turn
                                        For i = 6 To 9
                                            x = col + kerR(i)
                                            y = row + kerD(i)
                                            If (x >= 0) And (x <= (xBuff - 1)) Then
                                                If (y >= 0) And (y <= (iHeight - 1)) Then
                                                    iii = x + (y * xBuff)
                                                    newDist = gDist + (gCost * kerDist(i)) * cSizeRaster
                                                    If (newDist <= dMaxCost) Then
                                                        If (gDistW(iii) = dNodataDist) Then
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            iAllocW(iii) = gAll
                                                            bFoundBetter = True                       'assure another run is done
                                                        ElseIf (newDist < gDistW(iii)) Then
                                                            gDistW(iii) = newDist
                                                            gCostW(iii) = gCost
                                                            iAllocW(iii) = gAll
                                                            bFoundBetter = True                       'assure another run is done
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                    End If
                                End If
                            Next row
                        Next col

                        'Write to disk
                        distRaster.writeBlock(xOffset, 0, xBuff, iHeight, gDistW)
                        costRaster.writeBlock(xOffset, 0, xBuff, iHeight, gCostW)
                        ' The last label write of the round, before the loop tests bFoundBetter.
                        allocRaster.writeBlock(xOffset, 0, xBuff, iHeight, iAllocW)
                    Next xLoop
                Loop Until (bFoundBetter = False)


                'clear memory
                ReDim gCostW(0)
                ReDim gDistW(0)
                ReDim iAllocW(0)
                ' Buffers are shrunk and a collection is forced once the rounds end, as between
                ' strips.
                GC.Collect()
                ETR_CostAllocSInc = True

            Catch excep As Exception
                ' All three rasters may hold partly relaxed values when False is returned.
                LogWriter.ETR_WriteLogEntry(excep.Message & LogWriter.GetErrorStackText(), "Source Cost Allocation Incremental Error", False)
                Return False
            End Try

        End Function

    End Module
End Namespace
