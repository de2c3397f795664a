' Raster grid helpers built on the ArcGIS raster, geometry and display libraries: choosing a
' default cell size from a feature class extent, reading a raster's size, origin, cell size,
' NoData and band statistics, deciding whether a band's values fit a target pixel type, drawing
' slope and aspect layers with classified renderers, snapping coordinates to cell counts, tolerant
' NoData comparison, and checking that a dataset looks like a D8 or D-Infinity flow direction
' grid. ETG_CanChangeType relies on ETG_GetGridParamsFromRaster and the band overload of
' ETG_GetRasterStats, while both flow direction checks use the IRasterStatistics overload.
' ETG_GetClassBreaksRasterAspect builds its breaks, symbols and labels and hands them to
' ETG_SetClassBreaksRaster. Most functions catch their own errors, write Err.Description through
' LogFile.ET_WriteLogEntry, and return False or a fallback value; the two renderer subs drop
' errors without logging.
Option Strict Off
Option Explicit On
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Namespace RasterTools

    Partial Module GridHelpers

#Region "Global Functions"

        ' ETG_GetDefaultCellSize (IFeatureClass)
        '
        ' Given a feature class, returns an appropriate conservative cell size
        '
        Public Function ETG_GetDefaultCellSize(ByVal pFC As IFeatureClass) As Double

            Dim dCellSize, dSide, dHeight, dArea, dMinArea As Double
            Dim pGDS As IGeoDataset
            Dim pEnv As IEnvelope

            ' The cast from IFeatureClass to IGeoDataset is checked at run time because Option
            ' Strict is Off, so a Nothing or incompatible feature class ends in the Catch and
            ' gives the fallback of 1000.
            Try
                pGDS = pFC
                pEnv = pGDS.Extent
                dSide = pEnv.Width
                dHeight = pEnv.Height
                dArea = dSide * dHeight

                ' Extents under 10,000,000 square units get a fixed size of 10; above that the
                ' size is ten times the rounded square root of area / 1e7, which aims at about
                ' 100,000 cells. For a 100000 x 50000 extent: 5e9 / 1e7 = 500, sqrt is 22.36,
                ' rounded 22, so 220, giving about 103,000 cells. Math.Round rounds halves to
                ' even, so a root of 1.5 gives 20 and 2.5 also gives 20.
                dMinArea = 10000000.0#
                If dArea < dMinArea Then
                    dCellSize = 10
                Else
                    dCellSize = (Math.Round(Math.Sqrt(dSide * dHeight / 10000000.0#), 0)) * 10
                End If
                ETG_GetDefaultCellSize = dCellSize
            Catch
                ETG_GetDefaultCellSize = 1000
            End Try

        End Function

        ' ETG_GetRasterStats (IRasterStatistics): brings the statistics up to date; False when there are none.
        Public Function ETG_GetRasterStats(ByVal pRstStats As IRasterStatistics) As Boolean
            ' There is no Try here, so an exception from Recalculate reaches the caller, whose own
            ' handler logs it.
            If pRstStats Is Nothing Then Return False
            pRstStats.Recalculate()
            Return True
        End Function

        ' ETG_GetRasterStats (IRaster, Short)
        '
        ' Returns statistics of a raster by band (dMax and dMin are filled)
        '
        Public Function ETG_GetRasterStats(ByVal pRaster As IRaster, ByVal iBand As Short, ByRef dMax As Double, ByRef dMin As Double) As Boolean

            Dim pRstBandColl As IRasterBandCollection
            Dim pRasterBand As IRasterBand
            Dim pRstStats As IRasterStatistics

            ' The cast and the band lookup sit before the Try, so a Nothing raster or a band index
            ' outside the collection raises to the caller instead of being logged and turned into
            ' False.
            pRstBandColl = pRaster
            pRasterBand = pRstBandColl.Item(iBand)
            pRstStats = pRasterBand.Statistics

            Try
                ' Statistics that already exist are used as they are; only a band without
                ' statistics has them computed (with its histogram), re-read and recalculated
                ' before Minimum and Maximum are taken.
                If pRstStats Is Nothing Then
                    pRasterBand.ComputeStatsAndHist()
                    pRstStats = pRasterBand.Statistics
                    pRstStats.Recalculate()
                End If

                ' dMin and dMax are written only on success; after a failure they keep whatever
                ' the caller passed in.
                dMin = pRstStats.Minimum
                dMax = pRstStats.Maximum
                ETG_GetRasterStats = True

            Catch
                LogFile.ET_WriteLogEntry(Err.Description, "ETG_GetRasterStats", False)
                ETG_GetRasterStats = False

            End Try

        End Function

        ' ETG_GetGridParamsFromRaster (IRaster, rstPixelType, Double, Double)
        '
        ' Fills Pixel type, No data value, cell size, parameters and Grid row and column numbers
        '
        Public Function ETG_GetGridParamsFromRaster(ByVal pRaster As IRaster, _
                                               ByRef pSRef As ISpatialReference2, _
                                               ByRef ePixelType As rstPixelType, _
                                               ByRef dNodata As Double, _
                                               ByRef dCellSize As Double, _
                                               ByRef dLLX As Double, ByRef dLLY As Double, _
                                               ByRef lCol As Integer, ByRef lRow As Integer, ByRef pEnv As IEnvelope, _
                                               Optional ByVal iBand As Short = 0) As Boolean

            Dim pRstProps As IRasterProps
            Dim dCellX As Double
            Dim dCellY As Double

            Try

                ' Every output is ByRef and filled in order, so if a later property read fails the
                ' outputs already set keep their new values while the function returns False.
                pRstProps = pRaster
                ' Width and Height of IRasterProps count cells, so they become the column and row
                ' counts.
                lCol = pRstProps.Width
                lRow = pRstProps.Height
                pSRef = pRstProps.SpatialReference
                ' Only the NoData lookup uses iBand; the other properties describe the raster as a
                ' whole.
                dNodata = pRstProps.NoDataValue(iBand) 'assume Nodata is Same in all Bands
                ePixelType = pRstProps.PixelType
                pEnv = pRstProps.Extent
                ' The origin is the extent's lower-left corner taken as is, with no half-cell
                ' shift, unlike ETG_GetGridParamsFromEnvelope.
                dLLX = pEnv.LowerLeft.X
                dLLY = pEnv.LowerLeft.Y
                dCellX = pRstProps.MeanCellSize.X
                dCellY = pRstProps.MeanCellSize.Y

                If dCellX <> dCellY Then
                    LogFile.ET_WriteLogEntry("Cells are not square; Align Function may not work properly", "ETG_GetGridParamsFromRaster", False)
                End If
                ' Non-square cells are only logged and the function still returns True with the
                ' mean: cells of 30 by 30.2 give 30.1.
                dCellSize = (dCellX + dCellY) / 2

                ETG_GetGridParamsFromRaster = True
            Catch
                LogFile.ET_WriteLogEntry(Err.Description, "ETG_GetGridParamsFromRaster", False)
                ETG_GetGridParamsFromRaster = False
            End Try

        End Function

        ' ETG_GetGridParamsFromEnvelope (IEnvelope, Double)
        '
        ' Returns Number of Cols and Rows from the envelope for a
        '   given cell size
        '
        Public Function ETG_GetGridParamsFromEnvelope(ByVal pEnv As IEnvelope, ByVal dCellSize As Double, _
                                                 ByRef dLLX As Double, ByRef dLLY As Double, _
                                                 ByRef iWidth As Integer, ByRef iHeight As Integer) As Boolean

            Dim dSide As Double
            Dim dHeight As Double
            Dim dUrX, dUrY As Double

            Try

                ' dUrX and dUrY hold the envelope's lower-left corner; the returned origin is
                ' moved half a cell further down and left. With a corner at (1000, 2000) and a
                ' cell size of 30 the origin becomes (985, 1985).
                dUrX = pEnv.LowerLeft.X
                dUrY = pEnv.LowerLeft.Y
                dLLX = dUrX - dCellSize / 2
                dLLY = dUrY - dCellSize / 2
                dSide = pEnv.Width
                dHeight = pEnv.Height
                ' Assigning a Double to an Integer with Option Strict Off rounds halves to even: a
                ' width of 1000 over 30 is 33.33 and gives 33, and 1005 over 30 is 33.5 and gives
                ' 34. The counts come from the raw width and height, not from the shifted origin.
                ' A cell size of 0 makes the quotient infinite, the conversion overflows, and the
                ' Catch returns False after dLLX and dLLY have already been set.
                iWidth = (dSide / dCellSize)
                iHeight = (dHeight / dCellSize)

                ETG_GetGridParamsFromEnvelope = True

            Catch

                LogFile.ET_WriteLogEntry(Err.Description, "ETG_GetGridParamsFromEnvelope", False)
                ETG_GetGridParamsFromEnvelope = False

            End Try

        End Function

        ' ETG_GetNoDataValue
        '
        ' Returns NoData Value of the given band in the raster
        '
        Public Function ETG_GetNoDataValue(ByVal pRaster As IRaster, Optional ByVal iBand As Integer = 0) As Double

            Dim dNoData As Double
            Dim pRstProps As IRasterProps

            Try

                ' A raster that can't be cast to IRasterProps, or an unusable band index, lands in
                ' the Catch, which returns -1e9. That is the same NoData value ETG_CanChangeType
                ' gives for INT, FLOAT and DOUBLE output, so a caller cannot tell such a failure
                ' apart from a raster whose NoData really is -1e9.
                pRstProps = pRaster
                dNoData = pRstProps.NoDataValue(iBand)
                ETG_GetNoDataValue = dNoData

            Catch

                ETG_GetNoDataValue = -1000000000.0#

            End Try
        End Function

        ' ETG_CanChangeType
        '
        ' Function to check whether the raster can be converted to the new type
        ' sOutType can be a string "BYTE","SHORT","LONG","FLOAT" or "DOUBLE"
        ' dNodata - nodata value of the input raster
        ' dNodataOut - nodata value of the output raster if conversion is possible
        '
        Public Function ETG_CanChangeType(ByVal pRaster As IRaster, ByVal iBand As Short, ByVal sOutType As String, _
                                          ByRef dNodata As Double, ByRef dNodataOut As Double) As Boolean

            Dim pSRef As ISpatialReference2 = Nothing
            Dim ePixel As rstPixelType
            Dim dLLX, dLLY, dCellSize As Double
            Dim dMin, dMax As Double
            Dim lCol, lRow As Integer
            Dim pEnv As IEnvelope = Nothing
            Dim bRes As Boolean

            Try

                'Fill raster properties
                bRes = ETG_GetGridParamsFromRaster(pRaster, pSRef, ePixel, dNodata, _
                                                   dCellSize, dLLX, dLLY, lCol, lRow, pEnv)
                If Not bRes Then
                    Return False
                End If

                'Get Min and Max values of raster
                bRes = ETG_GetRasterStats(pRaster, iBand, dMax, dMin)
                If Not bRes Then
                    Return False
                End If

                ' The NoData for the target type is chosen first. An unknown sOutType returns
                ' False before the pixel type is looked at, and dNodataOut is already set even
                ' when the range checks below later return False.
                Select Case sOutType
                    Case cETG_GRIDBYTE
                        dNodataOut = 255
                    Case cETG_GRIDSHORT
                        dNodataOut = -32768
                    Case cETG_GRIDINT
                        dNodataOut = -1000000000.0#
                    Case cETG_GRIDFLOAT
                        dNodataOut = -1000000000.0#
                    Case cETG_GRIDDOUBLE
                        dNodataOut = -1000000000.0#
                    Case Else
                        Return False
                End Select

                ' Conversion is allowed when the band's minimum and maximum fit the target's
                ' range. For example, PT_SHORT with values from -5 to 200 can't go to BYTE because
                ' of the negative minimum, but 0 to 200 can. Pixel types not listed here, and
                ' floating input to any integer target, return False.
                Select Case ePixel
                    ' The 1-, 2- and 4-bit and unsigned 8-bit types fit every target, BYTE
                    ' included, so no statistics are checked for them.
                    Case rstPixelType.PT_U1
                        ' data values of the GRID are Bit-1
                        Return True
                    Case rstPixelType.PT_U2
                        ' data values of the GRID are Bit-2
                        Return True
                    Case rstPixelType.PT_U4
                        ' data values of the GRID are Bit-4
                        Return True
                    Case rstPixelType.PT_UCHAR
                        ' data values of the GRID are 8 bit unsigned integer
                        Return True
                    Case rstPixelType.PT_CHAR
                        ' data values of the GRID are 8 bit signed integer
                        If sOutType = cETG_GRIDBYTE Then
                            If (dMin < 0) Then
                                Return False
                            Else
                                Return True
                            End If
                        Else
                            Return True
                        End If
                    ' Signed 16-bit input only needs a check for BYTE; SHORT and every wider
                    ' target hold its full range.
                    Case rstPixelType.PT_SHORT
                        ' data values of the GRID are 16 bit signed integer
                        If sOutType = cETG_GRIDBYTE Then
                            If (dMin < 0) Or (dMax > 255) Then
                                Return False
                            Else
                                Return True
                            End If
                        Else
                            Return True
                        End If
                    ' Unsigned 16-bit input to SHORT only checks the maximum against 32767: values
                    ' up to 40000 fail.
                    Case rstPixelType.PT_USHORT
                        ' data values of the GRID are 16 bit unsigned integer
                        If sOutType = cETG_GRIDBYTE Then
                            If (dMin < 0) Or (dMax > 255) Then
                                Return False
                            Else
                                Return True
                            End If
                        ElseIf sOutType = cETG_GRIDSHORT Then
                            If (dMax > 32767) Then
                                Return False
                            Else
                                Return True
                            End If
                        Else
                            Return True
                        End If
                    ' Signed 32-bit input is range-checked against BYTE and SHORT; INT, FLOAT and
                    ' DOUBLE are accepted without a check.
                    Case rstPixelType.PT_LONG
                        ' data values of the GRID are 32 bit signed integer
                        If sOutType = cETG_GRIDBYTE Then
                            If (dMin < 0) Or (dMax > 255) Then
                                Return False
                            Else
                                Return True
                            End If
                        ElseIf sOutType = cETG_GRIDSHORT Then
                            If (dMin < -32768) Or (dMax > 32767) Then
                                Return False
                            Else
                                Return True
                            End If
                        Else
                            Return True
                        End If
                    ' Unsigned 32-bit input to INT fails once the maximum passes 2147483647, the
                    ' largest signed 32-bit value.
                    Case rstPixelType.PT_ULONG
                        ' data values of the GRID are 32 bit unsigned integer
                        If sOutType = cETG_GRIDBYTE Then
                            If (dMin < 0) Or (dMax > 255) Then
                                Return False
                            Else
                                Return True
                            End If
                        ElseIf sOutType = cETG_GRIDSHORT Then
                            If (dMin < -32768) Or (dMax > 32767) Then
                                Return False
                            Else
                                Return True
                            End If
                        ElseIf sOutType = cETG_GRIDINT Then
                            If (dMax > 2147483647) Then
                                Return False
                            Else
                                Return True
                            End If
                        Else
                            Return True
                        End If
                    Case rstPixelType.PT_FLOAT
                        ' data values of the GRID are 32 bit floating point
                        If sOutType = cETG_GRIDFLOAT Then
                            Return True
                        ElseIf sOutType = cETG_GRIDDOUBLE Then
                            Return True
                        Else
                            Return False
                        End If
                    ' Double input can go to FLOAT only if both extremes lie within plus or minus
                    ' 3.4028235E+38, the largest Single magnitude.
                    Case rstPixelType.PT_DOUBLE
                        ' data values of the GRID are 64 bit floating point
                        If sOutType = cETG_GRIDFLOAT Then
                            If (dMin < -3.4028235E+38) Or (dMax > 3.4028235E+38) Then
                                Return False
                            Else
                                Return True
                            End If
                        ElseIf sOutType = cETG_GRIDDOUBLE Then
                            Return True
                        Else
                            Return False
                        End If
                    Case Else
                        Return False
                End Select

            Catch
                Dim lRes As Boolean = LogFile.ET_WriteLogEntry(Err.Description, "ETG_CanChangeType", False)
                Return False
            End Try

        End Function

        ' ETG_GetRasterCellSize
        '
        ' Returns the average raster cell size if the cell is a rectangle
        '
        Public Function ETG_GetRasterCellSize(ByVal pRaster As IRaster) As Double

            Dim pRstProps As IRasterProps
            Dim dCellX As Double
            Dim dCellY As Double
            Dim dCellSize As Double

            Try

                ' Returns 0 on failure, so callers can test for 0 instead of catching an
                ' exception. The non-square warning is the same one ETG_GetGridParamsFromRaster
                ' writes, under that function's name.
                pRstProps = pRaster
                dCellX = pRstProps.MeanCellSize.X
                dCellY = pRstProps.MeanCellSize.Y

                If dCellX <> dCellY Then
                    LogFile.ET_WriteLogEntry("Cells are not square; Align Function may not work properly", "ETG_GetGridParamsFromRaster", False)
                End If
                dCellSize = (dCellX + dCellY) / 2
                Return dCellSize

            Catch
                LogFile.ET_WriteLogEntry(Err.Description, "ETG_GetRasterCellSize", False)
                Return 0
            End Try

        End Function

        ' ETG_RenderRasterSlope(IRasterLayer)
        '
        ' Displays the Slope grid.
        '
        Public Sub ETG_RenderRasterSlope(ByVal pRLayer As IRasterLayer)

            Try

                Dim i As Integer
                Dim pRRenderer As IRasterRenderer
                Dim pRClassifyColorRampRenderer As IRasterClassifyColorRampRenderer
                Dim pColor1 As IColor
                Dim pColor2 As IColor
                ' The ramp size and the class count share iClasses, so colour index i in the loop
                ' below lines up with class i.
                Dim iClasses As Integer = 9

                ' Create an algorithmic color ramp
                pColor1 = New RgbColor
                ' RGB(r, g, b) packs the channels as r + g*256 + b*65536, the integer form that
                ' IColor.RGB takes.
                pColor1.RGB = RGB(56, 168, 0)
                pColor2 = New RgbColor
                pColor2.RGB = RGB(255, 0, 0)

                Dim pAlgoColorRamp As IAlgorithmicColorRamp
                pAlgoColorRamp = New AlgorithmicColorRamp
                pAlgoColorRamp.Size = iClasses
                pAlgoColorRamp.FromColor = pColor1
                pAlgoColorRamp.ToColor = pColor2
                pAlgoColorRamp.CreateRamp(True)

                ' Create a ClassifyColorRamp Renderer.
                pRClassifyColorRampRenderer = New RasterClassifyColorRampRenderer
                pRRenderer = pRClassifyColorRampRenderer
                'It is CRITICAL to set the raster first.
                'It populates the color ramp and other dialog ui elements
                pRRenderer.Raster = pRLayer.Raster

                'Setting the ClassCount will reinvoke Classify on the renderer and
                ' recalculate the class breaks and the histogram.
                pRClassifyColorRampRenderer.ClassCount = iClasses

                'Must call update after changing renderer properties!!!
                pRRenderer.Update()

                'assign symbol to each break
                For i = 0 To pRClassifyColorRampRenderer.ClassCount - 1
                    ' A new fill symbol is made for each class so that no two classes share a
                    ' symbol object.
                    Dim pFillSym As ISimpleFillSymbol
                    pFillSym = New SimpleFillSymbol
                    pFillSym.Color = pAlgoColorRamp.Color(i)
                    pRClassifyColorRampRenderer.Symbol(i) = pFillSym
                Next

                'Any layer which implements IRasterRendererProperties can use this surface
                'as a means of getting its hands on a well known raster renderer
                pRLayer.Renderer = pRClassifyColorRampRenderer

            Catch

            End Try

        End Sub

        ' GetClassBreaksRasterAspect
        '
        ' Displays the Aspect grid as a class grid
        '
        Public Sub ETG_GetClassBreaksRasterAspect(ByVal pRLayer As IRasterLayer)

            'Loads the class breaks and symbols to create a new raster classify renderer which redifines the way
            'the grid will be displayed
            Dim sLab(9) As String
            ' VB array bounds are inclusive, so each of these arrays has ten elements, indices 0
            ' to 9, one per class.
            Dim dBreaks(9) As Double
            Dim pSymb(9) As ISimpleFillSymbol

            Try

                ' Breaks pair index by index with the symbols and labels below. The two lowest
                ' breaks sit just under zero for the NoData and flat classes, and the eight
                ' compass classes start at 22.5 and step by 45 degrees up to 337.5.
                dBreaks(0) = -1
                dBreaks(1) = -0.000001
                dBreaks(2) = 22.5
                dBreaks(3) = 67.5
                dBreaks(4) = 112.5
                dBreaks(5) = 157.5
                dBreaks(6) = 202.5
                dBreaks(7) = 247.5
                dBreaks(8) = 292.5
                dBreaks(9) = 337.5

                Dim pColor As IColor
                Dim pFill As ISimpleFillSymbol

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H2AFAFAF
                pFill.Color = pColor
                pSymb(0) = pFill
                sLab(0) = cETGNODATA

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H20000FF
                pFill.Color = pColor
                pSymb(1) = pFill
                sLab(1) = "Flat Terrain"

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H200A5FF
                pFill.Color = pColor
                pSymb(2) = pFill
                sLab(2) = "North"

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H200FFFF
                pFill.Color = pColor
                pSymb(3) = pFill
                sLab(3) = "North East"

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H200FF00
                pFill.Color = pColor
                pSymb(4) = pFill
                sLab(4) = "East"

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H2FFFF00
                pFill.Color = pColor
                pSymb(5) = pFill
                sLab(5) = "South East"

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H2FFA500
                pFill.Color = pColor
                pSymb(6) = pFill
                sLab(6) = "South"

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H2FF0000
                pFill.Color = pColor
                pSymb(7) = pFill
                sLab(7) = "South West"

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H2FF00FF
                pFill.Color = pColor
                pSymb(8) = pFill
                sLab(8) = "West"

                pFill = New SimpleFillSymbol
                pColor = New RgbColor
                pColor.RGB = &H20000FF
                pFill.Color = pColor
                pSymb(9) = pFill
                sLab(9) = "North West"

                ' ETG_SetClassBreaksRaster takes UBound(dBreaks) + 1 = 10 as the class count and
                ' overrides the renderer's own breaks with these values.
                ETG_SetClassBreaksRaster(pRLayer, dBreaks, pSymb, sLab)

            Catch

            End Try

        End Sub

        ' ETG_SetClassBreaksRaster
        '
        ' Set class breaks of the raster
        '
        Public Sub ETG_SetClassBreaksRaster(ByVal pRLayer As IRasterLayer, ByVal dBreaks() As Double, ByVal pSymbols() As ISimpleFillSymbol, ByVal sLabels() As String)
            Dim i As Integer
            Dim iClass As Integer
            Dim pRasterRenderer As IRasterRenderer
            Dim pRastClassifyClassRender As IRasterClassifyColorRampRenderer

            Try

                pRastClassifyClassRender = New RasterClassifyColorRampRenderer
                pRasterRenderer = pRastClassifyClassRender
                ' The class count is taken from dBreaks alone, so pSymbols and sLabels must have
                ' at least as many elements. If they are shorter, the index error is swallowed by
                ' the empty Catch and the layer keeps its previous renderer.
                iClass = UBound(dBreaks) + 1
                ' The raster is set before ClassCount, as in ETG_RenderRasterSlope, and Update
                ' runs before the loop so that the breaks, symbols and labels written next replace
                ' the ones the renderer classified itself.
                pRasterRenderer.Raster = pRLayer.Raster
                pRastClassifyClassRender.ClassCount = iClass
                pRasterRenderer.Update()

                For i = 0 To pRastClassifyClassRender.ClassCount - 1
                    pRastClassifyClassRender.Symbol(i) = pSymbols(i)
                    pRastClassifyClassRender.Break(i) = dBreaks(i)
                    pRastClassifyClassRender.Label(i) = sLabels(i)
                Next

                pRLayer.Renderer = pRastClassifyClassRender

            Catch

            End Try

        End Sub

        ' ETG_GetOffset
        '
        ' Define if the real coordinate cell alignment needs s
        ' shift in order to match the cell(1,1) with shape corner
        '
        Public Function ETG_GetOffset(ByVal dReal As Double, ByVal dCell As Double) As Integer

            ' The marginal cases needs further processing
            Dim dDiff As Double

            ' The sign is dropped, so -1005 and 1005 give the same offset.
            dReal = Math.Abs(dReal)

            ' Residual value
            dDiff = dReal Mod dCell

            If dDiff > dCell * 0.5 Then
                ' Residual above half a cell: the offset moves up to the next cell.
                ' For example, dReal = -1010 and dCell = 30 gives a residual of 20, which is more
                ' than 15, so the result is Floor(33.67) + 1 = 34. With dReal = 1000 the residual
                ' is 10, so the result is 33.
                ETG_GetOffset = Math.Floor(dReal / dCell) + 1
            Else
                ' At or below half a cell Math.Round rounds halves to even. A residual of exactly
                ' half a cell, as with 1005 over 30 = 33.5, gives 34, while 975 over 30 = 32.5
                ' gives 32. A dCell of 0 makes the quotient infinite and the Integer conversion of
                ' the result overflows; there is no Try here.
                ETG_GetOffset = Math.Round(dReal / dCell)
            End If
        End Function

        ''' <summary>
        ''' Tests whether dVal equals dNodata within 1e-10: as an absolute difference when either
        ''' value is zero, otherwise as a ratio.
        ''' </summary>
        Public Function isNodata(ByVal dVal As Double, ByVal dNodata As Double) As Boolean

            Dim dBuff, t As Double

            dBuff = 0.0000000001

            Try
                If dNodata = 0 Or dVal = 0 Then
                    t = Math.Abs(dVal - dNodata)
                    If t < dBuff Then
                        isNodata = True 'means value is nodata
                    Else
                        isNodata = False 'means value is data
                    End If
                Else
                    ' The ratio form makes the tolerance relative, so large NoData values still
                    ' match. With dNodata = -9999 and dVal = -9999.0000001 the ratio is
                    ' 1.00000000001, its distance from 1 is 1e-11, and the value counts as NoData.
                    ' Values of opposite sign give a negative ratio and never match.
                    t = dVal / dNodata
                    If Math.Abs(1 - t) < dBuff Then
                        isNodata = True 'means value is nodata
                    Else
                        isNodata = False 'means value is data
                    End If
                End If
            Catch
                isNodata = False
            End Try

        End Function

        ' ETG_IsFlowDirD8
        '
        ' Tests if the raster type has the right (D8) values and nodata
        '
        Public Function ETG_IsFlowDirD8(ByRef pRDS As IRasterDataset2) As Boolean

            Dim pRstBandColl As IRasterBandCollection
            Dim pRsBand As IRasterBand
            Dim pRstProps As IRasterProps
            Dim pRstStats As IRasterStatistics
            Dim bRes As Boolean
            Dim dMx, dMn As Double
            Try
                ' Only the first band is checked; the dataset is cast to its band collection, and
                ' the band to IRasterProps.
                pRstBandColl = pRDS
                pRsBand = pRstBandColl.Item(0)
                pRstProps = pRsBand
                ' A D8 grid must store integers, so any floating pixel type fails before
                ' statistics are touched.
                If pRstProps.IsInteger = False Then
                    ETG_IsFlowDirD8 = (False)
                    Exit Function
                End If
                ' Missing statistics are computed on the band first; the IRasterStatistics
                ' overload then recalculates them, and its result in bRes isn't used.
                pRstStats = pRsBand.Statistics
                If pRstStats Is Nothing Then
                    pRsBand.ComputeStatsAndHist()
                    pRstStats = pRsBand.Statistics
                End If
                bRes = ETG_GetRasterStats(pRstStats)
                dMn = pRstStats.Minimum

                ' Only the range is tested, so any integer grid whose minimum is exactly 0 and
                ' whose maximum is at most 128 passes, for example one holding every value from 0
                ' to 100.
                If (dMn <> 0) Then
                    ETG_IsFlowDirD8 = (False)
                    Exit Function
                End If

                dMx = pRstStats.Maximum
                If (dMx > 128) Then
                    ETG_IsFlowDirD8 = (False)
                    Exit Function
                End If
                ETG_IsFlowDirD8 = True
            Catch ex As Exception
                LogFile.ET_WriteLogEntry(Err.Description, "ETG_IsFlowDirD8", False)
                ETG_IsFlowDirD8 = False
            End Try

        End Function

        ' ETG_IsFlowDirDinf
        '
        ' Tests if the raster type has the right (D-Infinity) values and nodata
        '
        Public Function ETG_IsFlowDirDinf(ByRef pRDS As IRasterDataset2) As Boolean
            Dim pRstBandColl As IRasterBandCollection
            Dim pRsBand As IRasterBand
            Dim pRstProps As IRasterProps
            Dim pRstStats As IRasterStatistics
            Dim bRes As Boolean
            Dim dMx, dMn As Double
            Dim pPixType As rstPixelType
            Try
                pRstBandColl = pRDS
                pRsBand = pRstBandColl.Item(0)
                pRstProps = pRsBand
                pPixType = pRstProps.PixelType
                ' A D-Infinity grid must be 32- or 64-bit floating point; all integer types fail
                ' here.
                If (((pPixType <> rstPixelType.PT_DOUBLE) And (pPixType <> rstPixelType.PT_FLOAT))) Then
                    ETG_IsFlowDirDinf = (False)
                    Exit Function
                End If
                pRstStats = pRsBand.Statistics
                If pRstStats Is Nothing Then
                    pRsBand.ComputeStatsAndHist()
                    pRstStats = pRsBand.Statistics
                End If
                ' As in the D8 check, statistics are computed only when missing and then
                ' recalculated; bRes isn't read.
                bRes = ETG_GetRasterStats(pRstStats)
                dMn = pRstStats.Minimum

                ' The band passes only when its minimum is exactly 0 and its maximum is no more
                ' than 360; the values in between aren't examined.
                If (dMn <> 0) Then
                    ETG_IsFlowDirDinf = (False)
                    Exit Function
                End If

                dMx = pRstStats.Maximum
                If (dMx > 360) Then
                    ETG_IsFlowDirDinf = (False)
                    Exit Function
                End If
                ETG_IsFlowDirDinf = True
            Catch ex As Exception
                Dim lRes As Boolean = LogFile.ET_WriteLogEntry(Err.Description, "ETG_IsFlowDirDinf", False)
                ETG_IsFlowDirDinf = False
            End Try
        End Function

#End Region

    End Module

End Namespace
