Option Strict On
Option Explicit On

Imports System
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports DormeRia
Namespace Hydrology
Partial Module ContourGenerator

    ''' <summary>
    ''' Cells per read; rows per block are this divided by the raster width, so 1000 columns give
    ''' 262 rows.
    ''' </summary>
    Private DEFAULT_BLOCK_SIZE As Integer = 262144

    '*****************************************************************************
    '* Name: ETR_RasterToContours
    '*
    '* Purpose: Generates contour lines from a raster layer
    '* outLayer - MUST be a new layer
    '* baseC - a base contour value to generate from
    '* contInt - contour value interval
    '* bZ - 2.5d linstring geometry vs. 2d linstring geometry
    '*
    '* Returns - True on success, False on failure
    '*****************************************************************************
    Public Function ETR_RasterToContours(ByRef inRaster As clsRaster, ByRef outLayer As clsLayer, ByVal baseC As Double, ByVal contInt As Double, _
            ByVal iSmooth As Integer, ByVal bZ As Boolean, ByRef frmProg As frmRun) As Boolean

        Dim iProg As Integer
        Dim iProgOld As Integer
        Dim iStep As Integer
        Dim fSource(0) As Single
        Dim xCoords(0) As Double
        Dim yCoords(0) As Double
        Dim bRes As Boolean

        iProgOld = 0
        iStep = 1

        Try
            ' initialize the progress bar
            If Not frmProg Is Nothing Then
                ETR_PercentCalc(100, iProg, iStep)
                frmProg.initBar("Calculating contour lines ...", 0, iProg, iStep)
            End If

            ' get the extents of the raster
            Dim iSizeX As Integer = inRaster.sizeX
            Dim iSizeY As Integer = inRaster.sizeY
            Dim dMin As Double = inRaster.getMinValue()
            Dim dMax As Double = inRaster.getMaxValue()

            ' get the contour values to calculate.  Base it on the min and max
            Dim dLevel() As Double = Nothing
            bRes = ETR_CalcIsoLevels(dLevel, contInt, baseC, dMin, dMax)
            ' A failed level calculation and an empty level list both end the run before any block
            ' is read, each with its own log line.
            If Not bRes Then
                ETR_WriteLogEntry("Unable to generate contour line values.", "ETR_RasterToContours", False)
                Return False
            ElseIf dLevel.Length = 0 Then
                ETR_WriteLogEntry("No contour lines can be generated with these options chosen.", "ETR_RasterToContours", False)
                Return False
            End If

            ' get the size of the blocks to read
            Dim iBlockSizeY As Integer = DEFAULT_BLOCK_SIZE \ iSizeX
            ' A raster wider than DEFAULT_BLOCK_SIZE columns leaves iBlockSizeY at 0, so this
            ' division throws and the function returns False.
            Dim iNumReads As Integer = iSizeY \ iBlockSizeY

            ' get the cell size and upper left corner X values
            Dim dCellSize As Double = inRaster.cellSize
            Dim dULX As Double = inRaster.xMin
            Dim dULY As Double = inRaster.yMax

            ' initial the arrays to store geometry values
            Dim ptList As List(Of clsSegment) = Nothing

            ' get the X coordinates for the middle of each raster cell in the X direction since these don't change.
            ReDim xCoords(iSizeX - 1)
            For i As Integer = 0 To iSizeX - 1
                ' With xMin 100 and cell size 10, column 0 is centred at 105 and column 1 at 115.
                xCoords(i) = dULX + (i * dCellSize) + (dCellSize / 2)
            Next

            ' start processing
            Dim iBlockNum As Long = 0
            Dim iStartY As Integer
            Dim iNextY As Integer
            Dim iBlockY As Integer
            ' Runs one extra pass for leftover rows; with 524 rows in blocks of 262, the third
            ' pass starts at row 524 and exits.
            For iY As Integer = 0 To iNumReads
                ' update the progress bar
                If Not frmProg Is Nothing Then
                    ' When the raster is shorter than one block iNumReads is 0, so a fixed 50
                    ' percent avoids dividing by zero.
                    If iNumReads = 0 Then
                        iProg = 50
                    Else
                        iProg = CInt((iBlockNum * 100) \ iNumReads)
                    End If

                    If (iProg - iProgOld) >= iStep Then
                        iProgOld = (iProg \ iStep) * iStep
                        frmProg.updateProgress("", iProgOld.ToString & "% processing completed", iProgOld)
                    End If
                End If

                iStartY = iY * iBlockSizeY
                ' Reading iBlockSizeY + 1 rows makes each block's last row the next block's first,
                ' so cells across block boundaries are covered.
                iBlockY = iBlockSizeY
                iNextY = iStartY + iBlockY
                ' get shorter block sizes at the end of the raster
                If iNextY >= iSizeY Then
                    ' The last block ends on row iSizeY - 1: with 524 rows and a start of 262 it
                    ' holds 262 rows.
                    iBlockY = iSizeY - iStartY - 1
                End If
                ' no rows are left below the end of the raster
                If iBlockY < 0 Then Exit For

                ' get the raster block
                bRes = ETR_RedimSingle(fSource, iSizeX, iBlockY + 1)
                bRes = inRaster.readBlock(0, iStartY, iSizeX, iBlockY + 1, fSource)
                If Not bRes Then
                    ETR_WriteLogEntry("Unable to read raster block.", "ETR_RasterToContours", False)
                    Return False
                End If

                ' get the Y coordinates for the middle of raster cells in the Y direction for the current block
                ReDim yCoords(iBlockY)
                For i As Integer = 0 To iBlockY
                    ' Absolute row numbers keep blocks aligned downward from yMax: with yMax 500
                    ' and cell size 10, row 0 is at 495.
                    yCoords(i) = dULY - ((iStartY + i) + 0.5) * dCellSize
                Next

                ' generate contour lines for this block
                ptList = ETR_Contour(fSource, xCoords, yCoords, dLevel)

                ' write the contour segments to the vector
                bRes = ETR_WriteSmoothContourSegments(outLayer, ptList, iSmooth, bZ, dCellSize)
                If Not bRes Then
                    ETR_WriteLogEntry("Unable to write contour segments.", "ETR_RasterToContours", False)
                    Return False
                End If

                ptList.Clear()

                ' Flushes after each block so features from finished blocks are written out even
                ' if a later block fails.
                Dim iRes As Integer = outLayer.hLayer.SyncToDisk()

                iBlockNum += 1
            Next

            Return True

        Catch e As Exception
            ETR_WriteLogEntry(e.Message & ERROR_IN_MODULE, "ETR_RasterToContours", False)
            Return False
        End Try

    End Function

    '*****************************************************************************
    '* Name: ETR_WriteContourSegments
    '*
    '* Purpose: Writes contour lines to a layer in the dataset
    '*
    '* Returns - True on success, False on failure
    '*****************************************************************************
    Public Function ETR_WriteContourSegments(ByVal outLayer As clsLayer, ByRef segList As List(Of clsSegment), ByVal bZ As Boolean) As Boolean

        Dim seg As clsSegment
        Dim geomLine As Geometry = Nothing
        Dim geomMulti As Geometry = Nothing
        Dim myFeature As Feature
        Dim hDefn As FeatureDefn
        Dim levelLine As KeyValuePair(Of Double, Geometry)
        ' Keyed on the Double level, so segments merge into one multi-line only when their levels
        ' compare equal, giving one feature per level.
        Dim dicLines As Dictionary(Of Double, Geometry)
        Dim iRes As Integer

        hDefn = outLayer.hLayer.GetLayerDefn()

        dicLines = New Dictionary(Of Double, Geometry)

        Try
            ' GetFieldIndex returns -1 when the layer has no ELEVATION field; features are then
            ' written without a level value.
            Dim iFieldNum As Integer = hDefn.GetFieldIndex("ELEVATION")

            ' first create the lines
            For Each seg In segList

                ' 2.5D line
                If bZ = True Then
                    geomLine = New Geometry(wkbGeometryType.wkbLineString25D)
                Else
                    geomLine = New Geometry(wkbGeometryType.wkbLineString)
                End If
                ' add each point to the line geometry
                geomLine.AddPoint(seg.x1, seg.y1, seg.level)
                geomLine.AddPoint(seg.x2, seg.y2, seg.level)

                ' check if the new key exists
                ' if not add it
                ' otherwise update the existing value
                If dicLines.ContainsKey(seg.level) Then
                    geomMulti = dicLines.Item(seg.level)
                    ' AddGeometryDirectly hands geomLine over to the multi-line, so geomLine must
                    ' not be disposed or reused here.
                    iRes = geomMulti.AddGeometryDirectly(geomLine)
                Else
                    geomMulti = New Geometry(wkbGeometryType.wkbMultiLineString)
                    iRes = geomMulti.AddGeometryDirectly(geomLine)
                    dicLines.Add(seg.level, geomMulti)
                End If
            Next

            ' now enumerate through the collection
            ' and add each MULTILINESTRING as a new feature
            ' Then add the interval level value
            For Each levelLine In dicLines
                myFeature = New Feature(hDefn)

                geomMulti = levelLine.Value

                ' SetGeometry does not take ownership, which is why geomMulti is disposed
                ' separately below.
                iRes = myFeature.SetGeometry(geomMulti)

                If iFieldNum >= 0 Then
                    myFeature.SetField(iFieldNum, levelLine.Key)
                End If

                iRes = outLayer.hLayer.CreateFeature(myFeature)

                geomMulti.Dispose()
                myFeature.Dispose()
            Next

            Return True

        Catch e As Exception
            ETR_WriteLogEntry(e.Message & ERROR_IN_MODULE, "ETR_WriteContourSegments", False)
            Return False
        End Try

    End Function

End Module
End Namespace
