' Raster and vector routines that fill, spread and combine cell values on clsRaster grids through
' block reads and writes, plus helpers that sample a TIN into a raster or onto OGR features.
' ETR_EdgeCorrection walks the grid border, collects nodes from the distance profile and hands
' each survivor to ETR_FixEdge, which patches a small window of the mask. ETR_CreateHoleRasters
' calls ETR_GetSign to give each gap edge a signed slope value, and ETR_Test places the outlines
' built by ETR_GetETPG. ETR_CostDASource and ETR_CostDSource repeat four directional sweeps,
' driven by the shared colOffset, rowOffset and stepLength tables, until no cell improves.
' ETR_ContourMath and ETR_ContourMath2 each create a new Float32 raster and compute it row by row
' from inputs of the same size. Large rasters are processed in row or column chunks sized by
' dividing one fixed constant by the line length, and neighbouring chunks overlap so values can
' cross chunk edges.
Option Strict Off
Option Explicit On

Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports System.Runtime.InteropServices
Imports ETSCommonApp
Imports ETParserClass
Imports DormeRia


Namespace Hydrology
Partial Friend Module RasterAlgorithms
    'work vars used to walk through the image
    Private colOffset() As Integer = New Integer() {1, 1, 0, -1, -1, -1, 0, 1, 1, 1}
    ''' <summary>
    ''' colOffset and rowOffset are paired offsets: entry k is the neighbour at column +
    ''' colOffset(k), row + rowOffset(k). Entries 0 to 7 run clockwise from east (0 east, 2 south,
    ''' 4 west, 6 north, odd entries diagonal). Entries 8 and 9 repeat 0 and 1, so 6 to 9 is one
    ''' contiguous window for the spreading loops.
    ''' </summary>
    Private rowOffset() As Integer = New Integer() {0, 1, 1, 1, 0, -1, -1, -1, 0, 1}
    ''' <summary>
    ''' Module fields are initialized in declaration order, so this line must stay above stepLength;
    ''' moved below it, the diagonal entries of stepLength would be built from 0.
    ''' </summary>
    Private diagonalLength As Double = Math.Sqrt(2)
    ''' <summary>
    ''' stepLength(k) is the step length in cells to neighbour k. It is 1 where only one of
    ''' colOffset(k) and rowOffset(k) is non-zero and Sqrt(2) on diagonals, so it must stay aligned
    ''' with colOffset and rowOffset entry for entry.
    ''' </summary>
    Private stepLength() As Double = {1, diagonalLength, 1, diagonalLength, 1, diagonalLength, 1, diagonalLength, 1, diagonalLength}

    ''' <summary>
    ''' Walks the border of distRaster once clockwise, with allocRaster read alongside: top row left
    ''' to right, right column down, bottom row right to left, left column up. The trend state and
    ''' the pending start node carry across sides, so the four loops form one walk. Nodes found at
    ''' low points and at the ends of flat low runs are projected inward by their distance, nodes
    ''' landing on the same cell are reduced to one, and ETR_FixEdge patches maskRaster for each
    ''' survivor. Returns True once the mask is flushed and its statistics recomputed, False if
    ''' anything throws.
    ''' </summary>
    Public Function ETR_EdgeCorrection(ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef maskRaster As clsRaster) As Boolean
        'modeled after a Python script (ETCreateMasks.py) that I am not familiar with
        '
        Dim i As Integer
        ' Block read and write results land in lTest and do not affect the return value; only an
        ' exception does.
        Dim lTest As Boolean, lTest1 As Boolean
        Dim distLine() As Single, allocLine() As Single
        ReDim distLine(0), allocLine(0)
        ' iGetLast is the trend of the walk so far: -1 while distances fall, 1 while they rise, 0
        ' on a flat stretch. It is kept across all four sides.
        Dim iGetLast As Integer, nCols As Integer
        Dim nRows As Integer
        ' Border nodes in walk order; oDict later refers to nodes by their position in this list.
        Dim oList As System.Collections.Generic.List(Of clsXYcon)
        oList = New System.Collections.Generic.List(Of clsXYcon)

        ' Pending type 10 node at the first cell of a flat run reached from a fall; it enters
        ' oList only if the run ends in a rise before being cancelled.
        Dim startPoint As clsXYcon
        startPoint = Nothing

        Dim index As Integer
        Dim lastICon As Integer
        ' Maps a projected cell index to the oList position of the node currently holding that
        ' cell.
        Dim oDict As Dictionary(Of Integer, Integer)
        Dim t As Integer


        ' Stays False until every step has run, so an exception anywhere returns False.
        lTest1 = False
        Try

            ' nCols is the column count and nRows the row count. allocRaster and maskRaster are read
            ' and written with these sizes, so all three rasters must share the grid.
            nCols = distRaster.sizeX
            nRows = distRaster.sizeY
            ' Cell size in map units turns each node's distance into a whole number of cells in
            ' the projection step.
            Dim cellsize As Double = distRaster.cellSize

            ' ETR_RedimSingle is given the column count then the row count: one row here, one
            ' column for the right and left sides.
            lTest = RasterFileTools.ETR_RedimSingle(distLine, nCols, 1)
            lTest = RasterFileTools.ETR_RedimSingle(allocLine, nCols, 1)
            ' distLine holds distRaster values and allocLine allocRaster values for whichever
            ' border side is being walked.
            lTest = distRaster.readBlock(0, 0, nCols, 1, distLine)
            lTest = allocRaster.readBlock(0, 0, nCols, 1, allocLine)

            'assume that the first point is a REJECTED node
            If distLine(1) < distLine(0) Then
                iGetLast = -1
            ElseIf distLine(1) > distLine(0) Then
                iGetLast = 1
            Else
                iGetLast = 0
                startPoint = New clsXYcon(0, 0, distLine(0), allocLine(0), 10)
            End If

            'start checking for edge condition
            For i = 1 To nCols - 2
                ' Each side compares cell i with the one before it, for i up to nCols - 2. The last
                ' cell of a side is left to the next side, whose walk starts at that corner.
                If distLine(i) < distLine(i - 1) Then
                    ' A fall ends any rise or flat run; a pending startPoint is dropped because
                    ' only a flat run that ends in a rise produces nodes.
                    Select Case iGetLast
                        Case 1
                            iGetLast = -1
                        Case 0
                            If Not startPoint Is Nothing Then
                                startPoint = Nothing
                            End If
                            iGetLast = -1
                    End Select
                    'now add another clsXYcon NODE as an END to any EDGE found
                ElseIf distLine(i) > distLine(i - 1) Then
                    ' A rise after a fall records cell i - 1 as the low point (type 1). A rise
                    ' after a flat run reached from a fall records the pair: startPoint as type
                    ' 10, then cell i - 1 as the run's end, type 11. Example: distances 9, 7, 7,
                    ' 7, 8 give a type 10 node at index 1 and a type 11 node at index 3.
                    Select Case iGetLast
                        Case -1
                            oList.Add(New clsXYcon(i - 1, 0, distLine(i - 1), allocLine(i - 1), 1))
                            iGetLast = 1
                        Case 0
                            If Not startPoint Is Nothing Then
                                oList.Add(startPoint)
                                oList.Add(New clsXYcon(i - 1, 0, distLine(i - 1), allocLine(i - 1), 11))
                                startPoint = Nothing
                            End If
                            iGetLast = 1
                    End Select
                ElseIf distLine(i) = distLine(i - 1) Then
                    ' A flat step after a fall opens the pending node at the run's first cell; a
                    ' flat step after a rise only sets the state, so a later rise adds nothing and
                    ' a later fall just resumes falling.
                    Select Case iGetLast
                        Case -1
                            'don't make it the NODE just yet, we don't know if it will be an EDGE candidate or not
                            startPoint = New clsXYcon(i - 1, 0, distLine(i - 1), allocLine(i - 1), 10)
                            iGetLast = 0
                        Case 1
                            iGetLast = 0
                    End Select
                End If
                'kill the startPoint node if values do not match
                If allocLine(i) <> allocLine(i - 1) Then
                    If Not startPoint Is Nothing Then
                        startPoint = Nothing
                    End If
                End If
            Next i

            'now check the last column
            lTest = RasterFileTools.ETR_RedimSingle(distLine, 1, nRows)
            lTest = RasterFileTools.ETR_RedimSingle(allocLine, 1, nRows)
            ' On the right column x stays nCols - 1 and i is the row.
            lTest = distRaster.readBlock(nCols - 1, 0, 1, nRows, distLine)
            lTest = allocRaster.readBlock(nCols - 1, 0, 1, nRows, allocLine)
            ' Cell i here is row i of column nCols - 1, and node coordinates use row i - 1.
            For i = 1 To nRows - 2
                If distLine(i) < distLine(i - 1) Then
                    Select Case iGetLast
                        Case 1
                            iGetLast = -1
                        Case 0
                            If Not startPoint Is Nothing Then
                                startPoint = Nothing
                            End If
                            iGetLast = -1
                    End Select
                    'now add another clsXYcon NODE as an END to any EDGE found
                ElseIf distLine(i) > distLine(i - 1) Then
                    Select Case iGetLast
                        Case -1
                            oList.Add(New clsXYcon(nCols - 1, i - 1, distLine(i - 1), allocLine(i - 1), 1))
                            iGetLast = 1
                        Case 0
                            If Not startPoint Is Nothing Then
                                oList.Add(startPoint)
                                oList.Add(New clsXYcon(nCols - 1, i - 1, distLine(i - 1), allocLine(i - 1), 11))
                                startPoint = Nothing
                            End If
                            iGetLast = 1
                    End Select
                ElseIf distLine(i) = distLine(i - 1) Then
                    Select Case iGetLast
                        Case -1
                            'don't make it the NODE just yet, we don't know if it will be an EDGE candidate or not
                            startPoint = New clsXYcon(nCols - 1, i - 1, distLine(i - 1), allocLine(i - 1), 10)
                            iGetLast = 0
                        Case 1
                            iGetLast = 0
                    End Select
                End If
                'kill the startPoint node if values do not match
                If allocLine(i) <> allocLine(i - 1) Then
                    If Not startPoint Is Nothing Then
                        startPoint = Nothing
                    End If
                End If
            Next i

            lTest = RasterFileTools.ETR_RedimSingle(distLine, nCols, 1)
            lTest = RasterFileTools.ETR_RedimSingle(allocLine, nCols, 1)
            ' The bottom row is read into buffers resized back to one row; falls and rises are
            ' judged in walk direction, so a drop from column i + 1 to column i counts as a fall.
            lTest = distRaster.readBlock(0, nRows - 1, nCols, 1, distLine)
            lTest = allocRaster.readBlock(0, nRows - 1, nCols, 1, allocLine)
            'the last row is walked backwards, comparing each value with the one after it
            For i = nCols - 2 To 1 Step -1
                ' The walk goes right to left here, so distLine(i) is compared with distLine(i +
                ' 1). Node coordinates use i + 1, the earlier cell in walk order.
                If distLine(i) < distLine(i + 1) Then
                    Select Case iGetLast
                        Case 1
                            iGetLast = -1
                        Case 0
                            If Not startPoint Is Nothing Then
                                startPoint = Nothing
                            End If
                            iGetLast = -1
                    End Select
                    'now add another clsXYcon NODE as an END to any EDGE found
                ElseIf distLine(i) > distLine(i + 1) Then
                    Select Case iGetLast
                        Case -1
                            ' A bottom-row node keeps y = nRows - 1, which sends it through the
                            ' bottom-row branch of the projection below.
                            oList.Add(New clsXYcon(i + 1, nRows - 1, distLine(i + 1), allocLine(i + 1), 1))
                            iGetLast = 1
                        Case 0
                            If Not startPoint Is Nothing Then
                                oList.Add(startPoint)
                                oList.Add(New clsXYcon(i + 1, nRows - 1, distLine(i + 1), allocLine(i + 1), 11))
                                startPoint = Nothing
                            End If
                            iGetLast = 1
                    End Select
                ElseIf distLine(i) = distLine(i + 1) Then
                    Select Case iGetLast
                        Case -1
                            'don't make it the NODE just yet, we don't know if it will be an EDGE candidate or not
                            startPoint = New clsXYcon(i + 1, nRows - 1, distLine(i + 1), allocLine(i + 1), 10)
                            iGetLast = 0
                        Case 1
                            iGetLast = 0
                    End Select
                End If
                'kill the startPoint node if values do not match
                If allocLine(i) <> allocLine(i + 1) Then
                    If Not startPoint Is Nothing Then
                        startPoint = Nothing
                    End If
                End If
            Next i

            ' Left column buffers, read top to bottom and walked upward from row nRows - 2.
            lTest = RasterFileTools.ETR_RedimSingle(distLine, 1, nRows)
            lTest = RasterFileTools.ETR_RedimSingle(allocLine, 1, nRows)
            lTest = distRaster.readBlock(0, 0, 1, nRows, distLine)
            lTest = allocRaster.readBlock(0, 0, 1, nRows, allocLine)
            'first of the last row, the last one is just considered an EDGE, able to key off the last node from the above block
            oList.Add(New clsXYcon(0, nRows - 1, distLine(nRows - 1), allocLine(nRows - 1), -4))
            'now move along any NODES in between as EDGES or CONCAVES but not on to NODES
            'and roll back the last NODE encountered
            For i = nRows - 2 To 1 Step -1
                ' Same rules again, each row compared with the one below it; the flat case uses If
                ' instead of Select Case with the same effect.
                If distLine(i) < distLine(i + 1) Then
                    Select Case iGetLast
                        Case 1
                            iGetLast = -1
                        Case 0
                            If Not startPoint Is Nothing Then
                                startPoint = Nothing
                            End If
                            iGetLast = -1
                    End Select
                ElseIf distLine(i) > distLine(i + 1) Then
                    Select Case iGetLast
                        Case -1
                            ' Left-column nodes use row i + 1, the earlier cell in this upward
                            ' walk.
                            oList.Add(New clsXYcon(0, i + 1, distLine(i + 1), allocLine(i + 1), 1))
                            iGetLast = 1
                        Case 0
                            If Not startPoint Is Nothing Then
                                oList.Add(startPoint)
                                oList.Add(New clsXYcon(0, i + 1, distLine(i + 1), allocLine(i + 1), 11))
                                startPoint = Nothing
                            End If
                            iGetLast = 1
                    End Select
                ElseIf distLine(i) = distLine(i + 1) Then
                    If iGetLast = -1 Then
                        'don't make it the NODE just yet, we don't know if it will be an EDGE candidate or not
                        startPoint = New clsXYcon(0, i + 1, distLine(i + 1), allocLine(i + 1), 10)
                        iGetLast = 0
                    ElseIf iGetLast = 1 Then
                        iGetLast = 0
                    End If
                End If
                'kill the startPoint node if values do not match
                If allocLine(i) <> allocLine(i + 1) Then
                    If Not startPoint Is Nothing Then
                        startPoint = Nothing
                    End If
                End If
            Next i

            'now first clean out any duplicate dictionay values for faster searching

            oDict = New Dictionary(Of Integer, Integer)
            ' Each node is projected inward by its distance in whole cells, CInt(d / cellsize),
            ' which rounds halves to even. For example, a top-row node at x = 5 with d = 30 and
            ' cellsize 10 maps to row 3, index 5 + 3 * nCols. Nodes landing on the same cell compete:
            ' the smaller d survives, on a tie the later node wins, and the loser is tagged -9.
            For t = 0 To oList.Count - 1
                ' Every node lies on the border, and y is tested first, so corner nodes take a row
                ' branch rather than a column branch.
                Dim oTmp1 As clsXYcon = oList.Item(t)
                If oTmp1.y = 0 Then
                    ' Top-row nodes move down by CInt(d / cellsize) rows from row 0.
                    index = oTmp1.x + (CInt(oTmp1.d / cellsize) * nCols)
                ElseIf oTmp1.y = nRows - 1 Then
                    ' Bottom-row nodes project upward, to row nRows - CInt(d / cellsize).
                    index = oTmp1.x + ((nRows - CInt(oTmp1.d / cellsize)) * nCols)
                Else
                    If oTmp1.x = nCols - 1 Then
                        ' Right-column nodes move left: x = nCols - 1, y = 7, d = 20 and cellsize
                        ' 10 give column nCols - 3 on row 7.
                        index = (oTmp1.x - CInt(oTmp1.d / cellsize)) + (oTmp1.y * nCols)
                    ElseIf oTmp1.x = 0 Then
                        ' Left-column nodes move right by the same number of cells.
                        index = (oTmp1.x + CInt(oTmp1.d / cellsize)) + (oTmp1.y * nCols)
                    End If
                End If

                ' oDict holds list positions, so the earlier node is fetched back from oList to
                ' compare distances.
                If oDict.ContainsKey(index) Then
                    lastICon = oDict.Item(index)
                    Dim oTmp As clsXYcon = oList.Item(lastICon)
                    If oTmp.d < oTmp1.d Then
                        'the current one is too close to the identified allocation index
                        oTmp1.t = -9
                    Else
                        'identify the newer one as a keeper and tag the old one to be cleared soon
                        oTmp.t = -9
                        ' The cell now points at the newer node, so a third node landing here is
                        ' compared against it rather than the one just tagged.
                        oDict.Item(index) = t
                    End If
                Else
                    oDict.Add(index, t)
                End If
            Next t

            'now clean out those that have been identified earlier
            For t = 0 To oList.Count - 1
                Dim oTmp As clsXYcon = oList.Item(t)
                ' Runs only after all tags are set: nodes with a positive distance and type 1, 10
                ' or 11 are patched, which leaves out -9 losers and the -4 corner node.
                If oTmp.d > 0 Then
                    If oTmp.t = 1 Or oTmp.t = 10 Or oTmp.t = 11 Then
                        'update the maskRaster file
                        lTest = ETR_FixEdge(oTmp, maskRaster)
                    End If
                End If
            Next t

            ' Flushes the mask dataset so the blocks ETR_FixEdge wrote reach the file before the
            ' statistics are recomputed.
            maskRaster.dataset.FlushCache()
            lTest = maskRaster.ComputeStats()


            lTest1 = True
            Return lTest1


        Catch ex As Exception
            ' Any exception returns False, leaving whatever ETR_FixEdge already wrote in the mask.
            Return lTest1
        End Try
    End Function

    ''' <summary>
    ''' Patches maskRaster for one border node. It reads a window stretching inward from the node,
    ''' three cells across and stepDist + 2 cells deep, whose reference cell lies stepDist steps in
    ''' from the border. If the cells just beyond the reference, in positions chosen by the node
    ''' type, already match it, nothing is written; otherwise every cell from the border up to but
    ''' not including the reference takes its value and the window is written back. Returns True
    ''' whether or not anything changed, False on an exception.
    ''' </summary>
    Public Function ETR_FixEdge(ByRef edgePoint As clsXYcon, ByRef maskRaster As clsRaster) As Boolean
        'assumes a bunch of stuff
        'edgePoint data table is formated like so
        'X = the index in the array from allocRaster
        'Y = the value for which row
        'D = cross-track distance from the node 2 rays to create mask
        'T = 1 for a start edge, 10 for a start node, 11 for an end node, -4 for the end of the row/grid
        '

        Dim i As Integer, j As Integer, thisVal As Single
        Dim index As Integer
        Dim stepDist As Integer
        Dim lbX As Integer, lbY As Integer, AttrTable() As Single
        Dim nX As Integer, nY As Integer
        ' readBlock results are kept here and do not change the outcome.
        Dim test1 As Long
        Dim lTest As Boolean, lTest1 As Boolean
        ReDim AttrTable(0)
        Dim maskXSize As Integer, maskYSize As Integer, maskCellSize As Double
        maskXSize = maskRaster.sizeX
        maskYSize = maskRaster.sizeY
        ' stepDist uses the mask's cell size, so the mask must share the distance raster's grid
        ' for the window to reach the cell ETR_EdgeCorrection projected the node to.
        maskCellSize = maskRaster.cellSize
        lTest1 = False
        Try

            'get the temp stepDist in relation to the map units to use for vertex creation
            stepDist = CInt(edgePoint.d / maskCellSize)

            ' stepDist rounds to the nearest whole cell, halves to even: d = 25 with cell size 10
            ' gives 2, d = 35 gives 4. A distance under half a cell gives 0, which puts the
            ' reference on the border cell itself and leaves every fill loop empty.
            If edgePoint.y = 0 Then
                ' Top-row node: the window starts one column left of the node at row 0 and runs
                ' down stepDist + 2 rows, so x = 5 and stepDist = 3 cover columns 4 to 6 and rows
                ' 0 to 4, stored row-major with nX = 3 per row.
                lbX = edgePoint.x - 1
                lbY = edgePoint.y
                nX = 3
                nY = stepDist + 2
                ReDim AttrTable((nX * nY) - 1)
                test1 = maskRaster.readBlock(lbX, lbY, nX, nY, AttrTable)
                'if we follow what I originally did this would be 1 single value that is completely inside the arear of the mask to add and it should be directly in the center
                'of said array
                i = 1
                j = stepDist
                ' With stepDist = 3 the reference index is 1 + 3 * 3 = 10, cell (5, 3) in the
                ' example.
                index = i + (j * nX)
                ' The reference value is both what the neighbouring cells are compared with and
                ' what is copied toward the border. A type 1 node is skipped only when both
                ' diagonal cells below the reference match it.
                thisVal = AttrTable(index)
                'position of where we are compared to the "current" stream, AT this point it is the nodata, or 0 value
                'check to see if the one below the current postion is the same as the one above it, need to check it like it's the same
                'step if we are in a stream, only one of the nodes on both sides could be equal
                If edgePoint.t = 1 Then
                    'check the node position below for an edge
                    If AttrTable((i - 1) + ((j + 1) * nX)) = thisVal And AttrTable(i + 1 + ((j + 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                ElseIf edgePoint.t = 10 Then
                    ' Type 10 and 11 nodes are skipped when a single cell below matches: type 10
                    ' checks lower-left and straight below, type 11 straight below and
                    ' lower-right.
                    If AttrTable((i - 1) + ((j + 1) * nX)) = thisVal Or AttrTable(i + ((j + 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                ElseIf edgePoint.t = 11 Then
                    If AttrTable(i + ((j + 1) * nX)) = thisVal Or AttrTable(i + 1 + ((j + 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                End If
                'we good, use the index value to replace the NODATA value somehow
                '1st do the one in line below
                For j = 0 To stepDist - 1
                    ' In the example, cells (5, 0), (5, 1) and (5, 2) take the value of (5, 3).
                    index = i + (j * nX)
                    AttrTable(index) = thisVal
                Next j
                ' The whole window is written back, so its side columns and last two rows are
                ' rewritten with the values just read.
                lTest = maskRaster.writeBlock(lbX, lbY, nX, nY, AttrTable)
            ElseIf edgePoint.y = maskYSize - 1 Then
                ' Bottom-row node: the window ends at the node's row and reaches stepDist + 1 rows
                ' up; with y = 99 and stepDist = 3 it covers rows 95 to 99, the reference is j = 1
                ' (row 96), and the skip test reads row 95 above it. Type 1 needs both upper
                ' diagonals to match.
                lbX = edgePoint.x - 1
                lbY = edgePoint.y - (stepDist + 1)
                nX = 3
                nY = stepDist + 2
                ReDim AttrTable((nX * nY) - 1)
                test1 = maskRaster.readBlock(lbX, lbY, nX, nY, AttrTable)
                i = 1
                j = 1
                index = i + (j * nX)
                thisVal = AttrTable(index)
                If edgePoint.t = 1 Then
                    'check the node position above for an edge
                    If AttrTable((i - 1) + ((j - 1) * nX)) = thisVal And AttrTable(i + 1 + ((j - 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                ElseIf edgePoint.t = 10 Then
                    ' Mirrored for the bottom row: type 10 checks straight above and upper-right,
                    ' type 11 upper-left and straight above.
                    If AttrTable(i + ((j - 1) * nX)) = thisVal Or AttrTable(i + 1 + ((j - 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                ElseIf edgePoint.t = 11 Then
                    If AttrTable((i - 1) + ((j - 1) * nX)) = thisVal Or AttrTable(i + ((j - 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                End If
                'we good, use the index value to replace the NODATA value somehow
                For j = j + 1 To nY - 1
                    ' The fill runs from the row after the reference down to the node's row, rows
                    ' 97 to 99 in the example.
                    index = i + (j * nX)
                    AttrTable(index) = thisVal
                Next j
                lTest = maskRaster.writeBlock(lbX, lbY, nX, nY, AttrTable)
            ElseIf edgePoint.x = maskXSize - 1 Then
                ' Right-column node: the window is stepDist + 2 columns wide ending at the node's
                ' column and three rows tall centred on its row; the reference is column x -
                ' stepDist (i = 1) and the skip test reads column i - 1, one further inward.
                lbX = edgePoint.x - (stepDist + 1)
                lbY = edgePoint.y - 1
                nX = stepDist + 2
                nY = 3
                ReDim AttrTable((nX * nY) - 1)
                test1 = maskRaster.readBlock(lbX, lbY, nX, nY, AttrTable)
                i = 1
                j = 1
                index = i + (j * nX)
                thisVal = AttrTable(index)
                If edgePoint.t = 1 Then
                    'check the node position beside for an edge
                    If AttrTable((i - 1) + ((j - 1) * nX)) = thisVal And AttrTable((i - 1) + ((j + 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                ElseIf edgePoint.t = 10 Then
                    ' Type 10 checks the upper and middle cells of that inner column, type 11 the
                    ' middle and lower; type 1 needs both upper and lower to match.
                    If AttrTable((i - 1) + ((j - 1) * nX)) = thisVal Or AttrTable((i - 1) + (j * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                ElseIf edgePoint.t = 11 Then
                    If AttrTable((i - 1) + (j * nX)) = thisVal Or AttrTable((i - 1) + ((j + 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                End If
                'we good, use the index value to replace the NODATA value somehow
                For i = i + 1 To nX - 1
                    ' The fill runs out to the node's column: x = 99 and stepDist = 3 copy column
                    ' 96 into columns 97 to 99 on the node's row.
                    index = i + (j * nX)
                    AttrTable(index) = thisVal
                Next i
                lTest = maskRaster.writeBlock(lbX, lbY, nX, nY, AttrTable)
            ElseIf edgePoint.x = 0 Then
                ' Left-column node: the window starts at column 0 and is stepDist + 2 wide; the
                ' reference is column stepDist and the skip test reads column stepDist + 1.
                lbX = edgePoint.x
                lbY = edgePoint.y - 1
                nX = stepDist + 2
                nY = 3
                ReDim AttrTable((nX * nY) - 1)
                test1 = maskRaster.readBlock(lbX, lbY, nX, nY, AttrTable)
                i = stepDist
                j = 1
                index = i + (j * nX)
                thisVal = AttrTable(index)
                If edgePoint.t = 1 Then
                    'check the node position beside for an edge
                    If AttrTable((i + 1) + ((j - 1) * nX)) = thisVal And AttrTable((i + 1) + ((j + 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                ElseIf edgePoint.t = 10 Then
                    ' Type 10 checks the middle and lower cells of that column, type 11 the upper
                    ' and middle; type 1 needs both upper and lower to match.
                    If AttrTable((i + 1) + (j * nX)) = thisVal Or AttrTable((i + 1) + ((j + 1) * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                ElseIf edgePoint.t = 11 Then
                    If AttrTable((i + 1) + ((j - 1) * nX)) = thisVal Or AttrTable((i + 1) + (j * nX)) = thisVal Then
                        'do nothing, this is not a correct end node
                        lTest1 = True
                        Return lTest1
                    End If
                End If
                'we good, use the index value to replace the NODATA value somehow
                For i = 0 To stepDist - 1
                    ' Columns 0 to stepDist - 1 on the node's row take the reference value.
                    index = i + (j * nX)
                    AttrTable(index) = thisVal
                Next i
                lTest = maskRaster.writeBlock(lbX, lbY, nX, nY, AttrTable)
            End If

            ' A node on none of the four borders falls through every branch and also returns True
            ' without writing.
            lTest1 = True
            Return lTest1


        Catch ex As Exception
            Return lTest1
        End Try
    End Function

    ''' <summary>
    ''' Closes diagonal gaps in a raster in place: where a data cell meets a data cell diagonally
    ''' below it and both cells that would join them orthogonally are nodata, the side cell on the
    ''' current row gets the mean of the two. Example: 100 at (5, 10), 102 at (4, 11) and nodata at
    ''' (4, 10) and (5, 11) set (4, 10) to 101. Work goes in row chunks, each written back only if
    ''' something changed. Statistics are recomputed at the end; returns True, or False after
    ''' logging an exception.
    ''' </summary>
    Public Function ETR_CheckContours(ByRef inRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim sNodata As Double
        Dim test1 As Boolean, thisVal As Double
        Dim i As Integer, lTest As Boolean
        Dim AttrTable() As Single
        ReDim AttrTable(0)
        Dim prevVal As Double
        Dim nextVal As Double
        Dim x As Integer, x1 As Integer, iStep As Integer
        Dim index As Integer
        Dim iCur As Integer
        Dim nXSize As Integer, nYSize As Integer
        Dim chunkSize As Integer, chunkLoops As Integer
        Dim inX As Integer
        Dim iNext As Long
        Dim nextOne As Integer
        Dim yOff As Integer, yLoop As Integer
        iStep = 1
        x = 0
        Try

            If Not frmProg Is Nothing Then
                Call LogWriter.SetMaxMinProgBar(100, x1, iStep)
                frmProg.initBar("Verifying Continuous Contours", 0, x1, iStep)
            End If

            'in the original script he loops through the rows
            'then calls the gdal_fillnodata.py
            'we should instead do it by hand in chunks to save memory usage and make it more universal
            '


            nXSize = inRaster.sizeX
            nYSize = inRaster.sizeY
            ' Only the first band's nodata value is used; Single cell values are widened to Double
            ' for the comparison.
            sNodata = inRaster.bandList.Item(0).noDataValue

            'need to read a chunk every time, easiest thing I thought of
            chunkSize = 4194304 \ nXSize
            chunkLoops = (nYSize \ chunkSize) + 1

            lTest = False
            iNext = 0
            For i = 0 To chunkLoops - 1
                If Not frmProg Is Nothing Then
                    If chunkLoops = 0 Then
                        nextOne = 50
                    Else
                        ' Progress is measured in chunks; the bar moves only when it has advanced
                        ' at least iStep points and is snapped down to a multiple of iStep.
                        nextOne = CInt(iNext * 100 \ chunkLoops)
                    End If
                    If nextOne - x >= iStep Then
                        x = (nextOne \ iStep) * iStep
                        frmProg.updateProgress("", x.ToString & " % Completed", x)
                    End If
                End If

                ' Each chunk reads one row past its own chunkSize rows, shared with the next
                ' chunk, so the last row of the chunk can still see its row below.
                yOff = i * chunkSize
                yLoop = chunkSize + 1
                ' The final chunk is clipped to the rows that remain.
                If yOff + yLoop > nYSize Then
                    yLoop = nYSize - yOff
                End If

                lTest = False
                ' Reallocated per chunk because the last chunk may be shorter.
                ReDim AttrTable(nXSize * yLoop - 1)
                test1 = inRaster.readBlock(0, yOff, nXSize, yLoop, AttrTable)

                ' The last row read is only a lookup, never a source. Fills land on row iCur
                ' itself, so the shared row goes back unchanged and the next chunk reads it after
                ' this chunk's write.
                For iCur = 0 To yLoop - 2

                    For inX = 0 To nXSize - 1
                        'get the index value to use
                        index = inX + (iCur * nXSize)
                        thisVal = AttrTable(index)

                        'we are only concerned with the diagonal cells of the row below
                        If thisVal <> sNodata Then
                            ' Lower-left diagonal: when it has data and the cell to the left and
                            ' the cell straight below are both nodata, the left cell takes the
                            ' mean.
                            If inX > 0 Then
                                prevVal = AttrTable(index + nXSize - 1)
                                If prevVal <> sNodata Then
                                    If AttrTable(index - 1) = sNodata And AttrTable(index + nXSize) = sNodata Then
                                        AttrTable(index - 1) = CSng((thisVal + prevVal) / 2)
                                        lTest = True
                                    End If
                                End If
                            End If
                            ' Lower-right diagonal: the cell to the right is filled, and the next
                            ' inX then visits it as a data cell in this same pass.
                            If inX < nXSize - 1 Then
                                nextVal = AttrTable(index + nXSize + 1)
                                If nextVal <> sNodata Then
                                    If AttrTable(index + 1) = sNodata And AttrTable(index + nXSize) = sNodata Then
                                        AttrTable(index + 1) = CSng((thisVal + nextVal) / 2)
                                        lTest = True
                                    End If
                                End If
                            End If
                        End If
                    Next inX
                Next iCur

                ' lTest is reset per chunk, so only chunks with a fill are written back.
                If lTest = True Then
                    test1 = inRaster.writeBlock(0, yOff, nXSize, yLoop, AttrTable)
                End If

                iNext += 1
            Next i

            ' Statistics are refreshed after all in-place changes.
            inRaster.ComputeStats()


            Return True

        Catch ex As Exception
            ' Logs the message with a stack trace under an embedded resource string and reports
            ' failure.
            LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.GetStackTraceInfo(), EmbeddedResources.GetString(15311), False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' NOT USED ANYMORE, USE GDAL CheckContours
    ''' </summary>
    ''' <param name="inRaster"></param>
    ''' <param name="frmProg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ETR_FixSmallNodata(ByRef inRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        ' Fills nodata cells with the mean of their data neighbours when at least 7 of the 8
        ' neighbours hold data; border cells have at most 5 neighbours and are never filled. Cells
        ' change in place during the scan, so a cell filled earlier counts as data for later
        ' neighbours. The whole raster is held in one buffer when ETR_RedimSingle succeeds for its
        ' full size, otherwise it goes in row chunks with a halo row above and below. Returns the
        ' result of the last block read or write.
        Dim numRows As Integer, sNodata As Double
        Dim thisVal As Double
        Dim i As Integer, j As Integer, lTest As Boolean, lChanged As Boolean
        Dim iMove(7) As Integer
        Dim jMove(7) As Integer
        Dim AttrTable() As Single
        ReDim AttrTable(0)
        Dim iHit As Integer, j1 As Integer, j2 As Integer
        Dim valSum As Double, columns As Integer
        Dim newVal As Double
        Dim h As Integer, lasti As Integer
        Dim x As Integer, iMax As Integer, iPct As Integer
        Dim iX As Integer, iY As Integer
        Dim jX As Integer, jY As Integer
        Dim kX As Integer, i1 As Integer
        Dim index As Integer
        Dim chunkSize As Integer, chunkLoops As Integer
        Dim inX As Integer
        Dim yRead As Integer, nRead As Integer
        Dim iCount As Long, kCount As Long

        ' iMove is the column step and jMove the row step of the eight neighbours, clockwise from
        ' the upper right with rows growing downward: (1, -1), (1, 0), (1, 1), (0, 1), (-1, 1),
        ' (-1, 0), (-1, -1), (0, -1).
        iMove(0) = 1
        iMove(1) = 1
        iMove(2) = 1
        iMove(3) = 0
        iMove(4) = -1
        iMove(5) = -1
        iMove(6) = -1
        iMove(7) = 0

        jMove(0) = -1
        jMove(1) = 0
        jMove(2) = 1
        jMove(3) = 1
        jMove(4) = 1
        jMove(5) = 0
        jMove(6) = -1
        jMove(7) = -1

        x = 0
        lasti = 1
        h = 0
        Try
            If Not frmProg Is Nothing Then
                Call LogWriter.SetMaxMinProgBar(100, iMax, lasti)
                frmProg.initBar("Verifying Continuous Contours", 0, iMax, lasti)
            End If

            columns = inRaster.sizeX
            numRows = inRaster.sizeY
            sNodata = inRaster.bandList.Item(0).noDataValue

            'go through data raster by row
            'first make sure that the one next to it is just not by chance nodata
            lTest = RasterFileTools.ETR_RedimSingle(AttrTable, columns, numRows)
            lChanged = False
            If lTest = True Then
                lTest = inRaster.readBlock(0, 0, columns, numRows, AttrTable)

                iCount = 0
                For i = 0 To numRows - 1
                    If Not frmProg Is Nothing Then
                        iPct = CInt(iCount * 100 \ numRows)
                        If iPct - h >= lasti Then
                            h = (iPct \ lasti) * lasti
                            frmProg.updateProgress("", h.ToString & " % Completed", h)
                        End If
                    End If
                    For j = 0 To columns - 1

                        index = j + (i * columns)
                        thisVal = AttrTable(index)
                        If thisVal = sNodata Then
                            'need to check in all directions
                            valSum = 0
                            iHit = 0
                            For i1 = 0 To 7
                                iX = j + iMove(i1)
                                iY = i + jMove(i1)

                                If iX >= 0 And iX <= columns - 1 Then
                                    'proceed
                                    If iY >= 0 And iY <= numRows - 1 Then
                                        'proceed
                                        inX = iX + (iY * columns)
                                        ' thisVal is reused for the neighbour; the centre value is
                                        ' not needed again since it is known to be nodata.
                                        thisVal = AttrTable(inX)
                                        If thisVal <> sNodata Then
                                            'this is a good hit, keep going
                                            valSum += thisVal
                                            iHit += 1
                                        End If
                                    End If
                                End If
                            Next i1
                            'check to see if it is a big enough hit
                            If iHit > 6 Then
                                'change the data to the average of the ones not equal to NODATA
                                newVal = valSum / iHit
                                ' With 7 data neighbours summing to 700 the cell becomes 100.
                                AttrTable(index) = CSng(newVal)
                                lChanged = True
                                x += 1
                            End If
                        End If
                    Next j
                    iCount += 1
                Next i
                'now record the revised array
                If lChanged = True Then
                    ' WriteFloatBlock writes the whole buffer back at once, only when a cell
                    ' changed.
                    lTest = inRaster.WriteFloatBlock(AttrTable)
                End If
            Else
                'the whole raster does not fit, go through it in chunks
                AttrTable = New Single(0) {}
                ' Rows per chunk from the same fixed constant over the row length; kX runs from 0
                ' to chunkLoops inclusive, so there are chunkLoops + 1 chunks, the last one
                ' clipped.
                chunkSize = 4194304 \ columns
                chunkLoops = numRows \ chunkSize
                kCount = 0

                For kX = 0 To chunkLoops
                    If Not frmProg Is Nothing Then
                        If chunkLoops = 0 Then
                            iPct = 50
                        Else
                            iPct = CInt(kCount * 100 \ chunkLoops)
                        End If
                        If iPct - h >= lasti Then
                            h = (iPct \ lasti) * lasti
                            frmProg.updateProgress("", h.ToString & " % Completed", h)
                        End If
                    End If
                    jY = kX * chunkSize
                    jX = chunkSize
                    ' j1 and j2 add a halo row above and below, except above the first chunk and
                    ' below a clipped last one. With 4194-row chunks, chunk 1 covers rows 4194 to
                    ' 8387 and reads rows 4193 to 8388.
                    If jY = 0 Then
                        j1 = 0
                    Else
                        j1 = 1
                    End If
                    If jY + jX > numRows Then
                        jX = numRows - jY
                        j2 = 0
                    Else
                        j2 = 1
                    End If
                    lChanged = False

                    yRead = jY - j1
                    nRead = jX + j1 + j2
                    ReDim AttrTable((columns * nRead) - 1)
                    lTest = inRaster.readBlock(0, yRead, columns, nRead, AttrTable)

                    For i = 0 To jX - 1
                        For j = 0 To columns - 1
                            ' Buffer rows are offset by j1, so chunk row i is buffer row i + j1;
                            ' halo rows serve as neighbours but are never filled.
                            index = j + ((i + j1) * columns)
                            thisVal = AttrTable(index)
                            If thisVal = sNodata Then
                                'need to check in all directions
                                valSum = 0
                                iHit = 0
                                For i1 = 0 To 7
                                    iX = j + iMove(i1)
                                    iY = i + jMove(i1)
                                    If iX >= 0 And iX <= columns - 1 Then
                                        'proceed
                                        If iY + j1 >= 0 And iY + j1 <= nRead - 1 Then
                                            'proceed
                                            inX = iX + ((iY + j1) * columns)
                                            thisVal = AttrTable(inX)
                                            If thisVal <> sNodata Then
                                                'this is a good hit, keep going
                                                valSum += thisVal
                                                iHit += 1
                                            End If
                                        End If
                                    End If
                                Next i1
                                'check to see if it is a big enough hit
                                If iHit > 6 Then
                                    'change the data to the average of the ones not equal to NODATA
                                    newVal = valSum / iHit
                                    AttrTable(index) = CSng(newVal)
                                    lChanged = True
                                    x += 1
                                End If
                            End If
                        Next j
                    Next i
                    'now record the revised array
                    If lChanged = True Then
                        ' The whole buffer goes back including halo rows, which are unchanged; the
                        ' next chunk rereads its upper halo after this write.
                        lTest = inRaster.writeBlock(0, yRead, columns, nRead, AttrTable)
                    End If
                    kCount += 1
                Next kX
            End If

            Return lTest

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Spreads distance and allocation in place in distRaster and allocRaster from every cell that
    ''' already has a distance. A neighbour is updated when it has no distance yet, or when the
    ''' source's distance plus step length times cell size is strictly smaller; the source's
    ''' allocation is copied with it, so ties keep the earlier allocation. Each outer pass runs four
    ''' directional sweeps over row and column chunks, and passes repeat until one makes no update.
    ''' Cells whose mask value equals the mask's nodata are never written. Returns True, or False
    ''' after logging an exception.
    ''' </summary>
    Public Function ETR_CostDASource(ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef maskRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim allocBuf() As Single, distBuf() As Single
        Dim maskBuf() As Int16
        ReDim allocBuf(0), distBuf(0), maskBuf(0)
        Dim i As Integer, x As Integer, lTest As Boolean
        Dim funcVal As Single, curDist As Single
        Dim iPosInLine As Integer, iNbr As Integer, iCur As Integer
        Dim y1 As Integer, x1 As Integer, varDist As Single
        Dim pNoData As Double, aNoData As Double, cNoData As Double, cellSize As Double
        Dim nXSize As Integer, nYSize As Integer
        Dim m As Integer, count0 As Integer
        Dim index As Integer
        Dim chunkSize As Integer, chunkLoops As Integer
        Dim inX As Integer, inLoop As Integer
        ' Set whenever a sweep updates a cell; the Do loop ends after a full pass of four sweeps
        ' leaves it False.
        Dim iNext As Integer, MoveThere As Boolean = True
        Dim chunkSize2 As Integer, chunkLoops2 As Integer
        Try
            If Not frmProg Is Nothing Then
                frmProg.initBar("Creating Diagonal Debug", 0, 10, 1)
            End If

            'these rasters should be ready to use
            'both the DistanceAllocation raster and this DistanceAllocation raster should be the SAME size COLUMNS and ROWS

            nXSize = distRaster.sizeX
            nYSize = distRaster.sizeY
            ' distRaster's nodata marks unreached cells and non-sources alike; the mask's nodata
            ' marks cells that may not be written.
            pNoData = distRaster.bandList.Item(0).noDataValue
            aNoData = allocRaster.bandList.Item(0).noDataValue
            cNoData = maskRaster.bandList.Item(0).noDataValue
            cellSize = distRaster.cellSize

            'need to read a chunk every time, easiest thing I thought of
            chunkSize = 4194304 \ (nXSize * 2)
            chunkLoops = (nYSize \ chunkSize) + 1
            chunkSize2 = 4194304 \ (nYSize * 2)
            chunkLoops2 = (nXSize \ chunkSize2) + 1

            MoveThere = False
            iNext = 0

            ' One pass: forward row sweep pushing east, south-east, south and south-west; reverse
            ' row sweep pushing west, north-west, north and north-east; right-to-left column sweep
            ' pushing south, south-west, west and north-west; left-to-right column sweep from the
            ' bottom pushing north, north-east, east and south-east. In each sweep every target is
            ' visited after its source, so a value can travel far in one sweep.
            Do
                GC.Collect()
                MoveThere = False
                iNext += 1
                If Not frmProg Is Nothing Then
                    ' There is no known total, so progress cycles through 1 to 10.
                    i = iNext Mod 10 + 1
                    frmProg.updateProgress("", "Creating Diagonal Debug", i)
                End If

                'first do a top to bottom
                count0 = 0
                For m = 0 To chunkLoops - 1
                    inX = m * chunkSize
                    ' Row chunks overlap by one row: chunk m covers rows m * chunkSize to m *
                    ' chunkSize + chunkSize, and its last row is the next chunk's first, written
                    ' before the next chunk reads it, so updates cross chunk edges through it.
                    inLoop = chunkSize + 1
                    If inX + inLoop > nYSize Then
                        inLoop = nYSize - inX
                    End If

                    ' Buffers are cut to one element and collected before the next allocation, so
                    ' the previous chunk's arrays can be reclaimed first.
                    allocBuf = New Single(0) {}
                    distBuf = New Single(0) {}
                    maskBuf = New Int16(0) {}
                    GC.Collect()
                    ReDim allocBuf(nXSize * inLoop - 1)
                    ReDim distBuf(nXSize * inLoop - 1)
                    ReDim maskBuf(nXSize * inLoop - 1)

                    ' allocBuf and distBuf are written back to the rasters they were read from.
                    lTest = allocRaster.readBlock(0, inX, nXSize, inLoop, allocBuf)
                    lTest = distRaster.readBlock(0, inX, nXSize, inLoop, distBuf)
                    ' The mask is only read; this method never writes it.
                    lTest = maskRaster.readBlock(0, inX, nXSize, inLoop, maskBuf)

                    For iCur = 0 To inLoop - 1

                        For iPosInLine = 0 To nXSize - 1

                            index = iPosInLine + (iCur * nXSize)
                            curDist = distBuf(index)
                            funcVal = allocBuf(index)

                            ' Only cells with a distance act as sources; nodata cells wait until a
                            ' sweep reaches them.
                            If curDist <> CSng(pNoData) Then

                                'use the current cell distance and allocation
                                'to get the minimum cost distance
                                For iNbr = 0 To 3
                                    ' Neighbours outside the chunk are skipped; values cross chunk
                                    ' edges through the shared row or in a later sweep.
                                    x = iPosInLine + colOffset(iNbr)
                                    x1 = iCur + rowOffset(iNbr)
                                    If x >= 0 And x <= nXSize - 1 Then
                                        If x1 >= 0 And x1 <= inLoop - 1 Then
                                            'calculate the actual neighbor at the local
                                            'index, ie location +/- dx, dy
                                            y1 = x + (x1 * nXSize)
                                            ' Only the target is tested against the mask, so a
                                            ' masked cell that already has a distance can still
                                            ' spread.
                                            If maskBuf(y1) <> cNoData Then
                                                ' Example: curDist 20, cellSize 10 and a diagonal
                                                ' step give 20 + 1.414 * 10 = 34.14, which replaces
                                                ' a neighbour at 40 or one with no distance.
                                                varDist = CSng(curDist + (stepLength(iNbr) * cellSize))

                                                If distBuf(y1) = pNoData Then
                                                    distBuf(y1) = varDist
                                                    allocBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                ElseIf varDist < distBuf(y1) Then
                                                    distBuf(y1) = varDist
                                                    allocBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Next iNbr
                            End If
                        Next iPosInLine
                    Next iCur

                    ' Only distance and allocation go back; the mask buffer is discarded.
                    lTest = distRaster.writeBlock(0, inX, nXSize, inLoop, distBuf)
                    lTest = allocRaster.writeBlock(0, inX, nXSize, inLoop, allocBuf)

                Next m

                'now for the other diagonals
                iNext += 1
                If Not frmProg Is Nothing Then
                    i = iNext Mod 10 + 1
                    frmProg.updateProgress("", "Creating Diagonal Debug", i)
                End If

                'now start at the bottom right and go back
                For m = chunkLoops - 1 To 0 Step -1
                    inX = m * chunkSize
                    inLoop = chunkSize + 1
                    If inX + inLoop > nYSize Then
                        inLoop = nYSize - inX
                    End If

                    allocBuf = New Single(0) {}
                    distBuf = New Single(0) {}
                    maskBuf = New Int16(0) {}
                    GC.Collect()
                    ReDim distBuf(nXSize * inLoop - 1)
                    ReDim allocBuf(nXSize * inLoop - 1)
                    ReDim maskBuf(nXSize * inLoop - 1)

                    lTest = distRaster.readBlock(0, inX, nXSize, inLoop, distBuf)
                    lTest = allocRaster.readBlock(0, inX, nXSize, inLoop, allocBuf)
                    lTest = maskRaster.readBlock(0, inX, nXSize, inLoop, maskBuf)

                    For iCur = inLoop - 1 To 0 Step -1

                        For iPosInLine = nXSize - 1 To 0 Step -1
                            index = iPosInLine + (iCur * nXSize)
                            curDist = distBuf(index)
                            funcVal = allocBuf(index)

                            If curDist <> CSng(pNoData) Then
                                For iNbr = 4 To 7
                                    x = iPosInLine + colOffset(iNbr)
                                    x1 = iCur + rowOffset(iNbr)
                                    If x >= 0 And x <= nXSize - 1 Then
                                        If x1 >= 0 And x1 <= inLoop - 1 Then
                                            y1 = x + (x1 * nXSize)
                                            If maskBuf(y1) <> cNoData Then
                                                varDist = CSng(curDist + (stepLength(iNbr) * cellSize))

                                                If distBuf(y1) = pNoData Then
                                                    distBuf(y1) = varDist
                                                    allocBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                ElseIf varDist < distBuf(y1) Then
                                                    distBuf(y1) = varDist
                                                    allocBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Next iNbr
                            End If
                        Next iPosInLine
                    Next iCur

                    lTest = distRaster.writeBlock(0, inX, nXSize, inLoop, distBuf)
                    lTest = allocRaster.writeBlock(0, inX, nXSize, inLoop, allocBuf)
                Next m

                'now the column chunks, from the right edge going left
                iNext += 1
                If Not frmProg Is Nothing Then
                    i = iNext Mod 10 + 1
                    frmProg.updateProgress("", "Creating Diagonal Debug", i)
                End If

                ' Column chunks are blocks inLoop columns wide and nYSize rows tall with the same
                ' one-line overlap; chunkSize2 is 1048 columns for a 2000-row raster.
                For m = chunkLoops2 - 1 To 0 Step -1
                    inX = m * chunkSize2
                    inLoop = chunkSize2 + 1
                    If inX + inLoop > nXSize Then
                        inLoop = nXSize - inX
                    End If

                    allocBuf = New Single(0) {}
                    distBuf = New Single(0) {}
                    maskBuf = New Int16(0) {}
                    GC.Collect()
                    ReDim distBuf(nYSize * inLoop - 1)
                    ReDim allocBuf(nYSize * inLoop - 1)
                    ReDim maskBuf(nYSize * inLoop - 1)

                    lTest = distRaster.readBlock(inX, 0, inLoop, nYSize, distBuf)
                    lTest = allocRaster.readBlock(inX, 0, inLoop, nYSize, allocBuf)
                    lTest = maskRaster.readBlock(inX, 0, inLoop, nYSize, maskBuf)

                    ' Columns right to left within the chunk, rows top to bottom.
                    For iCur = inLoop - 1 To 0 Step -1
                        For iPosInLine = 0 To nYSize - 1
                            ' A column chunk is a block inLoop columns wide, so a cell sits at
                            ' iCur + row * inLoop. colOffset and rowOffset keep their meaning with
                            ' iCur as the column.
                            index = iCur + (iPosInLine * inLoop)
                            curDist = distBuf(index)
                            funcVal = allocBuf(index)

                            If curDist <> CSng(pNoData) Then
                                For iNbr = 2 To 5
                                    x = iCur + colOffset(iNbr)
                                    x1 = iPosInLine + rowOffset(iNbr)
                                    If x >= 0 And x <= inLoop - 1 Then
                                        If x1 >= 0 And x1 <= nYSize - 1 Then
                                            y1 = x + (x1 * inLoop)
                                            If maskBuf(y1) <> cNoData Then
                                                varDist = CSng(curDist + (stepLength(iNbr) * cellSize))

                                                If distBuf(y1) = pNoData Then
                                                    distBuf(y1) = varDist
                                                    allocBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                ElseIf varDist < distBuf(y1) Then
                                                    distBuf(y1) = varDist
                                                    allocBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Next iNbr
                            End If
                        Next iPosInLine
                    Next iCur

                    lTest = distRaster.writeBlock(inX, 0, inLoop, nYSize, distBuf)
                    lTest = allocRaster.writeBlock(inX, 0, inLoop, nYSize, allocBuf)
                Next m

                'now the column chunks, from the left edge going right
                iNext += 1
                If Not frmProg Is Nothing Then
                    i = iNext Mod 10 + 1
                    frmProg.updateProgress("", "Creating Diagonal Debug", i)
                End If

                ' The forward column sweep runs rows from the bottom so north targets come after
                ' their source.
                For m = 0 To chunkLoops2 - 1
                    inX = m * chunkSize2
                    inLoop = chunkSize2 + 1
                    If inX + inLoop > nXSize Then
                        inLoop = nXSize - inX
                    End If

                    allocBuf = New Single(0) {}
                    distBuf = New Single(0) {}
                    maskBuf = New Int16(0) {}
                    GC.Collect()
                    ReDim distBuf(nYSize * inLoop - 1)
                    ReDim allocBuf(nYSize * inLoop - 1)
                    ReDim maskBuf(nYSize * inLoop - 1)

                    lTest = distRaster.readBlock(inX, 0, inLoop, nYSize, distBuf)
                    lTest = allocRaster.readBlock(inX, 0, inLoop, nYSize, allocBuf)
                    lTest = maskRaster.readBlock(inX, 0, inLoop, nYSize, maskBuf)

                    For iCur = 0 To inLoop - 1
                        For iPosInLine = nYSize - 1 To 0 Step -1
                            index = iCur + (iPosInLine * inLoop)
                            curDist = distBuf(index)
                            funcVal = allocBuf(index)

                            If curDist <> CSng(pNoData) Then
                                ' Entries 6 to 9: north, north-east, east and south-east.
                                For iNbr = 6 To 9
                                    x = iCur + colOffset(iNbr)
                                    x1 = iPosInLine + rowOffset(iNbr)
                                    If x >= 0 And x <= inLoop - 1 Then
                                        If x1 >= 0 And x1 <= nYSize - 1 Then
                                            y1 = x + (x1 * inLoop)
                                            If maskBuf(y1) <> cNoData Then
                                                varDist = CSng(curDist + (stepLength(iNbr) * cellSize))

                                                If distBuf(y1) = pNoData Then
                                                    distBuf(y1) = varDist
                                                    allocBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                ElseIf varDist < distBuf(y1) Then
                                                    distBuf(y1) = varDist
                                                    allocBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Next iNbr
                            End If
                        Next iPosInLine
                    Next iCur

                    lTest = distRaster.writeBlock(inX, 0, inLoop, nYSize, distBuf)
                    lTest = allocRaster.writeBlock(inX, 0, inLoop, nYSize, allocBuf)
                Next m

            Loop Until MoveThere = False


            ' Releases the last chunk's buffers before returning.
            allocBuf = New Single(0) {}
            distBuf = New Single(0) {}
            maskBuf = New Int16(0) {}
            GC.Collect()
            Return True


        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.GetStackTraceInfo(), EmbeddedResources.GetString(15346), False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same four-sweep spreading as ETR_CostDASource, but each step is scaled by the source cell's
    ''' cost and that cost is copied to every neighbour the source wins, so a cost value travels
    ''' outward with the distance it produced. A neighbour is replaced when it has no distance or
    ''' the candidate is smaller in absolute value, so negative and positive distances compete by
    ''' magnitude. On rasters prepared by ETR_CreateHoleRasters, the seeded edge cells with distance
    ''' 0 and a signed cost are where spreading starts. Returns True, or False after logging an
    ''' exception.
    ''' </summary>
    Public Function ETR_CostDSource(ByRef distRaster As clsRaster, ByRef costRaster As clsRaster, ByRef maskRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim costBuf() As Single, distBuf() As Single
        Dim maskBuf() As Int16
        ReDim costBuf(0), distBuf(0), maskBuf(0)
        Dim i As Integer, x As Integer, lTest As Boolean
        Dim funcVal As Single, curDist As Single
        Dim iPosInLine As Integer, iNbr As Integer, iCur As Integer
        Dim y1 As Integer, x1 As Integer, varDist As Single
        Dim pNoData As Double, aNoData As Double, cNoData As Double, cellSize As Double
        Dim nXSize As Integer, nYSize As Integer
        Dim m As Integer, count0 As Integer
        Dim index As Integer
        Dim chunkSize As Integer, chunkLoops As Integer
        Dim inX As Integer, inLoop As Integer
        Dim iNext As Integer, MoveThere As Boolean = True
        Dim chunkSize2 As Integer, chunkLoops2 As Integer
        Try
            If Not frmProg Is Nothing Then
                ' Shows the form and pumps pending window messages once so it paints before the
                ' long sweeps start.
                frmProg.initBar("", 0, 10, 1)
                frmProg.Show()
                Application.DoEvents()
            End If

            'these rasters should be ready to use
            'both the distance raster and the cost raster should be the SAME size COLUMNS and ROWS

            nXSize = distRaster.sizeX
            nYSize = distRaster.sizeY
            pNoData = distRaster.bandList.Item(0).noDataValue
            aNoData = costRaster.bandList.Item(0).noDataValue
            cNoData = maskRaster.bandList.Item(0).noDataValue
            cellSize = distRaster.cellSize

            'need to read a chunk every time, easiest thing I thought of
            chunkSize = 4194304 \ nXSize
            chunkLoops = (nYSize \ chunkSize) + 1
            chunkSize2 = 4194304 \ nYSize
            chunkLoops2 = (nXSize \ chunkSize2) + 1

            MoveThere = False
            iNext = 0

            Do
                MoveThere = False
                GC.Collect()
                iNext += 1
                If Not frmProg Is Nothing Then
                    i = iNext Mod 10 + 1
                    frmProg.updateProgress("", "Creating Diagonal Debug", i)
                End If

                'first do a top to bottom
                count0 = 0
                For m = 0 To chunkLoops - 1
                    inX = m * chunkSize
                    inLoop = chunkSize + 1
                    If inX + inLoop > nYSize Then
                        inLoop = nYSize - inX
                    End If

                    costBuf = New Single(0) {}
                    distBuf = New Single(0) {}
                    maskBuf = New Int16(0) {}
                    GC.Collect()
                    ReDim costBuf(nXSize * inLoop - 1)
                    ReDim distBuf(nXSize * inLoop - 1)
                    ReDim maskBuf(nXSize * inLoop - 1)

                    ' costBuf carries costRaster values and distBuf carries distRaster values.
                    lTest = costRaster.readBlock(0, inX, nXSize, inLoop, costBuf)
                    lTest = distRaster.readBlock(0, inX, nXSize, inLoop, distBuf)
                    lTest = maskRaster.readBlock(0, inX, nXSize, inLoop, maskBuf)

                    For iCur = 0 To inLoop - 1

                        For iPosInLine = 0 To nXSize - 1
                            index = iPosInLine + (iCur * nXSize)
                            curDist = distBuf(index)
                            ' funcVal is the source's cost: it scales the step and is copied to
                            ' each neighbour the source wins.
                            funcVal = costBuf(index)

                            If curDist <> CSng(pNoData) Then

                                'use the current cell distance and cost
                                'to get the minimum cost distance
                                For iNbr = 0 To 3
                                    x = iPosInLine + colOffset(iNbr)
                                    x1 = iCur + rowOffset(iNbr)
                                    If x >= 0 And x <= nXSize - 1 Then
                                        If x1 >= 0 And x1 <= inLoop - 1 Then
                                            'calculate the actual neighbor at the local
                                            'index, ie location +/- dx, dy
                                            y1 = x + (x1 * nXSize)
                                            If maskBuf(y1) <> cNoData Then
                                                ' Example: curDist -5, cost -0.5, cellSize 10 and a
                                                ' diagonal step give -5 + (-0.5 * 1.414 * 10) =
                                                ' -12.07; a neighbour at 15 is replaced since 12.07
                                                ' < 15, one at -10 is not.
                                                varDist = CSng(curDist + (funcVal * stepLength(iNbr) * cellSize))

                                                If distBuf(y1) = pNoData Then
                                                    distBuf(y1) = varDist
                                                    costBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                ElseIf Math.Abs(varDist) < Math.Abs(distBuf(y1)) Then
                                                    distBuf(y1) = varDist
                                                    costBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Next iNbr
                            End If
                        Next iPosInLine
                    Next iCur

                    lTest = distRaster.writeBlock(0, inX, nXSize, inLoop, distBuf)
                    ' Both rasters go back; costRaster now carries the spread cost values as well.
                    lTest = costRaster.writeBlock(0, inX, nXSize, inLoop, costBuf)
                Next m

                'now for the other diagonals
                iNext += 1
                If Not frmProg Is Nothing Then
                    i = iNext Mod 10 + 1
                    frmProg.updateProgress("", "Creating Diagonal Debug", i)
                End If

                'now start at the bottom right and go back
                For m = chunkLoops - 1 To 0 Step -1
                    inX = m * chunkSize
                    inLoop = chunkSize + 1
                    If inX + inLoop > nYSize Then
                        inLoop = nYSize - inX
                    End If

                    costBuf = New Single(0) {}
                    distBuf = New Single(0) {}
                    maskBuf = New Int16(0) {}
                    GC.Collect()
                    ReDim distBuf(nXSize * inLoop - 1)
                    ReDim costBuf(nXSize * inLoop - 1)
                    ReDim maskBuf(nXSize * inLoop - 1)

                    lTest = distRaster.readBlock(0, inX, nXSize, inLoop, distBuf)
                    lTest = costRaster.readBlock(0, inX, nXSize, inLoop, costBuf)
                    lTest = maskRaster.readBlock(0, inX, nXSize, inLoop, maskBuf)

                    For iCur = inLoop - 1 To 0 Step -1

                        For iPosInLine = nXSize - 1 To 0 Step -1
                            index = iPosInLine + (iCur * nXSize)
                            curDist = distBuf(index)
                            funcVal = costBuf(index)

                            If curDist <> CSng(pNoData) Then
                                ' Reverse row sweep: west, north-west, north and north-east.
                                For iNbr = 4 To 7
                                    x = iPosInLine + colOffset(iNbr)
                                    x1 = iCur + rowOffset(iNbr)
                                    If x >= 0 And x <= nXSize - 1 Then
                                        If x1 >= 0 And x1 <= inLoop - 1 Then
                                            y1 = x + (x1 * nXSize)
                                            If maskBuf(y1) <> cNoData Then
                                                varDist = CSng(curDist + (funcVal * stepLength(iNbr) * cellSize))

                                                If distBuf(y1) = pNoData Then
                                                    distBuf(y1) = varDist
                                                    costBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                ElseIf Math.Abs(varDist) < Math.Abs(distBuf(y1)) Then
                                                    distBuf(y1) = varDist
                                                    costBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Next iNbr
                            End If
                        Next iPosInLine
                    Next iCur

                    lTest = distRaster.writeBlock(0, inX, nXSize, inLoop, distBuf)
                    lTest = costRaster.writeBlock(0, inX, nXSize, inLoop, costBuf)
                Next m

                'Next part
                'separate this algorithm similar to the one above, now in column chunks

                iNext += 1
                If Not frmProg Is Nothing Then
                    i = iNext Mod 10 + 1
                    frmProg.updateProgress("", "Creating Diagonal Debug", i)
                End If

                'start at the right edge and go left
                For m = chunkLoops2 - 1 To 0 Step -1
                    inX = m * chunkSize2
                    inLoop = chunkSize2 + 1
                    If inX + inLoop > nXSize Then
                        inLoop = nXSize - inX
                    End If

                    costBuf = New Single(0) {}
                    distBuf = New Single(0) {}
                    maskBuf = New Int16(0) {}
                    GC.Collect()
                    ReDim distBuf(nYSize * inLoop - 1)
                    ReDim costBuf(nYSize * inLoop - 1)
                    ReDim maskBuf(nYSize * inLoop - 1)

                    lTest = distRaster.readBlock(inX, 0, inLoop, nYSize, distBuf)
                    lTest = costRaster.readBlock(inX, 0, inLoop, nYSize, costBuf)
                    lTest = maskRaster.readBlock(inX, 0, inLoop, nYSize, maskBuf)

                    For iCur = inLoop - 1 To 0 Step -1

                        For iPosInLine = 0 To nYSize - 1
                            ' Column-chunk buffers hold inLoop cells per row, as in
                            ' ETR_CostDASource.
                            index = iCur + (iPosInLine * inLoop)
                            curDist = distBuf(index)
                            funcVal = costBuf(index)

                            If curDist <> CSng(pNoData) Then
                                ' South, south-west, west and north-west.
                                For iNbr = 2 To 5
                                    x = iCur + colOffset(iNbr)
                                    x1 = iPosInLine + rowOffset(iNbr)
                                    If x >= 0 And x <= inLoop - 1 Then
                                        If x1 >= 0 And x1 <= nYSize - 1 Then
                                            y1 = x + (x1 * inLoop)
                                            If maskBuf(y1) <> cNoData Then
                                                varDist = CSng(curDist + (funcVal * stepLength(iNbr) * cellSize))

                                                If distBuf(y1) = pNoData Then
                                                    distBuf(y1) = varDist
                                                    costBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                ElseIf Math.Abs(varDist) < Math.Abs(distBuf(y1)) Then
                                                    distBuf(y1) = varDist
                                                    costBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Next iNbr

                            End If
                        Next iPosInLine
                    Next iCur

                    lTest = distRaster.writeBlock(inX, 0, inLoop, nYSize, distBuf)
                    lTest = costRaster.writeBlock(inX, 0, inLoop, nYSize, costBuf)
                Next m


                'now start at the left edge and go right
                iNext += 1
                If Not frmProg Is Nothing Then
                    i = iNext Mod 10 + 1
                    frmProg.updateProgress("", "Creating Diagonal Debug", i)
                End If

                For m = 0 To chunkLoops2 - 1
                    inX = m * chunkSize2
                    inLoop = chunkSize2 + 1
                    If inX + inLoop > nXSize Then
                        inLoop = nXSize - inX
                    End If

                    costBuf = New Single(0) {}
                    distBuf = New Single(0) {}
                    maskBuf = New Int16(0) {}
                    GC.Collect()
                    ReDim distBuf(nYSize * inLoop - 1)
                    ReDim costBuf(nYSize * inLoop - 1)
                    ReDim maskBuf(nYSize * inLoop - 1)

                    lTest = distRaster.readBlock(inX, 0, inLoop, nYSize, distBuf)
                    lTest = costRaster.readBlock(inX, 0, inLoop, nYSize, costBuf)
                    lTest = maskRaster.readBlock(inX, 0, inLoop, nYSize, maskBuf)

                    For iCur = 0 To inLoop - 1
                        For iPosInLine = nYSize - 1 To 0 Step -1
                            index = iCur + (iPosInLine * inLoop)
                            curDist = distBuf(index)
                            funcVal = costBuf(index)

                            If curDist <> CSng(pNoData) Then
                                ' North, north-east, east and south-east.
                                For iNbr = 6 To 9
                                    x = iCur + colOffset(iNbr)
                                    x1 = iPosInLine + rowOffset(iNbr)
                                    If x >= 0 And x <= inLoop - 1 Then
                                        If x1 >= 0 And x1 <= nYSize - 1 Then
                                            y1 = x + (x1 * inLoop)
                                            If maskBuf(y1) <> cNoData Then
                                                varDist = CSng(curDist + (funcVal * stepLength(iNbr) * cellSize))

                                                If distBuf(y1) = pNoData Then
                                                    distBuf(y1) = varDist
                                                    costBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                ElseIf Math.Abs(varDist) < Math.Abs(distBuf(y1)) Then
                                                    distBuf(y1) = varDist
                                                    costBuf(y1) = funcVal
                                                    MoveThere = True
                                                    count0 += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                Next iNbr
                            End If
                        Next iPosInLine
                    Next iCur

                    lTest = distRaster.writeBlock(inX, 0, inLoop, nYSize, distBuf)
                    lTest = costRaster.writeBlock(inX, 0, inLoop, nYSize, costBuf)
                Next m
            Loop Until MoveThere = False

            ' Releases the last chunk's buffers before returning.
            costBuf = New Single(0) {}
            distBuf = New Single(0) {}
            maskBuf = New Int16(0) {}
            GC.Collect()
            Return True

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.GetStackTraceInfo(), EmbeddedResources.GetString(15379), False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a Float32 raster at sRasterPath from contRaster with Single.MinValue as nodata,
    ''' blending two allocation values by distance. Where contRaster has nodata its value is copied,
    ''' where any of the four inputs has nodata the output is nodata, and elsewhere each allocation
    ''' is weighted by the distance to the other, so the nearer allocation counts more. Rows are
    ''' read and written one at a time, so every input must have contRaster's column and row counts.
    ''' Returns the new raster, or Nothing after logging an exception.
    ''' </summary>
    Public Function ETR_ContourMath(ByRef contRaster As clsRaster, ByRef alloc1Raster As clsRaster, ByRef dist1Raster As clsRaster, ByRef alloc2Raster As clsRaster, ByRef dist2Raster As clsRaster, sRasterPath As String, ByRef frmProg As frmRun) As clsRaster
        Dim contLine() As Single, alloc1() As Single, dist1() As Single
        Dim alloc2() As Single, dist2() As Single, MathAttr() As Single
        ReDim contLine(0), alloc1(0), dist1(0), alloc2(0), dist2(0), MathAttr(0)
        Dim iCol As Integer, iRow As Integer, x As Integer
        Dim iStep As Integer, iCur As Integer, iPct As Integer
        Dim sNodata As Double, test1 As Long
        Dim outRaster As New clsRaster, lTest As Boolean
        Dim alloc1Ct As Single, alloc2Ct As Single, dist1Ct As Single
        Dim nVal As Single
        Dim nXSize As Integer, nYSize As Integer
        Dim a1NoData As Double, d1NoData As Double, a2NoData As Double
        Dim d2NoData As Double, outNoData As Double
        Dim Thistype As DataType, lHold As Boolean
        Dim i As Long
        iStep = 1
        iCur = 0
        Try

            If Not frmProg Is Nothing Then
                Call LogWriter.SetMaxMinProgBar(100, x, iStep)
                frmProg.initBar("Verifying Continuous Contours", 0, x, iStep)
            End If
            nXSize = contRaster.sizeX
            nYSize = contRaster.sizeY
            sNodata = contRaster.bandList.Item(0).noDataValue
            a1NoData = alloc1Raster.bandList.Item(0).noDataValue
            d1NoData = dist1Raster.bandList.Item(0).noDataValue
            a2NoData = alloc2Raster.bandList.Item(0).noDataValue
            d2NoData = dist2Raster.bandList.Item(0).noDataValue

            'most times you are going to want to do a float32 raster type
            Thistype = DataType.GDT_Float32
            outNoData = Single.MinValue
            ' One band of Float32 with Single.MinValue as nodata, so any other Single is a valid
            ' result.
            lHold = outRaster.createFromRaster(sRasterPath, contRaster, 1, outNoData, Thistype)

            ' All six buffers hold one row of nXSize values.
            lHold = RasterFileTools.ETR_RedimSingle(contLine, nXSize, 1)
            lHold = RasterFileTools.ETR_RedimSingle(alloc1, nXSize, 1)
            lHold = RasterFileTools.ETR_RedimSingle(dist1, nXSize, 1)
            lHold = RasterFileTools.ETR_RedimSingle(alloc2, nXSize, 1)
            lHold = RasterFileTools.ETR_RedimSingle(dist2, nXSize, 1)
            lHold = RasterFileTools.ETR_RedimSingle(MathAttr, nXSize, 1)

            i = 0
            For iRow = 0 To nYSize - 1
                If Not frmProg Is Nothing Then
                    ' Progress is measured in rows and snapped down to a multiple of iStep.
                    iPct = CInt(i * 100 \ nYSize)
                    If iPct - iCur >= iStep Then
                        iCur = (iPct \ iStep) * iStep
                        frmProg.updateProgress("", iCur.ToString & " % Completed", iCur)
                    End If
                End If

                lTest = contRaster.readBlock(0, iRow, nXSize, 1, contLine)
                test1 = alloc1Raster.readBlock(0, iRow, nXSize, 1, alloc1)
                test1 = dist1Raster.readBlock(0, iRow, nXSize, 1, dist1)
                test1 = alloc2Raster.readBlock(0, iRow, nXSize, 1, alloc2)
                test1 = dist2Raster.readBlock(0, iRow, nXSize, 1, dist2)

                For iCol = 0 To nXSize - 1
                    If contLine(iCol) = sNodata Then
                        ' These cells keep contRaster's own value, its nodata value.
                        MathAttr(iCol) = contLine(iCol)
                    Else
                        ' Any nodata among the two allocations and two distances gives outNoData.
                        If alloc2(iCol) = a2NoData Or dist2(iCol) = d2NoData Or alloc1(iCol) = a1NoData Or dist1(iCol) = d1NoData Then
                            MathAttr(iCol) = CSng(outNoData)
                        Else
                            'each allocation is weighted by the distance to the other one
                            alloc1Ct = alloc2(iCol) * dist1(iCol)
                            alloc2Ct = alloc1(iCol) * dist2(iCol)
                            dist1Ct = dist1(iCol) + dist2(iCol)
                            ' Example: alloc1 100 at dist1 10 and alloc2 110 at dist2 30 give (110
                            ' * 10 + 100 * 30) / 40 = 102.5, closer to the nearer allocation.
                            nVal = (alloc1Ct + alloc2Ct) / dist1Ct
                            MathAttr(iCol) = nVal
                        End If
                    End If
                Next iCol

                ' Each row is written as soon as it is computed; statistics follow after the last
                ' row.
                lHold = outRaster.writeBlock(0, iRow, nXSize, 1, MathAttr)
                i = i + 1
            Next iRow

            outRaster.ComputeStats()
            Return outRaster


        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.GetStackTraceInfo(), EmbeddedResources.GetString(15410), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a Float32 raster at mathRasterPath from surfRaster, nodata Single.MinValue, that adds
    ''' holeRaster to baseRaster. Cells where surfRaster has nodata keep that value, cells where
    ''' baseRaster has nodata get the output nodata, and elsewhere the base value is used, plus the
    ''' hole value where holeRaster has data. Example: base 250 and hole -3.5 give 246.5; base 250
    ''' with hole nodata gives 250. Returns the raster, or Nothing after logging an exception.
    ''' </summary>
    Public Function ETR_ContourMath2(ByRef surfRaster As clsRaster, ByRef baseRaster As clsRaster, ByRef holeRaster As clsRaster, ByVal mathRasterPath As String, ByRef frmProg As frmRun) As clsRaster
        Dim test1 As Long
        Dim contLine() As Single, baseLine() As Single
        Dim holeLine() As Single, MathAttr() As Single
        ReDim contLine(0), baseLine(0), holeLine(0), MathAttr(0)
        Dim iPercent As Integer, iCol As Integer, x As Integer
        Dim iStep As Integer, iCur As Integer
        Dim iRow As Integer, nextVal As Single
        Dim baseReturn As Double, outRaster As New clsRaster, lTest As Boolean
        Dim Thistype As DataType, lHold As Boolean, outNoData As Double
        Dim c As Long, nXSize As Integer, nYSize As Integer
        Dim surfaceNodata As Double, holeNoDataatio As Double
        iStep = 1
        iCur = 0
        Try

            If Not frmProg Is Nothing Then
                Call LogWriter.SetMaxMinProgBar(100, x, iStep)
                frmProg.initBar("Verifying Continuous Contours", 0, x, iStep)
            End If

            nXSize = surfRaster.sizeX
            nYSize = surfRaster.sizeY
            surfaceNodata = surfRaster.bandList.Item(0).noDataValue
            baseReturn = baseRaster.bandList.Item(0).noDataValue
            holeNoDataatio = holeRaster.bandList.Item(0).noDataValue


            Thistype = DataType.GDT_Float32
            outNoData = Single.MinValue
            lHold = outRaster.createFromRaster(mathRasterPath, surfRaster, 1, outNoData, Thistype)


            lHold = RasterFileTools.ETR_RedimSingle(contLine, nXSize, 1)
            lHold = RasterFileTools.ETR_RedimSingle(baseLine, nXSize, 1)
            lHold = RasterFileTools.ETR_RedimSingle(holeLine, nXSize, 1)
            lHold = RasterFileTools.ETR_RedimSingle(MathAttr, nXSize, 1)

            c = 0
            For iRow = 0 To nYSize - 1
                If Not frmProg Is Nothing Then
                    iPercent = CInt(c * 100 \ nYSize)
                    If iPercent - iCur >= iStep Then
                        iCur = (iPercent \ iStep) * iStep
                        frmProg.updateProgress("", iCur.ToString & " % Completed", iCur)
                    End If
                End If

                lTest = surfRaster.readBlock(0, iRow, nXSize, 1, contLine)
                test1 = baseRaster.readBlock(0, iRow, nXSize, 1, baseLine)
                test1 = holeRaster.readBlock(0, iRow, nXSize, 1, holeLine)
                For iCol = 0 To nXSize - 1
                    If contLine(iCol) = surfaceNodata Then
                        MathAttr(iCol) = contLine(iCol)
                    Else
                        If baseLine(iCol) = baseReturn Then
                            MathAttr(iCol) = CSng(outNoData)
                        Else
                            nextVal = baseLine(iCol)
                            ' Nodata in holeRaster means no adjustment for that cell.
                            If holeLine(iCol) <> holeNoDataatio Then
                                nextVal = nextVal + holeLine(iCol)
                            End If
                            MathAttr(iCol) = nextVal
                        End If
                    End If
                Next iCol

                ' Rows are written one at a time; all three inputs must match surfRaster's size.
                lHold = outRaster.writeBlock(0, iRow, nXSize, 1, MathAttr)

                c = c + 1
            Next iRow

            lHold = outRaster.ComputeStats()
            Return outRaster

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message & LogWriter.GetStackTraceInfo(), EmbeddedResources.GetString(15441), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Seeds the edges of nodata gaps in inRaster: a data cell with nodata on one side and data on
    ''' the other, along a column or a row, gets a signed value from the inward neighbour's slope in
    ''' costRaster, plus distance 0 in distRaster if it had no cost yet. Columns go first, then
    ''' rows; the row pass reads back what the column pass wrote and keeps the larger magnitude. The
    ''' row pass also writes 1 into maskRaster wherever inRaster has nodata. Returns the last block
    ''' read result, or False if a buffer cannot be sized or an exception occurs.
    ''' </summary>
    Public Function ETR_CreateHoleRasters(ByRef inRaster As clsRaster, ByRef slopeRaster As clsRaster, ByRef distRaster As clsRaster, ByRef costRaster As clsRaster, ByRef maskRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim contLine() As Single, slopeLine() As Single
        ReDim contLine(0), slopeLine(0)
        Dim i As Integer, j As Integer, h As Integer
        Dim angleAvg As Double
        Dim sign As Integer
        Dim dNoDataIn As Double
        Dim x As Integer, y As Integer, iStep As Integer, iPct As Integer
        Dim lTest As Boolean, lTemp As Boolean
        Dim distLine() As Single, costLine() As Single
        ReDim distLine(0), costLine(0)
        Dim nJunk() As Int16
        ReDim nJunk(0)
        iStep = 1
        y = 0
        Try
            Dim nXSize As Integer, nYSize As Integer
            Dim dCellSizein As Double
            Dim angleNoData As Double, distNoData As Double, costNoData As Double

            If Not frmProg Is Nothing Then
                Call LogWriter.SetMaxMinProgBar(100, x, iStep)
                frmProg.initBar("Verifying Continuous Contours", 0, x, iStep)
            End If

            nXSize = inRaster.sizeX
            nYSize = inRaster.sizeY
            dCellSizein = inRaster.cellSize
            dNoDataIn = inRaster.bandList.Item(0).noDataValue
            angleNoData = slopeRaster.bandList.Item(0).noDataValue
            distNoData = distRaster.bandList.Item(0).noDataValue
            costNoData = costRaster.bandList.Item(0).noDataValue

            ' Column buffers first, one column of nYSize rows; each resize runs only if the
            ' previous one succeeded.
            lTest = RasterFileTools.ETR_RedimSingle(contLine, 1, nYSize)
            If lTest Then lTest = RasterFileTools.ETR_RedimSingle(slopeLine, 1, nYSize)
            If lTest Then lTest = RasterFileTools.ETR_RedimSingle(distLine, 1, nYSize)
            If lTest Then lTest = RasterFileTools.ETR_RedimSingle(costLine, 1, nYSize)

            If lTest Then
                Dim xNext As Long

                'first go down each column
                xNext = 0
                For i = 0 To nXSize - 1
                    If Not frmProg Is Nothing Then
                        iPct = CInt(xNext * 100 \ nXSize)
                        If iPct - y >= iStep Then
                            y = (iPct \ iStep) * iStep
                            frmProg.updateProgress("", y.ToString & " % Completed", y)
                        End If
                    End If

                    lTest = inRaster.readBlock(i, 0, 1, nYSize, contLine)
                    lTest = slopeRaster.readBlock(i, 0, 1, nYSize, slopeLine)
                    lTest = distRaster.readBlock(i, 0, 1, nYSize, distLine)
                    lTest = costRaster.readBlock(i, 0, 1, nYSize, costLine)

                    ' The two end cells of each column have only one neighbour and are skipped.
                    For j = 1 To nYSize - 2

                        If contLine(j) <> dNoDataIn Then
                            angleAvg = 0
                            ' Above is nodata: the inward neighbour is below, so its slope is used
                            ' and ETR_GetSign walks downward. If below is nodata too the cell is
                            ' isolated and angleAvg stays 0.
                            If contLine(j - 1) = dNoDataIn Then
                                If contLine(j + 1) <> dNoDataIn Then
                                    ' Example: slope 250 below gives 2.5; if values rise going
                                    ' inward ETR_GetSign returns -1 and angleAvg becomes -2.5.
                                    angleAvg = slopeLine(j + 1) / 100.0F
                                    sign = ETR_GetSign(contLine, j, 1, dNoDataIn)
                                    angleAvg = angleAvg * sign
                                End If
                            ElseIf contLine(j + 1) = dNoDataIn Then
                                angleAvg = slopeLine(j - 1) / 100.0F
                                sign = ETR_GetSign(contLine, j, -1, dNoDataIn)
                                angleAvg = angleAvg * sign
                            End If

                            ' angleAvg is 0 when the cell is no edge, when the slope is 0 or when
                            ' ETR_GetSign finds no differing value; such cells are left as they
                            ' are.
                            If angleAvg <> 0 Then
                                If costLine(j) <> CSng(costNoData) Then
                                    ' An existing cost is replaced only by a larger magnitude:
                                    ' -2.5 replaces 1.0, while 0.5 does not replace -1.0.
                                    If System.Math.Abs(costLine(j)) < System.Math.Abs(angleAvg) Then
                                        costLine(j) = CSng(angleAvg)
                                    End If
                                Else
                                    ' A first seed also sets distance 0, so the cell carries a
                                    ' known distance from here on.
                                    costLine(j) = CSng(angleAvg)
                                    distLine(j) = 0
                                End If
                            End If
                        End If
                    Next j
                    ' This next statement writes the data out to the raster.

                    lTemp = distRaster.writeBlock(i, 0, 1, nYSize, distLine)
                    ' Whole columns go back; cells not seeded keep the values read.
                    lTemp = costRaster.writeBlock(i, 0, 1, nYSize, costLine)
                    xNext += 1
                Next i

                'now do the same along each row and write the edges to the mask
                lTest = RasterFileTools.ETR_RedimSingle(contLine, nXSize, 1)
                lTest = RasterFileTools.ETR_RedimSingle(slopeLine, nXSize, 1)
                lTest = RasterFileTools.ETR_RedimSingle(distLine, nXSize, 1)
                lTest = RasterFileTools.ETR_RedimSingle(costLine, nXSize, 1)
                lTest = RasterFileTools.ETR_RedimShort(nJunk, nXSize, 1)
                If Not frmProg Is Nothing Then
                    ' The progress bar restarts for the row pass.
                    Call LogWriter.SetMaxMinProgBar(100, x, iStep)
                    frmProg.initBar("Verifying Continuous Contours", 0, x, iStep)
                End If

                xNext = 0
                y = 0
                For h = 0 To nYSize - 1
                    If Not frmProg Is Nothing Then
                        iPct = CInt(xNext * 100 \ nYSize)
                        If iPct - y >= iStep Then
                            y = (iPct \ iStep) * iStep
                            frmProg.updateProgress("", y.ToString & " % Completed", y)
                        End If
                    End If

                    lTest = inRaster.readBlock(0, h, nXSize, 1, contLine)
                    lTest = slopeRaster.readBlock(0, h, nXSize, 1, slopeLine)
                    'read in the distRaster, it will have a NODATA band to replace
                    lTest = distRaster.readBlock(0, h, nXSize, 1, distLine)
                    'read in the costRaster, it will have a NODATA band and actual values to replace
                    lTest = costRaster.readBlock(0, h, nXSize, 1, costLine)

                    'assume the maskRaster just went through the FIRST mask
                    lTest = maskRaster.readBlock(0, h, nXSize, 1, nJunk)

                    'first deal with the first in the row
                    If contLine(0) = dNoDataIn Then nJunk(0) = 1

                    ' Nodata cells get mask value 1 and are not candidates; data cells follow the
                    ' column-pass rules, now comparing left and right neighbours.
                    For j = 1 To nXSize - 2
                        If contLine(j) = dNoDataIn Then
                            nJunk(j) = 1
                        Else
                            angleAvg = 0
                            If contLine(j - 1) = dNoDataIn Then
                                If contLine(j + 1) <> dNoDataIn Then
                                    angleAvg = slopeLine(j + 1) / 100.0F
                                    sign = ETR_GetSign(contLine, j, 1, dNoDataIn)
                                    angleAvg = angleAvg * sign
                                End If
                            ElseIf contLine(j + 1) = dNoDataIn Then
                                angleAvg = slopeLine(j - 1) / 100.0F
                                sign = ETR_GetSign(contLine, j, -1, dNoDataIn)
                                angleAvg = angleAvg * sign
                            End If

                            If angleAvg <> 0 Then
                                If costLine(j) <> CSng(costNoData) Then
                                    If System.Math.Abs(costLine(j)) < System.Math.Abs(angleAvg) Then
                                        costLine(j) = CSng(angleAvg)
                                    End If
                                Else
                                    costLine(j) = CSng(angleAvg)
                                    distLine(j) = 0
                                End If
                            End If
                        End If
                    Next j

                    'then the last in the row
                    If contLine(nXSize - 1) = dNoDataIn Then nJunk(nXSize - 1) = 1

                    lTemp = distRaster.writeBlock(0, h, nXSize, 1, distLine)
                    lTemp = costRaster.writeBlock(0, h, nXSize, 1, costLine)
                    ' The mask row is written every time, since nodata cells, including the row
                    ' ends, are always set to 1.
                    lTemp = maskRaster.writeBlock(0, h, nXSize, 1, nJunk)

                    xNext += 1
                Next h
            End If

            Return lTest


        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ETR_GetSign(ByRef grid() As Single, ByVal index As Integer, ByVal dir As Integer, ByVal dNoData As Double) As Integer
        'This function will return a value of -1 if we are starting at an upward sloping edge,
        'and a value of 1 if we are starting at a downward sloping edge. This property
        'determines the sign of the slope in the computation of delta z, according to the
        'equation:
        '
        '    cost = grid(index)
        '
        '    dz = cost * -slope
        '
        'We only need to observe the slope in comparison to the opposite rim only. In
        'this way will be able to determine whether the given linear feature curves from
        'our known values into the NoData.
        '
        'int index: the index of our current location
        'int dir: either +1 or -1

        Dim bQuit As Boolean = False
        ' Walks from index + dir while values equal grid(index), so a plateau is crossed; the
        ' first different data value decides the sign. Reaching nodata or either end of the array
        ' first returns 0. Example: 100, 100, 105 walking right from the first cell gives -1; 100,
        ' 100, 95 gives 1.
        Dim returnVal As Integer
        Dim spreadDir As Integer = 0
        Dim curPos As Integer = index + dir
        Try
            Dim thisVal As Single = grid(index)

            'We want to track the direction of the edge (whether it is ascending or descending)
            While Not (bQuit)
                ' The walk stops at either end of the buffer rather than wrapping.
                If (curPos >= 0) And (curPos < grid.Length()) Then
                    If (grid(curPos) <> CSng(dNoData)) Then
                        If (grid(curPos) > thisVal) Then
                            spreadDir = -1
                            bQuit = True
                        ElseIf (grid(curPos) < thisVal) Then
                            spreadDir = 1
                            bQuit = True
                        Else
                            curPos = curPos + dir
                        End If
                    Else
                        bQuit = True 'we hit the NODATA term
                    End If
                Else
                    bQuit = True 'we are at the end of our grid
                End If
            End While
            returnVal = spreadDir

            Return returnVal


        Catch ex As Exception

            ' An exception also yields 0, which makes angleAvg 0 in ETR_CreateHoleRasters so the
            ' cell is left alone.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Copies every feature of inLayer into outLayer with its geometry replaced by what
    ''' GeometryTo3D returns for inTin and bVertex. Points, multipoints and line strings are
    ''' converted whole; polygon layers get a new Polygon25D or MultiPolygon25D container per
    ''' feature, filled part by part. Layers of any other geometry type produce no output. Returns
    ''' True, or False if an exception stops it partway, with earlier features already written.
    ''' </summary>
    Public Function ETR_FeaturesTo3DTin(ByRef inLayer As clsLayer, ByRef inTin As clsTin, ByRef outLayer As clsLayer, bVertex As Boolean) As Boolean
        Dim pFeat As Feature
        Dim pGeom As Geometry
        Dim pGeom1 As Geometry
        Dim pFeat1 As Feature
        Dim pFeat2 As Feature
        Dim pPt As Geometry
        Dim MPart As Integer
        Dim pRing As Geometry
        Dim ringType As OSGeo.OGR.wkbGeometryType
        Dim MultiPointFound As OSGeo.OGR.Geometry
        Dim GeoPType As OSGeo.OGR.wkbGeometryType
        Dim NGeoPType As OSGeo.OGR.wkbGeometryType
        Try
            'This sub will make a geometry for input into a DB, used for Vertex creation
            'it takes the original shape and creates a new one with the heights from the TIN
            Dim testing As Integer
            'now we deal with our features, and testing types

            inLayer.hLayer.ResetReading()
            ' ResetReading makes iteration start at the first feature even if the layer was read
            ' before.
            If inLayer.geometryType = wkbGeometryType.wkbPoint Or inLayer.geometryType = wkbGeometryType.wkbPoint25D Then
                pFeat = inLayer.hLayer.GetNextFeature()
                While Not pFeat Is Nothing
                    pGeom = pFeat.GetGeometryRef()
                    pGeom1 = GeometryTo3D(pGeom, inTin, bVertex)

                    ' The input feature object is reused: its geometry is replaced and it is then
                    ' created in outLayer, so its attributes go along.
                    testing = pFeat.SetGeometry(pGeom1)
                    testing = outLayer.hLayer.CreateFeature(pFeat)
                    pFeat = inLayer.hLayer.GetNextFeature()
                End While

            ElseIf inLayer.geometryType = wkbGeometryType.wkbMultiPoint Or inLayer.geometryType = wkbGeometryType.wkbMultiPoint25D Then
                pFeat1 = inLayer.hLayer.GetNextFeature()

                While Not pFeat1 Is Nothing
                    pGeom = pFeat1.GetGeometryRef()
                    pGeom1 = GeometryTo3D(pGeom, inTin, bVertex)
                    testing = pFeat1.SetGeometry(pGeom1)
                    testing = outLayer.hLayer.CreateFeature(pFeat1)
                    pFeat1 = inLayer.hLayer.GetNextFeature()

                End While

            ElseIf inLayer.geometryType = wkbGeometryType.wkbLineString Or inLayer.geometryType = wkbGeometryType.wkbLineString25D Then
                pFeat2 = inLayer.hLayer.GetNextFeature()

                While Not pFeat2 Is Nothing
                    pGeom = pFeat2.GetGeometryRef()
                    pGeom1 = GeometryTo3D(pGeom, inTin, bVertex)

                    testing = pFeat2.SetGeometry(pGeom1)
                    testing = outLayer.hLayer.CreateFeature(pFeat2)
                    pFeat2 = inLayer.hLayer.GetNextFeature()

                End While

            ElseIf inLayer.geometryType = wkbGeometryType.wkbPolygon Or inLayer.geometryType = wkbGeometryType.wkbPolygon25D Then
                Dim pFeat3 As Feature = inLayer.hLayer.GetNextFeature()

                While Not pFeat3 Is Nothing
                    pGeom = pFeat3.GetGeometryRef()
                    GeoPType = pGeom.GetGeometryType
                    MultiPointFound = Nothing
                    ' The container type follows the feature's own geometry, so a polygon layer
                    ' holding multipolygons still gets a multi container.
                    If GeoPType = wkbGeometryType.wkbMultiPolygon Or GeoPType = wkbGeometryType.wkbMultiPolygon25D Then
                        MultiPointFound = New OSGeo.OGR.Geometry(wkbGeometryType.wkbMultiPolygon25D)
                    Else
                        MultiPointFound = New OSGeo.OGR.Geometry(wkbGeometryType.wkbPolygon25D)
                    End If

                    Dim partCount As Integer = pGeom.GetGeometryCount
                    Dim i As Integer

                    ' Parts reported as polygons or as line strings are converted; parts of any
                    ' other type are skipped.
                    For i = 0 To partCount - 1
                        pGeom1 = pGeom.GetGeometryRef(i)

                        NGeoPType = pGeom1.GetGeometryType
                        If NGeoPType = wkbGeometryType.wkbPolygon Or NGeoPType = wkbGeometryType.wkbPolygon25D Then

                            Dim ringCount As Integer = pGeom1.GetGeometryCount
                            ' A polygon part with more than one ring also has each ring reported
                            ' as a line string converted and added on its own, before the whole
                            ' part is added.
                            If ringCount > 1 Then
                                Dim inP As Integer
                                For inP = 0 To ringCount - 1
                                    pRing = pGeom1.GetGeometryRef(inP)
                                    ringType = pRing.GetGeometryType
                                    If ringType = wkbGeometryType.wkbLineString Or NGeoPType = wkbGeometryType.wkbLineString25D Then
                                        pPt = GeometryTo3D(pRing, inTin, bVertex)
                                        MultiPointFound.AddGeometry(pPt)
                                    End If
                                Next
                            End If

                            pPt = GeometryTo3D(pGeom1, inTin, bVertex)
                            MPart = MultiPointFound.AddGeometry(pPt)
                        ElseIf NGeoPType = wkbGeometryType.wkbLineString Or NGeoPType = wkbGeometryType.wkbLineString25D Then
                            pPt = GeometryTo3D(pGeom1, inTin, bVertex)
                            MPart = MultiPointFound.AddGeometry(pPt)
                        End If
                    Next i

                    ' The feature is written once, carrying the rebuilt container.
                    testing = pFeat3.SetGeometry(MultiPointFound)
                    testing = outLayer.hLayer.CreateFeature(pFeat3)
                    pFeat3 = inLayer.hLayer.GetNextFeature()
                End While
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills outRaster row by row with heights sampled from inTin at cell centres. For each row it
    ''' builds one point per column, passes the list and the raster's nodata value to getZfromTin,
    ''' and writes the returned z values over the row. Returns the last row write result, False for
    ''' a raster with no rows or after an exception.
    ''' </summary>
    Public Function ETR_TinToRaster(ByRef inTin As clsTin, ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim yVal As Double, xVal As Double
        Dim lTest As Boolean
        Dim valList As New List(Of clsTPoint)
        Dim thisList As List(Of clsTPoint)
        Dim iCur As Integer, iRow As Integer, iStep As Integer, iDone As Integer
        Dim locCol As Integer
        Dim AttrTable() As Single
        ReDim AttrTable(0)
        Dim x As Integer, i As Integer
        Dim cellsize As Double, nodata As Double
        Dim maxX As Integer, maxY As Integer
        Dim counting As Long
        iStep = 1
        iDone = 0
        Try

            If Not frmProg Is Nothing Then
                Call LogWriter.SetMaxMinProgBar(100, iCur, iStep)
                frmProg.initStep("Creating Diagonal Debug", "Verifying Continuous Contours", 0, iCur, iStep)
                frmProg.Show()
                Application.DoEvents()
            End If

            maxX = outRaster.sizeX
            maxY = outRaster.sizeY
            cellsize = outRaster.cellSize
            nodata = outRaster.bandList.Item(0).noDataValue

            'read in one row at a time and manipulate the whole row at once

            ReDim AttrTable(maxX - 1)

            counting = 0
            For iRow = 0 To maxY - 1
                If Not frmProg Is Nothing Then
                    x = CInt(counting * 100 \ maxY)
                    If x - iDone >= iStep Then
                        iDone = (x \ iStep) * iStep
                        frmProg.updateProgress("", iDone.ToString & " % Completed", iDone)
                    End If
                End If

                lTest = outRaster.readBlock(0, iRow, maxX, 1, AttrTable)
                valList.Clear()
                ' this should span the whole grid that we need to read
                yVal = outRaster.yMax - (cellsize * (iRow + 0.5))
                For locCol = 0 To maxX - 1
                    ' Centres: x = xMin + cellsize * (col + 0.5) and y = yMax - cellsize * (row +
                    ' 0.5), rows counting down from the top edge. Example: xMin 1000, yMax 5000
                    ' and cellsize 10 put cell (0, 0) at (1005, 4995).
                    xVal = outRaster.xMin + (cellsize * (locCol + 0.5))
                    valList.Add(New clsTPoint(xVal, yVal, 0))
                Next locCol
                'just makes the value easier to read
                thisList = inTin.getZfromTin(valList, True, CSng(nodata))

                For i = 0 To maxX - 1
                    ' Relies on getZfromTin returning at least maxX points in the order they were
                    ' given.
                    AttrTable(i) = thisList.Item(i).z
                Next i
                lTest = outRaster.writeBlock(0, iRow, maxX, 1, AttrTable)
                counting += 1
            Next iRow


            Return lTest


        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rasterizes the two outlines from ETR_GetETPG into pRaster. Rasters under 10000 cells are
    ''' left alone and report True. Otherwise the outlines are placed in a box starting 22% across
    ''' and 17% up the extent, 56% of its width and 66% of its height, each is converted to ranges
    ''' with the raster's nodata value, and all ranges go to RasterizePolyRangesValue together.
    ''' </summary>
    Public Function ETR_Test(ByRef pRaster As clsRaster) As Boolean
        Dim xSize As Integer, ySize As Integer, nodata As Double
        Dim xx As Double, yy As Double, cellSize As Double, yloop As Integer
        Dim pRange As clsPolyRange, outList As New List(Of clsPolyRange)
        Dim lTest As Boolean
        Try

            'loading in these rasters will tell us if the grid is good or not
            xSize = pRaster.sizeX
            ySize = pRaster.sizeY
            nodata = pRaster.bandList.Item(0).noDataValue
            cellSize = pRaster.cellSize
            yloop = xSize * ySize

            If yloop < 10000 Then Return True

            ' Example: an extent of 0 to 1000 in x and 0 to 500 in y gives a box from (220, 85),
            ' 560 wide and 330 tall.
            xx = pRaster.xMin + ((pRaster.xMax - pRaster.xMin) * 0.22)
            yy = pRaster.yMin + ((pRaster.yMax - pRaster.yMin) * 0.17)
            Dim wid As Double, yid As Double
            wid = (pRaster.xMax - pRaster.xMin) * 0.56
            yid = (pRaster.yMax - pRaster.yMin) * 0.66


            ' If ETR_GetETPG fails it returns Nothing, the loop below throws, and the method
            ' returns False.
            Dim myList As List(Of Geometry) = ETR_GetETPG(xx, yy, wid, yid)

            For Each geom1 As Geometry In myList
                pRange = VectorRasterizer.ETR_PolygonToRanges(geom1, pRaster, CSng(nodata))
                outList.Add(pRange)
            Next

            Dim jtest As Boolean = pRaster.RasterizePolyRangesValue(outList, False, Nothing)

            Return lTest


        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds two closed polygon outlines from fixed point lists on a design grid 14 units wide and
    ''' 12 tall, scaled by xScale / 14 and yScale / 12, shifted by the offsets and kept at z = 0.
    ''' The first outline spans x 0 to 5, the second x 8 to 14, so both fit inside an xScale by
    ''' yScale box starting at (xOff, yOff). Returns the two polygons, or Nothing on an exception.
    ''' </summary>
    Public Function ETR_GetETPG(xOff As Double, yOff As Double, xScale As Double, yScale As Double) As List(Of OSGeo.OGR.Geometry)
        Dim geomList As New List(Of Geometry)
        Dim geomPart As Geometry = Nothing
        Dim geomT As Geometry = Nothing
        Dim pt1 As clsTPoint, test As Integer
        Dim x As Double, y As Double
        Dim z As Single = 0
        Dim pCtypeH As Integer, mCount As Integer
        Try

            Dim xWidth As Double = xScale / 14
            Dim yWidth As Double = yScale / 12
            Dim ptList As New List(Of clsTPoint)
            ptList.Add(New clsTPoint(0, 0, 0))
            ptList.Add(New clsTPoint(0, 12, 0))
            ptList.Add(New clsTPoint(5, 12, 0))
            ptList.Add(New clsTPoint(5, 10, 0))
            ptList.Add(New clsTPoint(2, 10, 0))
            ptList.Add(New clsTPoint(2, 7, 0))
            ptList.Add(New clsTPoint(5, 7, 0))
            ptList.Add(New clsTPoint(5, 5, 0))
            ptList.Add(New clsTPoint(2, 5, 0))
            ptList.Add(New clsTPoint(2, 2, 0))
            ptList.Add(New clsTPoint(5, 2, 0))
            ptList.Add(New clsTPoint(5, 0, 0))
            ' The last point repeats the first, closing the ring.
            ptList.Add(New clsTPoint(0, 0, 0))
            geomT = New Geometry(wkbGeometryType.wkbLinearRing)
            For pCtypeH = 0 To ptList.Count - 1
                pt1 = ptList.Item(pCtypeH)
                ' Example: xScale 140 and yScale 120 give 10 units per step, so design point (5,
                ' 12) lands at (xOff + 50, yOff + 120).
                x = (pt1.x * xWidth) + xOff
                y = (pt1.y * yWidth) + yOff
                geomT.AddPoint(x, y, z)
            Next

            geomPart = New Geometry(wkbGeometryType.wkbPolygon25D)
            test = geomPart.AddGeometry(geomT)
            mCount = geomPart.GetGeometryCount
            geomList.Add(geomPart)

            '##########################################################

            ptList.Clear()
            ' The list is rebuilt for the second outline, which also ends on its first point.
            ptList = New List(Of clsTPoint)
            ptList.Add(New clsTPoint(10, 0, 0))
            ptList.Add(New clsTPoint(10, 10, 0))
            ptList.Add(New clsTPoint(8, 10, 0))
            ptList.Add(New clsTPoint(8, 12, 0))
            ptList.Add(New clsTPoint(14, 12, 0))
            ptList.Add(New clsTPoint(14, 10, 0))
            ptList.Add(New clsTPoint(12, 10, 0))
            ptList.Add(New clsTPoint(12, 0, 0))
            ptList.Add(New clsTPoint(10, 0, 0))
            geomT = New Geometry(wkbGeometryType.wkbLinearRing)
            For pCtypeH = 0 To ptList.Count - 1
                pt1 = ptList.Item(pCtypeH)
                x = (pt1.x * xWidth) + xOff
                y = (pt1.y * yWidth) + yOff
                geomT.AddPoint(x, y, z)
            Next

            geomPart = New Geometry(wkbGeometryType.wkbPolygon25D)
            test = geomPart.AddGeometry(geomT)
            geomList.Add(geomPart)

            Return geomList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Module
End Namespace
