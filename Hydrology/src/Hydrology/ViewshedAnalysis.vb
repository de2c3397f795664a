' Computes line-of-sight visibility over a raster elevation grid from observer points.
' ETR_ViewshedRaster turns a point layer into cells. For each observer it splits the grid into
' four blocks that meet at the observer, runs ETR_ViewshedSingle on each block, and adds the
' resulting 0/1 flags into the output raster, so each output cell counts the observers that see
' it. ETR_ViewshedSingle casts lines from the observer to two outer edges of its block and tracks
' the steepest terrain slope met so far, optionally lowering distant terrain with EarthCurv2.
' ETR_Viewshed_Next is a separate whole-grid pass that labels cells by square ring around one cell
' and links the first ring into a circular list of horizon points.
Namespace Hydrology
Module ViewshedAnalysis

    ''' <summary>
    ''' Returns False when rasterising the layer gives no cells, or on any exception; otherwise it
    ''' returns True once every observer has been processed. dOffB is the target height added to
    ''' each terrain cell, while each point's z is added to the terrain height under the observer.
    ''' </summary>
    Public Function ETR_ViewshedRaster(ByRef inLayer As DormeRia.clsLayer, ByRef inRaster As DormeRia.clsRaster, ByRef outRaster As DormeRia.clsRaster, ByVal dOffB As Double, _
                                     ByVal bCurv As Boolean, ByVal dRetraction As Double, _
                                     ByVal dRadio As Double, ByVal dCutOff As Double, _
                                     ByRef frmProg As DormeRia.frmRun) As Boolean

        ETR_ViewshedRaster = False
        Dim lProg As Integer
        Dim bResult As Boolean

        Try

            Dim inData(0) As Single
            Dim outData(0) As Byte
            Dim i As Integer
            Dim j As Integer
            Dim lStep As Integer

            lStep = 1
            Dim lLastUpdate As Integer
            lLastUpdate = 0

            ' get known points
            Dim sCells() As DormeRia.SamplePoint = Nothing
            ' For point input layer...
            If inLayer.geometryType = OSGeo.OGR.wkbGeometryType.wkbPoint Or inLayer.geometryType = OSGeo.OGR.wkbGeometryType.wkbPoint25D Then
                ' The cells are placed in outRaster's grid, and their x and y are then used
                ' directly as column and row in inRaster, which relies on both rasters sharing one
                ' grid.
                sCells = VectorRasterizer.ETR_PointsToCells(inLayer.hLayer, outRaster, inLayer.valueField, frmProg)
            End If

            ' A layer that is not point geometry leaves sCells as Nothing, so non-point input ends
            ' here with False before outRaster is touched.
            If sCells Is Nothing Then Return False
            If sCells.Length = 0 Then Return False

            ' clear output grid and initialise
            outRaster.FillAllCells(0, frmProg)

            ' Progress reporting is optional; with no form, every progress step below is skipped.
            If Not frmProg Is Nothing Then

                LogWriter.GetProgressBarSteps(100, lProg, lStep)

                frmProg.initStep(EmbeddedResources.fa(7423), EmbeddedResources.fa(7188), 0, lProg, lStep)
                frmProg.Show()
                ' DoEvents lets the form paint before the long loop starts.
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim iWidth As Integer
            Dim iHeight As Integer

            iWidth = inRaster.sizeX
            iHeight = inRaster.sizeY

            ' get inRaster no data value
            Dim dNoDataIn As Double
            dNoDataIn = inRaster.bandList(0).noDataValue

            ' get grid spacing from inRaster
            Dim dGridSpacing As Double
            dGridSpacing = inRaster.cellSize

            ' iterate through all found locations, obtaining viewshed from each in turn
            Dim lIndex As Long
            lIndex = 0
            For i = 0 To sCells.Length - 1
                If Not frmProg Is Nothing Then
                    ' Integer division gives the whole percent of observers finished; for 7 of 20
                    ' observers it is 700 \ 20 = 35.
                    lProg = lIndex * 100 \ sCells.Length

                    If lProg - lLastUpdate >= lStep Then
                        ' The shown value is snapped down to a multiple of lStep and redrawn only
                        ' after at least lStep percent has passed. With lStep 5, a jump from 10 to
                        ' 17 shows 15, and 18 is then skipped because 18 - 15 < 5.
                        lLastUpdate = (lProg \ lStep) * lStep
                        frmProg.updateProgress("", lLastUpdate.ToString & EmbeddedResources.fa(7400), lLastUpdate)
                    End If
                End If
                ' do each cell in sCells in turn

                Dim tmpCell As DormeRia.SamplePoint = sCells(i)

                Dim iX As Integer
                Dim iY As Integer
                Dim iWin As Integer
                Dim iHin As Integer

                ' upper left block
                iX = 0 : iY = 0
                ' Each observer is handled as four rectangular blocks that all contain its cell,
                ' with the observer at the block corner facing the rest of the grid. For a point
                ' at column 3, row 2 of a 10 by 8 grid, this upper-left block is 4 by 3 with the
                ' observer at its bottom-right corner.
                iWin = tmpCell.x + 1 : iHin = tmpCell.y + 1


                ' The buffers are resized to the block's cell count before reading. A failed
                ' resize skips this block and only logs the point index, so that observer's result
                ' lacks this quadrant.
                bResult = RasterFileTools.ETR_RedimSingle(inData, iWin, iHin)
                If bResult = True Then
                    bResult = RasterFileTools.ETR_RedimByte(outData, iWin, iHin)
                    If bResult = True Then
                        bResult = inRaster.readBlock(iX, iY, iWin, iHin, inData)

                        ' get height in this cell, add offset
                        Dim oZ As Single
                        Dim oCell As DormeRia.SamplePoint
                        ' This is the row-major index of the block's bottom-right cell, where the
                        ' observer sits: 3 + 2 * 4 = 11 in the 4 by 3 example.
                        oZ = inData(iWin - 1 + (iHin - 1) * iWin) + tmpCell.z
                        oCell = New DormeRia.SamplePoint(iWin - 1, iHin - 1, oZ)
                        ' bTop and bLeft tell ETR_ViewshedSingle which block edges to cast lines
                        ' to: here the top row and left column, the edges away from the observer.
                        bResult = ETR_ViewshedSingle(oCell, iWin, iHin, inData, outData, dOffB, _
                        dGridSpacing, dNoDataIn, bCurv, dRetraction, dRadio, dCutOff, True, True, frmProg)

                        ' add outData to outRaster
                        bResult = outRaster.readBlock(iX, iY, iWin, iHin, inData)
                        ' inData is reused as the accumulator. It now holds the current output
                        ' counts for the block, and adding the 0/1 flags raises by one every cell
                        ' this observer sees.
                        For j = 0 To inData.Length - 1
                            inData(j) = inData(j) + outData(j)
                        Next
                        ' Writing back the whole block keeps the counts from earlier observers,
                        ' because they were read in before the add.
                        bResult = outRaster.writeBlock(iX, iY, iWin, iHin, inData)
                    Else
                        LogWriter.ETR_WriteLogEntry(EmbeddedResources.fa(15474) & i, EmbeddedResources.fa(15541), False)
                    End If
                Else
                    LogWriter.ETR_WriteLogEntry(EmbeddedResources.fa(15474) & i, EmbeddedResources.fa(15541), False)
                End If

                ' upper right block
                iX = tmpCell.x : iY = 0
                ' The upper-right block starts at the observer's column and runs to the right
                ' edge. In the example it is 7 by 3, with the observer at column 0 of its bottom
                ' row, index (3 - 1) * 7 = 14.
                iWin = iWidth - tmpCell.x : iHin = tmpCell.y + 1
                bResult = RasterFileTools.ETR_RedimSingle(inData, iWin, iHin)
                If bResult = True Then
                    bResult = RasterFileTools.ETR_RedimByte(outData, iWin, iHin)
                    If bResult = True Then
                        bResult = inRaster.readBlock(iX, iY, iWin, iHin, inData)

                        ' get height in this cell, add offset
                        Dim oZ As Single
                        Dim oCell As DormeRia.SamplePoint
                        oZ = inData((iHin - 1) * iWin) + tmpCell.z
                        oCell = New DormeRia.SamplePoint(0, iHin - 1, oZ)
                        ' bLeft False makes ETR_ViewshedSingle zero this block's left column,
                        ' which is the observer's column already counted by the upper-left block.
                        bResult = ETR_ViewshedSingle(oCell, iWin, iHin, inData, outData, dOffB, _
                        dGridSpacing, dNoDataIn, bCurv, dRetraction, dRadio, dCutOff, True, False, frmProg)

                        ' add outData to outRaster
                        bResult = outRaster.readBlock(iX, iY, iWin, iHin, inData)
                        For j = 0 To inData.Length - 1
                            inData(j) = inData(j) + outData(j)
                        Next
                        bResult = outRaster.writeBlock(iX, iY, iWin, iHin, inData)
                    Else
                        LogWriter.ETR_WriteLogEntry(EmbeddedResources.fa(15474) & i, EmbeddedResources.fa(15541), False)
                    End If
                Else
                    LogWriter.ETR_WriteLogEntry(EmbeddedResources.fa(15474) & i, EmbeddedResources.fa(15541), False)
                End If

                ' lower left block
                iX = 0 : iY = tmpCell.y
                ' The lower-left block starts at the observer's row. In the example it is 4 by 6,
                ' with the observer at index 3 of its top row.
                iWin = tmpCell.x + 1 : iHin = iHeight - tmpCell.y
                bResult = RasterFileTools.ETR_RedimSingle(inData, iWin, iHin)
                If bResult = True Then
                    bResult = RasterFileTools.ETR_RedimByte(outData, iWin, iHin)
                    If bResult = True Then
                        bResult = inRaster.readBlock(iX, iY, iWin, iHin, inData)

                        ' get height in this cell, add offset
                        Dim oZ As Single
                        Dim oCell As DormeRia.SamplePoint
                        oZ = inData(iWin - 1) + tmpCell.z
                        oCell = New DormeRia.SamplePoint(iWin - 1, 0, oZ)
                        ' bTop False zeroes this block's top row, the observer's row already
                        ' counted by the upper-left block, so those shared cells are not added
                        ' twice.
                        bResult = ETR_ViewshedSingle(oCell, iWin, iHin, inData, outData, dOffB, _
                        dGridSpacing, dNoDataIn, bCurv, dRetraction, dRadio, dCutOff, False, True, frmProg)

                        ' add outData to outRaster
                        bResult = outRaster.readBlock(iX, iY, iWin, iHin, inData)
                        For j = 0 To inData.Length - 1
                            inData(j) = inData(j) + outData(j)
                        Next
                        bResult = outRaster.writeBlock(iX, iY, iWin, iHin, inData)
                    Else
                        LogWriter.ETR_WriteLogEntry(EmbeddedResources.fa(15474) & i, EmbeddedResources.fa(15541), False)
                    End If
                Else
                    LogWriter.ETR_WriteLogEntry(EmbeddedResources.fa(15474) & i, EmbeddedResources.fa(15541), False)
                End If

                ' lower right block
                iX = tmpCell.x : iY = tmpCell.y
                ' The lower-right block begins at the observer itself, so its cell is index 0.
                ' Both its top row and left column are zeroed, which leaves the observer cell
                ' counted only once, by the upper-left block.
                iWin = iWidth - tmpCell.x : iHin = iHeight - tmpCell.y
                bResult = RasterFileTools.ETR_RedimSingle(inData, iWin, iHin)
                If bResult = True Then
                    bResult = RasterFileTools.ETR_RedimByte(outData, iWin, iHin)
                    If bResult = True Then
                        bResult = inRaster.readBlock(iX, iY, iWin, iHin, inData)

                        ' get height in this cell, add offset
                        Dim oZ As Single
                        Dim oCell As DormeRia.SamplePoint
                        oZ = inData(0) + tmpCell.z
                        oCell = New DormeRia.SamplePoint(0, 0, oZ)
                        bResult = ETR_ViewshedSingle(oCell, iWin, iHin, inData, outData, dOffB, _
                        dGridSpacing, dNoDataIn, bCurv, dRetraction, dRadio, dCutOff, False, False, frmProg)

                        ' add outData to outRaster
                        bResult = outRaster.readBlock(iX, iY, iWin, iHin, inData)
                        For j = 0 To inData.Length - 1
                            inData(j) = inData(j) + outData(j)
                        Next
                        bResult = outRaster.writeBlock(iX, iY, iWin, iHin, inData)
                    Else
                        LogWriter.ETR_WriteLogEntry(EmbeddedResources.fa(15474) & i, EmbeddedResources.fa(15541), False)
                    End If
                Else
                    LogWriter.ETR_WriteLogEntry(EmbeddedResources.fa(15474) & i, EmbeddedResources.fa(15541), False)
                End If

                ' lIndex advances in step with i and only drives the progress percentage.
                lIndex = lIndex + 1
            Next

            ' True is returned even when blocks were skipped by failed resizes; those skips appear
            ' only in the log.
            Return True

        Catch ex As Exception
            ' An exception abandons the remaining observers, and counts already written to
            ' outRaster stay there.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads all of inRaster and builds a full-size output in which no-data input cells carry
    ''' outRaster's no-data value and all other cells start at 0. It then stamps each cell with the
    ''' number of the square ring around inCell that it lies on, and writes the whole grid back.
    ''' </summary>
    Public Function ETR_Viewshed_Next(ByVal inCell As DormeRia.SamplePoint, ByRef inRaster As DormeRia.clsRaster, ByRef outRaster As DormeRia.clsRaster, ByVal dOffB As Double, _
                                     ByVal bCurv As Boolean, ByVal dRetraction As Double, _
                                     ByVal dRadio As Double, ByVal dCutOff As Double) As Boolean
        Try

            Dim bResult As Boolean
            Dim maxSight As Integer
            Dim inData(0) As Single
            Dim outData(0) As Single
            Dim xRange As Integer
            Dim yRange As Integer


            Dim iWidth As Integer
            Dim iHeight As Integer
            iWidth = inRaster.sizeX
            iHeight = inRaster.sizeY

            ' get inRaster no data value
            Dim dNoDataIn As Double
            dNoDataIn = inRaster.bandList(0).noDataValue

            ' get no data value from outRaster
            Dim dNoDataOut As Double
            dNoDataOut = outRaster.bandList(0).noDataValue

            ' get grid spacing from inRaster
            Dim dGridSpacing As Double
            dGridSpacing = inRaster.cellSize

            ' calculate ranges
            xRange = iWidth - inCell.x
            ' The ranges reach only to the right and bottom edges, so maxSight is the larger of
            ' the distances from inCell to those two edges.
            yRange = iHeight - inCell.y


            ' don't take into account max distance
            If dCutOff = 0 Then
                ' Zero means no distance limit, so every cell then passes the capDist < dCutOff
                ' test.
                dCutOff = Double.MaxValue
            End If

            ' Both buffers hold the full grid, so memory use grows with width times height.
            bResult = RasterFileTools.ETR_RedimSingle(inData, iWidth, iHeight)
            If bResult = True Then
                bResult = RasterFileTools.ETR_RedimSingle(outData, iWidth, iHeight)
            End If

            If bResult = True Then
                bResult = inRaster.readBlock(0, 0, iWidth, iHeight, inData)

                If bResult = True Then

                    ' set no data
                    Dim i As Integer
                    ' The no-data value is stored as a Single.
                    For i = 0 To inData.Length - 1
                        ' The Single cell value is widened to Double for the comparison with the
                        ' no-data value.
                        If inData(i) = dNoDataIn Then
                            outData(i) = CSng(dNoDataOut)
                        Else
                            outData(i) = 0
                        End If
                    Next

                    ' max number of rings
                    maxSight = Math.Max(xRange, yRange)

                    ' starting cell
                    Dim lIndex As Integer
                    ' Row-major index of the start cell, the same layout used for every cell
                    ' below.
                    lIndex = inCell.x + inCell.y * iWidth

                    Dim dStartCellSouth As Double
                    dStartCellSouth = inData(lIndex)
                    ' now contains the height of the start cell

                    ' list of horizon points in order that they will be 'hit', starting with closest
                    ' but not includes start point or axis points
                    Dim hpList As List(Of DormeRia.clsHorPoint)
                    hpList = New List(Of DormeRia.clsHorPoint)
                    Dim firstHP As DormeRia.clsHorPoint
                    firstHP = Nothing

                    ' now to trace the square ring by ring (but not including ring 0 (start cell))
                    For r = 1 To maxSight
                        Dim ringCells As List(Of DormeRia.clsXY)
                        ringCells = RasterFileTools.GetSquareRingCells(inCell.x, inCell.y, iWidth, iHeight, r)
                        ' An empty or Nothing ring ends the outer loop, so rings after the first
                        ' one that returns no cells are never visited.
                        If ringCells Is Nothing Then Exit For
                        If ringCells.Count = 0 Then Exit For

                        ' for each cell on the current 'ring'
                        For Each pnt As DormeRia.clsXY In ringCells

                            ' get additional info about this cell
                            Dim cellIndex As Integer
                            cellIndex = pnt.x + pnt.y * iWidth
                            Dim cellHeight As Double
                            cellHeight = inData(cellIndex)

                            ' distance from Start point to this point
                            Dim hDist As Integer
                            Dim vDist As Integer
                            Dim capDist As Double
                            hDist = pnt.x - inCell.x
                            vDist = pnt.y - inCell.y
                            capDist = hDist * hDist + vDist * vDist
                            ' Ground distance is the cell offset scaled by cell size; a cell 3
                            ' right and 4 down with 10-unit cells is 5 * 10 = 50 away.
                            capDist = Math.Sqrt(capDist) * dGridSpacing

                            ' and its angle from the x axis
                            Dim dAngle As Double
                            dAngle = Math.Atan2(vDist, hDist)
                            ' Atan2 returns -pi to pi, and adding 2 pi maps the result onto 0 to 2
                            ' pi. A cell one row up (vDist -1, hDist 0) therefore gets 3 pi / 2
                            ' rather than -pi / 2.
                            If dAngle < 0 Then dAngle = dAngle + (2 * Math.PI)

                            ' slope at centre of this cell
                            Dim finalAngle As Double
                            If capDist = 0 Then
                                finalAngle = 0
                            ElseIf capDist < dCutOff Then
                                ' Slope is rise per ground unit from the start cell; a cell 20
                                ' higher and 50 away gives 0.4.
                                finalAngle = (cellHeight - dStartCellSouth) / capDist
                            End If

                            ' assign tmp horizon point for this point
                            If r = 1 Then
                                ' can't go into the start cell
                                Dim tmpHP As New DormeRia.clsHorPoint(pnt.x, pnt.y, cellHeight, finalAngle, dAngle)
                                ' Ring-1 cells become the initial horizon points, kept in the
                                ' order the ring list returns them.
                                hpList.Add(tmpHP)
                            Else
                                ' Find if we hit a horizon point
                                Dim foundHit As Boolean = False
                                ' From ring 2 on, each cell walks the circular list from firstHP.
                                ' It advances while its angle is below the next point's angle and
                                ' stops at the first point whose successor angle is not larger.
                                Dim currHP As DormeRia.clsHorPoint = firstHP
                                Do
                                    If dAngle < currHP.nextP.angle Then
                                        ' found it (or just missed it)
                                        currHP = currHP.nextP
                                    Else
                                        ' this is the one
                                        foundHit = True
                                    End If
                                Loop Until foundHit = True
                            End If
                            ' record that this cell is on zone r
                            outData(cellIndex) = r

                        Next


                        ' Linking waits until ring 1 is fully gathered, because the ring-2 search
                        ' needs firstHP and its nextP links in place.
                        If r = 1 Then
                            ' connect them up - to begin with there will always be eight!
                            For i = 0 To hpList.Count - 2
                                hpList(i).nextP = hpList(i + 1)
                            Next i
                            ' Closing the chain makes the list circular, so the search above can
                            ' wrap past the last point.
                            hpList(hpList.Count - 1).nextP = hpList(0)

                            ' connect prevs
                            For i = 1 To hpList.Count - 1
                                hpList(i).prevP = hpList(i - 1)
                            Next i
                            ' Pointing the first point back to the last completes the reverse
                            ' ring.
                            hpList(0).prevP = hpList(hpList.Count - 1)

                            ' now can start at 1st point, in a doubly-linked list
                            firstHP = hpList(0)
                        End If


                    Next

                    ' write enlarged data back to grid
                    bResult = outRaster.writeBlock(0, 0, iWidth, iHeight, outData)
                End If

            End If
            ' True is reported even when a resize or read failed and nothing was written; only an
            ' exception gives False.
            ETR_Viewshed_Next = True

        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Marks visible cells in one block by casting rasterised lines from the observer to each cell
    ''' of one horizontal and one vertical edge. inGrid and outGrid are row-major arrays of iWidth *
    ''' iHeight cells, and inCell gives the observer's block column, row and absolute eye height.
    ''' Returns False only on an exception.
    ''' </summary>
    Public Function ETR_ViewshedSingle(ByVal inCell As DormeRia.SamplePoint, ByVal iWidth As Integer, _
                                       ByVal iHeight As Integer, _
                                       ByRef inGrid() As Single, ByRef outGrid() As Byte, _
                                       ByVal dOffB As Double, ByVal dCellsize As Double, _
                                       ByVal dNoData As Double, ByVal bCurv As Boolean, _
                                       ByVal dRefraction As Double, ByVal dRadio As Double, _
                                       ByVal dCutOff As Double, ByVal bTop As Boolean, _
                                       ByVal bLeft As Boolean, _
                                       ByRef frmProg As DormeRia.frmRun) As Boolean

        Try

            Dim bResult As Boolean
            Dim lIndex As Integer
            Dim curvOffset As Double
            Dim hDist As Double ' horizontal distance

            Dim gridHeight As Double
            Dim lineSlope As Double
            Dim oldSlope As Double
            Dim finalSlope As Double

            Dim X As Integer
            Dim Y As Integer
            Dim Z As Single
            Dim T As Single
            Dim I As Integer

            Dim tmpHeight As Double
            Dim tmpArray() As DormeRia.clsXYZt
            Dim HOffIn As Single

            ' hDist stays 1 and is passed as EarthCurv2's MetersPerUnit, so the radius there is
            ' used unscaled.
            hDist = 1 ' eventually get from resolution

            ' don't take into account max distance
            If dCutOff = 0 Then
                ' Zero disables the distance limit.
                dCutOff = Double.MaxValue
            End If


            ' 1. set Surface Node Flags, record nodes on outside edge
            ' 2. calculate angles


            Dim ix As Integer
            Dim iy As Integer
            Dim iStartX As Integer
            Dim iStartY As Integer

            ' start site is the centre of the start cell
            iStartX = inCell.x
            iStartY = inCell.y
            ' HOffIn is the observer's absolute eye height, terrain plus point offset, as prepared
            ' by the caller.
            HOffIn = inCell.z

            ' the start cell is always visible
            outGrid(iStartX + iStartY * iWidth) = 1

            ' check top or bottom row of grid
            If bTop = True Then
                ' The lines end on the top row for blocks above the observer and on the bottom row
                ' for blocks below it.
                iy = 0
            Else
                iy = iHeight - 1
            End If


            ' and across edges
            For ix = 0 To iWidth - 1

                ' diag lines from start cell to each cell on edge
                tmpArray = VectorRasterizer.ETG_DrawCellLine(iStartX, iStartY, ix, iy, dCellsize)

                bResult = True
                ' Index 0 of the line is the observer's own cell, so the walk starts at 1. Each
                ' later entry gives a cell, its distance Z from the observer, and T, which widens
                ' that distance into the range Z - T to Z + T.
                For I = 1 To tmpArray.Length - 1
                    ' 0 is incell
                    X = tmpArray(I).x
                    Y = tmpArray(I).y
                    Z = tmpArray(I).z
                    T = tmpArray(I).t

                    ' the height of the grid at the lowest, leftmost point in this cell
                    lIndex = X + Y * iWidth
                    gridHeight = inGrid(lIndex)
                    ' No-data cells are marked not visible and skip the slope update, so they
                    ' neither block the view nor raise the horizon.
                    If gridHeight = dNoData Then
                        ' track no data, mark it as blank
                        outGrid(lIndex) = 0
                    Else
                        ' Calculate curvature offset
                        If bCurv = True Then
                            ' The curvature drop grows with the square of distance, lowering far
                            ' terrain so it blocks less.
                            curvOffset = EarthCurv2(Z, hDist, dRefraction, dRadio)
                        Else
                            curvOffset = 0
                        End If
                        ' Apply curvature offset
                        gridHeight = gridHeight - curvOffset
                        ' tmpHeight is the target height, terrain plus dOffB. The terrain slope
                        ' updates the horizon, while the raised target slope decides visibility.
                        tmpHeight = gridHeight + dOffB

                        ' Calculate slope line
                        ' percent slope
                        If Z = 0 Then
                            ' A zero-distance cell gets slope 0 but no visibility mark.
                            lineSlope = 0
                        ElseIf Z < dCutOff Then
                            If HOffIn > gridHeight Then
                                ' Both branches take the larger slope over distances Z - T to Z +
                                ' T. Below the observer the far distance gives the shallower drop,
                                ' and above it the near distance gives the steeper rise. For
                                ' HOffIn 100, terrain 90, Z 10 and T 0.5 this is -10 / 10.5, about
                                ' -0.95, rather than -10 / 9.5.
                                lineSlope = (gridHeight - HOffIn) / (Z + T)
                            Else
                                lineSlope = (gridHeight - HOffIn) / (Z - T)
                            End If
                            ' The same choice is made for the target height, so target and terrain
                            ' slopes are measured alike.
                            If HOffIn > tmpHeight Then
                                oldSlope = (tmpHeight - HOffIn) / (Z + T)
                            Else
                                oldSlope = (tmpHeight - HOffIn) / (Z - T)
                            End If
                            ' Compare Slope Line with Highest Slope Line
                            If I = 2 Then
                                ' At I = 2 the running maximum restarts from this cell's slope,
                                ' and the cell is marked visible.
                                finalSlope = lineSlope
                                outGrid(lIndex) = 1
                            Else
                                ' finalSlope is the steepest terrain slope met along this line,
                                ' including the current cell.
                                If lineSlope > finalSlope Then
                                    finalSlope = lineSlope
                                End If
                                ' A cell is visible when the slope to its raised target is at
                                ' least that maximum. With dOffB 0, this holds exactly when the
                                ' cell's own slope is at least every earlier slope on the line.
                                If oldSlope >= finalSlope Then
                                    outGrid(lIndex) = 1
                                Else
                                    ' Later lines through the same cell overwrite its mark, so the
                                    ' last line drawn through a cell decides its value.
                                    outGrid(lIndex) = 0
                                End If
                            End If
                        End If
                    End If

                Next I
            Next

            ' And for left or right edge
            If bLeft = True Then
                ' The vertical edge is the left column for blocks left of the observer and the
                ' right column otherwise.
                ix = 0
            Else
                ix = iWidth - 1
            End If

            ' This repeats the row-pass logic toward the vertical edge, so lines reach cells the
            ' row pass never crossed; the shared corner cell is cast to twice.
            For iy = 0 To iHeight - 1

                ' diag lines from start cell to each cell on edge
                tmpArray = VectorRasterizer.ETG_DrawCellLine(iStartX, iStartY, ix, iy, dCellsize)

                bResult = True
                For I = 1 To tmpArray.Length - 1
                    ' 0 is incell
                    X = tmpArray(I).x
                    Y = tmpArray(I).y
                    Z = tmpArray(I).z
                    T = tmpArray(I).t

                    ' the height of the grid at the lowest, leftmost point in this cell
                    lIndex = X + Y * iWidth
                    gridHeight = inGrid(lIndex)
                    If gridHeight = dNoData Then
                        ' track no data, mark it as blank
                        outGrid(lIndex) = 0
                    Else
                        ' Calculate curvature offset
                        If bCurv = True Then
                            curvOffset = EarthCurv2(Z, hDist, dRefraction, dRadio)
                        Else
                            curvOffset = 0
                        End If
                        ' Apply curvature offset
                        gridHeight = gridHeight - curvOffset
                        tmpHeight = gridHeight + dOffB

                        ' Calculate slope line
                        ' percent slope
                        If Z = 0 Then
                            lineSlope = 0
                        ElseIf Z < dCutOff Then
                            If HOffIn > gridHeight Then
                                lineSlope = (gridHeight - HOffIn) / (Z + T)
                            Else
                                lineSlope = (gridHeight - HOffIn) / (Z - T)
                            End If
                            If HOffIn > tmpHeight Then
                                oldSlope = (tmpHeight - HOffIn) / (Z + T)
                            Else
                                oldSlope = (tmpHeight - HOffIn) / (Z - T)
                            End If
                            ' Compare Slope Line with Highest Slope Line
                            If I = 2 Then
                                finalSlope = lineSlope
                                outGrid(lIndex) = 1
                            Else
                                If lineSlope > finalSlope Then
                                    finalSlope = lineSlope
                                End If
                                If oldSlope >= finalSlope Then
                                    outGrid(lIndex) = 1
                                Else
                                    outGrid(lIndex) = 0
                                End If

                            End If
                        End If
                    End If
                Next I
            Next

            ' and set array to no surface break for unvisited cells
            If bTop = False Then
                ' For blocks below the observer, row 0 is the observer's row, which the block
                ' above also covers. Zeroing it here stops ETR_ViewshedRaster from adding those
                ' cells twice.
                For ix = 0 To iWidth - 1
                    outGrid(ix) = 0
                Next
            End If
            If bLeft = False Then
                For iy = 0 To iHeight - 1
                    ' Likewise, column 0 of a right-hand block is the observer's column, which the
                    ' left-hand block already counts.
                    outGrid(iy * iWidth) = 0
                Next
            End If

            Return True

        Catch ex As Exception

            ' Any exception returns False and leaves outGrid partly filled.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Drop of a distant point below a flat line, (1 - k) d^2 / (2R), with R = 6,370,000 scaled by
    ''' MetersPerUnit and dRadio. For d 1000, k 0 and both scales 1, this is 1,000,000 / 12,740,000,
    ''' about 0.078. With k 0.13 it is about 0.068, and with k 1 it is 0.
    ''' </summary>
    Public Function EarthCurv2(ByVal dDist As Double, ByVal MetersPerUnit As Double, Optional ByVal dRefraction As Double = 0, Optional ByVal dRadio As Double = 1) As Double
        ' twice the 'earth' radius, the 2R below
        Dim dTwiceRadius As Double

        ' compensation value
        Dim dDrop As Double

        Try
            ' 6,370,000 is roughly the Earth's mean radius in metres; multiplying by MetersPerUnit
            ' and then by dRadio rescales it.
            dTwiceRadius = 6370000 * 2 * MetersPerUnit
            dTwiceRadius = dTwiceRadius * dRadio

            ' dRefraction scales the drop by 1 - dRefraction.
            dDrop = (1 - dRefraction) * dDist * dDist / dTwiceRadius

            EarthCurv2 = dDrop
        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message, EmbeddedResources.fa(15578), False)
            ' A failure is logged and yields 0, meaning no curvature correction.
            EarthCurv2 = 0
        End Try

    End Function


End Module
End Namespace
