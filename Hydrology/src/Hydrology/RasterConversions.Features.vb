' Converts vector features to rasters and drapes features onto raster surfaces. The operations are
' value rasterization of points, lines and polygons; 2.5D draping of features; point and line
' density; inverse-distance interpolation; weighted nearest-source allocation; polygon and extent
' masking of raster blocks; and a multi-stage surface build from contour lines. Most entry points
' branch on the clsLayer geometry type and turn features into SamplePoint cells or clsPolyRange
' lists on the output raster's grid using helpers elsewhere in the module, then write through
' clsRaster methods. ETR_IDWCore and ETR_WVoronoi share one growth scheme: offsets from
' ETR_Distance are mirrored by symmetry and applied ring by ring around every source cell. Errors
' are logged through ETR_WriteLogEntry and returned as False rather than thrown, and temporary
' rasters are created in the work directory under names from ETR_GetTempRasterName.
Imports OSGeo.OGR
Imports OSGeo.GDAL
Imports OSR = OSGeo.OSR
Imports DormeRia

Namespace Hydrology
Partial Module RasterConversions
#Region "ETR_FeaturesToRaster"

    ''' <summary>
    ''' Rasterizes a layer into outRaster according to its geometry type. Points and lines become
    ''' SamplePoint lists written with RasterizePoints; polygons become range lists written with
    ''' RasterizePolyRangesValue. bThick reaches only the line conversion. The result is False for
    ''' unsupported types and for exceptions. It is also False when the conversion produces no cells
    ''' or ranges, because bSuccess then keeps its default and nothing is logged for that case.
    ''' </summary>
    Public Function ETR_FeaturesToRaster(ByRef inLayer As clsLayer, ByRef outRaster As clsRaster, _
            ByVal bThick As Boolean, ByRef frmProg As frmRun) As Boolean
        Dim bSuccess As Boolean
        Dim bFromPrbr As Boolean = False
        Dim pRasters() As SamplePoint
        Dim pLineCells() As SamplePoint

        Try

            ' Point and 2.5D point layers share one path; multipoint layers are not matched by any
            ' branch and end in the log-and-fail branch.
            If inLayer.geometryType = wkbGeometryType.wkbPoint Or _
                    inLayer.geometryType = wkbGeometryType.wkbPoint25D Then

                ' Each point becomes a SamplePoint on outRaster's grid, carrying the value read
                ' from inLayer.valueField.
                pRasters = ETR_PointsToCells(inLayer.hLayer, outRaster, inLayer.valueField, frmProg)

                ' AndAlso keeps Length from being read on a Nothing array. An empty or Nothing
                ' list skips writing, so the function returns False without a log entry.
                If Not pRasters Is Nothing AndAlso pRasters.Length <> 0 Then
                    bSuccess = outRaster.RasterizePoints(pRasters, False, False, frmProg)
                End If


            ElseIf inLayer.geometryType = wkbGeometryType.wkbLineString Or _
                 inLayer.geometryType = wkbGeometryType.wkbLineString25D Then

                ' bThick is passed only to this conversion; the point and polygon paths ignore it.
                pLineCells = ETR_PolylinesToCells(inLayer.hLayer, outRaster, inLayer.valueField, bThick, frmProg)

                If Not pLineCells Is Nothing AndAlso pLineCells.Length <> 0 Then
                    bSuccess = outRaster.RasterizePoints(pLineCells, False, False, frmProg)
                End If

            ElseIf inLayer.geometryType = wkbGeometryType.wkbPolygon Or _
                 inLayer.geometryType = wkbGeometryType.wkbPolygon25D Then

                Dim pPolyRange As List(Of clsPolyRange)
                ' Polygons go through a range list instead of a cell list, and outRaster writes
                ' them with the value-based range call.
                pPolyRange = ETR_PolygonsToRanges(inLayer.hLayer, outRaster, inLayer.valueField, frmProg)

                If pPolyRange.Count <> 0 Then
                    bSuccess = outRaster.RasterizePolyRangesValue(pPolyRange, False, frmProg)
                End If

            Else

                ' Unsupported geometry types are logged and rejected before anything is written to
                ' outRaster.
                ETR_WriteLogEntry(ETR_Construct(10899), _
                    ETR_Construct(10958), False)
                Return False

            End If

            ' True only when the branch's write call ran and reported success.
            Return bSuccess

        Catch ex As Exception
            ' The procedure name is appended to the exception message so the log shows where the
            ' failure happened; the exception itself is not rethrown.
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), _
                ETR_Construct(10958), False)
            Return False
        End Try
    End Function
#End Region

#Region "ETR_FeaturesTo3DRaster"
    ''' <summary>
    ''' Drapes each feature of inLayer onto the surface in inRaster's first band and writes it to
    ''' outLayer as 2.5D geometry. When dSample is positive, lines and polygon rings are densified
    ''' to that spacing first. It first tries to hold the whole band in memory and sample from that
    ''' buffer. If that buffer cannot be sized, it samples the raster per geometry and skips
    ''' features whose conversion returns Nothing. Each input Feature object is reused: its geometry
    ''' is replaced and the same feature goes to CreateFeature, so its field values go with it.
    ''' </summary>
    Public Function ETR_FeaturesTo3DRaster(ByRef inLayer As clsLayer, ByRef inRaster As clsRaster, _
        ByRef outLayer As clsLayer, ByVal dSample As Double, ByRef frmProg As frmRun) As Boolean

        Dim iI As Integer
        Dim lProgCounter As Integer
        Dim bSuccess As Boolean
        Dim bCheck As Boolean = False
        Dim lPercent As Integer
        Dim pOutGeometry As Geometry
        ' Starts as one element; ETR_RedimSingle later tries to size it to sizeX by sizeY, and its
        ' result chooses between the buffered and unbuffered paths.
        Dim pRaster() As Single = New Single(0) {}
        ' Progress step in percent. It stays 1 unless ETR_GetProgressSteps sets another value.
        Dim iStep As Integer = 1

        Dim lFeatureCount As Integer
        Dim pBand As Band
        Dim pExtent As clsExtent
        Dim pGeometry As Geometry

        Dim pInPoint As Feature
        Dim pInLine As Feature
        Dim pInPoly As Feature
        Dim lActiveCount As Long

        Dim lPGeomtries As Integer
        Dim pOutMPoly As Geometry
        Dim geomType As wkbGeometryType
        Dim iTotalRows As Integer
        Dim bAbort As Boolean
        Dim partType As wkbGeometryType
        Dim iPart As Integer
        Dim pInPart As Geometry
        Dim lPolysAdded As Integer
        Dim ringType As wkbGeometryType
        Dim lCellID As Integer
        Dim pInRing As Geometry
        Dim iTotalCols As Integer
        Dim pGeoSegment As Geometry

        Try

            ' Progress updates, cancel checks and DoEvents happen only when a form is supplied;
            ' with frmProg Nothing the run is silent and cannot be cancelled.
            If Not frmProg Is Nothing Then
                bCheck = True
            End If

            If bCheck = True Then
                ' iI and iStep, as left by ETR_GetProgressSteps, set both the range of the
                ' progress display and the step used to gate updates below.
                ETR_GetProgressSteps(100, iI, iStep)
                frmProg.initStep(ETR_Construct(7423), ETR_Construct(7188), 0, iI, iStep)
                frmProg.Show()
                Application.DoEvents()
            End If

            '#3 Get the input layer feature count
            lFeatureCount = inLayer.hLayer.GetFeatureCount(0)

            pExtent = inRaster.getExtent()

            pBand = inRaster.bandList(0).band
            '#1 Redimension the raster object

            bSuccess = ETR_RedimSingle(pRaster, inRaster.sizeX, inRaster.sizeY)
            ' True means pRaster covers the whole raster and every feature is sampled from memory.
            ' False sends every feature through the per-geometry raster reads in the outer Else
            ' branch.
            If bSuccess = True Then

                '#2 Run ReadBlock to read the current contents of the raster
                bSuccess = inRaster.readBlock(0, 0, inRaster.sizeX, _
                        inRaster.sizeY, pRaster)

                ' Rewinds the layer so GetNextFeature starts at the first feature even if the
                ' layer was read earlier.
                inLayer.hLayer.ResetReading()
                '#4 Loop through each feature in the input layer
                If inLayer.geometryType = wkbGeometryType.wkbPoint Or _
                        inLayer.geometryType = wkbGeometryType.wkbPoint25D Then

                    ' Priming read; the loop ends when GetNextFeature returns Nothing.
                    pInPoint = inLayer.hLayer.GetNextFeature()

                    lActiveCount = 0
                    Do While Not pInPoint Is Nothing
                        'To avoid flooding of updating the progress bar, check it only if 
                        'locked % is changed by 1
                        If bCheck = True Then
                            ' Integer division gives whole percents: after 37 of 200 features,
                            ' 3700 \ 200 = 18.
                            lPercent = CInt(lActiveCount * 100 \ lFeatureCount)
                            'If the Locked % is up 1 point from before, proceed
                            If lPercent - lProgCounter >= iStep Then
                                ' Cancel is checked only when the percent has moved by at least
                                ' iStep since the last update, so a cancel request takes effect at
                                ' the next step boundary.
                                If frmProg.cancelPressed Then
                                    ETR_WriteLogEntry(ETR_Construct(8558), _
                                        "", False)
                                    Return False
                                End If
                                'Set a new lock point position
                                lProgCounter = (lPercent \ iStep) * iStep
                                ' lProgCounter was rounded down to a multiple of iStep. For
                                ' example, 18 with iStep 5 becomes 15, so the next update waits
                                ' until the percent reaches 20.
                                frmProg.updateProgress("", lProgCounter.ToString & ETR_Construct(7400), lProgCounter)
                            End If
                        End If
                        '#4A Get a copy of the incoming feature
                        '#4B Set z value to the cell value
                        '#4C Set the outgoing feature to the incoming feature with
                        '    the new z value
                        pGeometry = pInPoint.GetGeometryRef
                        ' Heights come from the pRaster buffer read once above, not from a fresh
                        ' raster read per feature.
                        pOutGeometry = ETR_CopyTo3DFromBuffer(pGeometry, inRaster, pRaster)

                        ' The feature's own geometry is replaced, so the same Feature object
                        ' serves as the output record with its original fields.
                        pInPoint.SetGeometry(pOutGeometry)
                        outLayer.hLayer.CreateFeature(pInPoint)

                        pInPoint = inLayer.hLayer.GetNextFeature()
                        ' The counter advances after the write, so the percentage reflects
                        ' features already processed.
                        lActiveCount = lActiveCount + 1
                    Loop

                ElseIf inLayer.geometryType = wkbGeometryType.wkbMultiPoint Or _
                        inLayer.geometryType = wkbGeometryType.wkbMultiPoint25D Then

                    ' Multipoint layers repeat the single-point steps; the whole multipoint
                    ' geometry is converted in one call.
                    pInPoint = inLayer.hLayer.GetNextFeature()

                    lActiveCount = 0
                    Do While Not pInPoint Is Nothing
                        'To avoid flooding of updating the progress bar, check it only if 
                        'locked % is changed by 1
                        If bCheck = True Then
                            lPercent = CInt(lActiveCount * 100 \ lFeatureCount)
                            'If the Locked % is up 1 point from before, proceed
                            If lPercent - lProgCounter >= iStep Then
                                If frmProg.cancelPressed Then
                                    ETR_WriteLogEntry(ETR_Construct(8558), _
                                        "", False)
                                    Return False
                                End If
                                'Set a new lock point position
                                lProgCounter = (lPercent \ iStep) * iStep
                                frmProg.updateProgress("", lProgCounter.ToString & ETR_Construct(7400), lProgCounter)
                            End If
                        End If
                        '#4A Get a copy of the incoming feature
                        '#4B Set z value to the cell value
                        '#4C Set the outgoing feature to the incoming feature with
                        '    the new z value
                        pGeometry = pInPoint.GetGeometryRef
                        pOutGeometry = ETR_CopyTo3DFromBuffer(pGeometry, inRaster, pRaster)

                        pInPoint.SetGeometry(pOutGeometry)
                        outLayer.hLayer.CreateFeature(pInPoint)

                        pInPoint = inLayer.hLayer.GetNextFeature()
                        lActiveCount = lActiveCount + 1
                    Loop

                ElseIf inLayer.geometryType = wkbGeometryType.wkbLineString Or _
                        inLayer.geometryType = wkbGeometryType.wkbLineString25D Then
                    ' Line layers are handled like points, with optional densification of each
                    ' line before sampling.
                    pInLine = inLayer.hLayer.GetNextFeature()

                    lActiveCount = 0
                    Do While Not pInLine Is Nothing
                        'To avoid flooding of updating the progress bar, check it only if 
                        'locked % is changed by 1
                        If bCheck = True Then
                            lPercent = CInt(lActiveCount * 100 \ lFeatureCount)
                            'If the Locked % is up 1 point from before, proceed
                            If lPercent - lProgCounter >= iStep Then
                                If frmProg.cancelPressed Then
                                    ETR_WriteLogEntry(ETR_Construct(8558), _
                                        "", False)
                                    Return False
                                End If
                                'Set a new lock point position
                                lProgCounter = (lPercent \ iStep) * iStep
                                frmProg.updateProgress("", lProgCounter.ToString & ETR_Construct(7400), lProgCounter)
                            End If
                        End If
                        '#4A Get a copy of the incoming feature
                        pGeometry = pInLine.GetGeometryRef
                        '#4B Densify the line and take z values from the raster
                        If dSample > 0 Then
                            ' OGR Segmentize inserts vertices in place so no segment is longer
                            ' than dSample, which gives the draped line more height samples. A
                            ' dSample of 0 or less keeps only the original vertices.
                            pGeometry.Segmentize(dSample)
                        End If
                        pOutGeometry = ETR_CopyTo3DFromBuffer(pGeometry, inRaster, pRaster)

                        '#4D Set the outgoing line to the incoming line
                        pInLine.SetGeometry(pOutGeometry)
                        ' The densified, draped line replaces the feature's geometry before the
                        ' feature is written.
                        outLayer.hLayer.CreateFeature(pInLine)
                        pInLine = inLayer.hLayer.GetNextFeature()
                        lActiveCount = lActiveCount + 1
                    Loop
                ElseIf inLayer.geometryType = wkbGeometryType.wkbPolygon Or _
                        inLayer.geometryType = wkbGeometryType.wkbPolygon25D Then
                    ' Polygon layers are rebuilt part by part into a new 2.5D container instead of
                    ' being converted in one call.
                    pInPoly = inLayer.hLayer.GetNextFeature()

                    lActiveCount = 0
                    Do While Not pInPoly Is Nothing
                        'To avoid flooding of updating the progress bar, check it only if 
                        'locked % is changed by 1
                        If bCheck = True Then
                            lPercent = CInt(lActiveCount * 100 \ lFeatureCount)
                            'If the Locked % is up 1 point from before, proceed
                            If lPercent - lProgCounter >= iStep Then
                                If frmProg.cancelPressed Then
                                    ETR_WriteLogEntry(ETR_Construct(8558), _
                                        "", False)
                                    Return False
                                End If
                                'Set a new lock point position
                                lProgCounter = (lPercent \ iStep) * iStep
                                frmProg.updateProgress("", lProgCounter.ToString & ETR_Construct(7400), lProgCounter)
                            End If
                        End If
                        pGeometry = pInPoly.GetGeometryRef
                        ' The output container follows the input: a multipolygon gets an empty
                        ' 2.5D multipolygon, and anything else gets an empty 2.5D polygon.
                        geomType = pGeometry.GetGeometryType()
                        pOutMPoly = Nothing
                        If geomType = wkbGeometryType.wkbMultiPolygon Or geomType = wkbGeometryType.wkbMultiPolygon25D Then
                            pOutMPoly = New Geometry(wkbGeometryType.wkbMultiPolygon25D)
                        Else
                            pOutMPoly = New Geometry(wkbGeometryType.wkbPolygon25D)
                        End If

                        ' A polygon's children are its rings; a multipolygon's children are its
                        ' member polygons.
                        lPGeomtries = pGeometry.GetGeometryCount()
                        For iPart = 0 To lPGeomtries - 1
                            pInPart = pGeometry.GetGeometryRef(iPart)
                            partType = pInPart.GetGeometryType

                            ' A polygon child means the input is a multipolygon. Each ring of that
                            ' child is sampled and added to the output, and then the child polygon
                            ' itself is sampled and added as well.
                            If partType = wkbGeometryType.wkbPolygon Or partType = wkbGeometryType.wkbPolygon25D Then
                                lPolysAdded = pInPart.GetGeometryCount()
                                For lCellID = 0 To lPolysAdded - 1
                                    pInRing = pInPart.GetGeometryRef(lCellID)
                                    ringType = pInRing.GetGeometryType()
                                    ' Only linestring-typed rings are sampled; any other child
                                    ' type inside a polygon is skipped.
                                    If ringType = wkbGeometryType.wkbLineString Or ringType = wkbGeometryType.wkbLineString25D Then
                                        '*** Define segment length
                                        If dSample > 0 Then
                                            ' Densifies the ring in place so its z values follow
                                            ' the surface between the original vertices.
                                            pInRing.Segmentize(dSample)
                                        End If
                                        pGeoSegment = ETR_CopyTo3DFromBuffer(pInRing, inRaster, pRaster)
                                        pOutMPoly.AddGeometry(pGeoSegment)
                                    End If
                                Next lCellID
                                pGeoSegment = ETR_CopyTo3DFromBuffer(pInPart, inRaster, pRaster)
                                pOutMPoly.AddGeometry(pGeoSegment)
                            ElseIf partType = wkbGeometryType.wkbLineString Or partType = wkbGeometryType.wkbLineString25D Then
                                If dSample > 0 Then
                                    ' This densify call acts on pGeometry, the whole feature
                                    ' geometry, before the current child is sampled.
                                    pGeometry.Segmentize(dSample)
                                End If
                                pGeoSegment = ETR_CopyTo3DFromBuffer(pInPart, inRaster, pRaster)
                                iTotalCols = pOutMPoly.AddGeometry(pGeoSegment)
                            End If
                        Next iPart

                        '*** Define number of rings created
                        iTotalRows = pOutMPoly.GetGeometryCount()

                        bAbort = pOutMPoly.IsEmpty

                        ' The rebuilt container replaces the feature's geometry even when no child
                        ' was added.
                        pInPoly.SetGeometry(pOutMPoly)
                        outLayer.hLayer.CreateFeature(pInPoly)
                        pInPoly = inLayer.hLayer.GetNextFeature()

                        lActiveCount = lActiveCount + 1
                    Loop

                    '***** Other geometries can't be converted
                Else
                    ' Only point, multipoint, line and polygon layers are handled. Any other type
                    ' is logged and fails after the band buffer has been read.
                    ETR_WriteLogEntry(ETR_Construct(10899), ETR_Construct(10999), False)
                    Return False
                End If
            Else
                ' Unbuffered path: the same loops as above, but each geometry is sampled from
                ' inRaster directly, and the layer is rewound again before reading.
                inLayer.hLayer.ResetReading()

                If inLayer.geometryType = wkbGeometryType.wkbPoint Or _
                            inLayer.geometryType = wkbGeometryType.wkbPoint25D Then

                    pInPoint = inLayer.hLayer.GetNextFeature()

                    lActiveCount = 0
                    Do While Not pInPoint Is Nothing
                        'To avoid flooding of updating the progress bar, check it only if 
                        'locked % is changed by 1
                        If bCheck = True Then
                            lPercent = CInt(lActiveCount * 100 \ lFeatureCount)
                            'If the Locked % is up 1 point from before, proceed
                            If lPercent - lProgCounter >= iStep Then
                                If frmProg.cancelPressed Then
                                    ETR_WriteLogEntry(ETR_Construct(8558), _
                                        "", False)
                                    Return False
                                End If
                                'Set a new lock point position
                                lProgCounter = (lPercent \ iStep) * iStep
                                frmProg.updateProgress("", lProgCounter.ToString & ETR_Construct(7400), lProgCounter)
                            End If
                        End If
                        '#4A Get a copy of the incoming feature
                        '#4B Set z value to the cell value
                        '#4C Set the outgoing feature to the incoming feature with
                        '    the new z value
                        pGeometry = pInPoint.GetGeometryRef
                        ' Reads heights from inRaster per geometry. A Nothing result leaves this
                        ' feature out of outLayer instead of failing the run.
                        pOutGeometry = ETR_CopyTo3DFromRaster(pGeometry, inRaster)

                        If Not pOutGeometry Is Nothing Then
                            pInPoint.SetGeometry(pOutGeometry)
                            outLayer.hLayer.CreateFeature(pInPoint)
                        End If

                        pInPoint = inLayer.hLayer.GetNextFeature()
                        lActiveCount = lActiveCount + 1
                    Loop

                ElseIf inLayer.geometryType = wkbGeometryType.wkbMultiPoint Or _
                        inLayer.geometryType = wkbGeometryType.wkbMultiPoint25D Then

                    pInPoint = inLayer.hLayer.GetNextFeature()

                    lActiveCount = 0
                    Do While Not pInPoint Is Nothing
                        'To avoid flooding of updating the progress bar, check it only if 
                        'locked % is changed by 1
                        If bCheck = True Then
                            lPercent = CInt(lActiveCount * 100 \ lFeatureCount)
                            'If the Locked % is up 1 point from before, proceed
                            If lPercent - lProgCounter >= iStep Then
                                If frmProg.cancelPressed Then
                                    ETR_WriteLogEntry(ETR_Construct(8558), _
                                        "", False)
                                    Return False
                                End If
                                'Set a new lock point position
                                lProgCounter = (lPercent \ iStep) * iStep
                                frmProg.updateProgress("", lProgCounter.ToString & ETR_Construct(7400), lProgCounter)
                            End If
                        End If
                        '#4A Get a copy of the incoming feature
                        '#4B Set z value to the cell value
                        '#4C Set the outgoing feature to the incoming feature with
                        '    the new z value
                        pGeometry = pInPoint.GetGeometryRef
                        ' Same per-geometry read as for single points; a multipoint that fails to
                        ' convert is skipped as a whole.
                        pOutGeometry = ETR_CopyTo3DFromRaster(pGeometry, inRaster)

                        If Not pOutGeometry Is Nothing Then
                            pInPoint.SetGeometry(pOutGeometry)
                            outLayer.hLayer.CreateFeature(pInPoint)
                        End If

                        pInPoint = inLayer.hLayer.GetNextFeature()
                        lActiveCount = lActiveCount + 1
                    Loop

                ElseIf inLayer.geometryType = wkbGeometryType.wkbLineString Or _
                        inLayer.geometryType = wkbGeometryType.wkbLineString25D Then
                    pInLine = inLayer.hLayer.GetNextFeature()

                    lActiveCount = 0
                    Do While Not pInLine Is Nothing
                        'To avoid flooding of updating the progress bar, check it only if 
                        'locked % is changed by 1
                        If bCheck = True Then
                            lPercent = CInt(lActiveCount * 100 \ lFeatureCount)
                            'If the Locked % is up 1 point from before, proceed
                            If lPercent - lProgCounter >= iStep Then
                                If frmProg.cancelPressed Then
                                    ETR_WriteLogEntry(ETR_Construct(8558), _
                                        "", False)
                                    Return False
                                End If
                                'Set a new lock point position
                                lProgCounter = (lPercent \ iStep) * iStep
                                frmProg.updateProgress("", lProgCounter.ToString & ETR_Construct(7400), lProgCounter)
                            End If
                        End If
                        '#4A Get a copy of the incoming feature
                        pGeometry = pInLine.GetGeometryRef
                        '#4B Densify the line and take z values from the raster
                        If dSample > 0 Then
                            pGeometry.Segmentize(dSample)
                        End If
                        ' A line that fails to convert is skipped; the remaining lines are still
                        ' written.
                        pOutGeometry = ETR_CopyTo3DFromRaster(pGeometry, inRaster)

                        If Not pOutGeometry Is Nothing Then
                            '#4D Set the outgoing line to the incoming line
                            pInLine.SetGeometry(pOutGeometry)
                            outLayer.hLayer.CreateFeature(pInLine)
                        End If

                        pInLine = inLayer.hLayer.GetNextFeature()
                        lActiveCount = lActiveCount + 1
                    Loop

                ElseIf inLayer.geometryType = wkbGeometryType.wkbPolygon Or _
                        inLayer.geometryType = wkbGeometryType.wkbPolygon25D Then
                    pInPoly = inLayer.hLayer.GetNextFeature()

                    lActiveCount = 0
                    Do While Not pInPoly Is Nothing
                        'To avoid flooding of updating the progress bar, check it only if 
                        'locked % is changed by 1
                        If bCheck = True Then
                            lPercent = CInt(lActiveCount * 100 \ lFeatureCount)
                            'If the Locked % is up 1 point from before, proceed
                            If lPercent - lProgCounter >= iStep Then
                                If frmProg.cancelPressed Then
                                    ETR_WriteLogEntry(ETR_Construct(8558), _
                                        "", False)
                                    Return False
                                End If
                                'Set a new lock point position
                                lProgCounter = (lPercent \ iStep) * iStep
                                frmProg.updateProgress("", lProgCounter.ToString & ETR_Construct(7400), lProgCounter)
                            End If
                        End If
                        pGeometry = pInPoly.GetGeometryRef
                        geomType = pGeometry.GetGeometryType()
                        pOutMPoly = Nothing
                        If geomType = wkbGeometryType.wkbMultiPolygon Or geomType = wkbGeometryType.wkbMultiPolygon25D Then
                            ' Same container choice as in the buffered path: a 2.5D multipolygon
                            ' for multipolygon input, otherwise a 2.5D polygon.
                            pOutMPoly = New Geometry(wkbGeometryType.wkbMultiPolygon25D)
                        Else
                            pOutMPoly = New Geometry(wkbGeometryType.wkbPolygon25D)
                        End If

                        lPGeomtries = pGeometry.GetGeometryCount()
                        For iPart = 0 To lPGeomtries - 1
                            pInPart = pGeometry.GetGeometryRef(iPart)
                            partType = pInPart.GetGeometryType

                            If partType = wkbGeometryType.wkbPolygon Or partType = wkbGeometryType.wkbPolygon25D Then
                                lPolysAdded = pInPart.GetGeometryCount()
                                For lCellID = 0 To lPolysAdded - 1
                                    pInRing = pInPart.GetGeometryRef(lCellID)
                                    ringType = pInRing.GetGeometryType()
                                    If ringType = wkbGeometryType.wkbLineString Or ringType = wkbGeometryType.wkbLineString25D Then
                                        '*** Define segment length
                                        If dSample > 0 Then
                                            pInRing.Segmentize(dSample)
                                        End If
                                        ' Unlike the buffered path, each conversion is checked
                                        ' here, and rings that return Nothing are simply left out
                                        ' of the output.
                                        pGeoSegment = ETR_CopyTo3DFromRaster(pInRing, inRaster)
                                        If Not pGeoSegment Is Nothing Then
                                            iTotalCols = pOutMPoly.AddGeometry(pGeoSegment)
                                        End If
                                    End If
                                Next lCellID
                                ' The child polygon is sampled and added after its rings, as in
                                ' the buffered path, but only if its conversion succeeds.
                                pGeoSegment = ETR_CopyTo3DFromRaster(pInPart, inRaster)
                                If Not pGeoSegment Is Nothing Then
                                    pOutMPoly.AddGeometry(pGeoSegment)
                                End If
                            ElseIf partType = wkbGeometryType.wkbLineString Or partType = wkbGeometryType.wkbLineString25D Then
                                If dSample > 0 Then
                                    pGeometry.Segmentize(dSample)
                                End If
                                ' The sampled ring of a plain polygon is added only when its
                                ' conversion returned a geometry.
                                pGeoSegment = ETR_CopyTo3DFromRaster(pInPart, inRaster)
                                If Not pGeoSegment Is Nothing Then
                                    iTotalCols = pOutMPoly.AddGeometry(pGeoSegment)
                                End If
                            End If
                        Next iPart

                        ' pOutMPoly was constructed above, so the feature is always written here,
                        ' possibly with fewer parts than the input had.
                        If Not pOutMPoly Is Nothing Then
                            pInPoly.SetGeometry(pOutMPoly)
                            outLayer.hLayer.CreateFeature(pInPoly)
                        End If
                        pInPoly = inLayer.hLayer.GetNextFeature()

                        lActiveCount = lActiveCount + 1
                    Loop

                    '***** Other geometries can't be converted
                Else
                    ETR_WriteLogEntry(ETR_Construct(10899), ETR_Construct(10999), False)
                    Return False
                End If
            End If

            ' Reached after all features of a supported type were visited; failures of individual
            ' features do not change the result.
            Return True

        Catch ex As Exception
            ' Exceptions from any feature stop the whole run and are logged with the procedure
            ' name.
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), _
                ETR_Construct(10999), False)
            Return False
        End Try
    End Function
#End Region

#Region "ETR_DensityRaster"
    ''' <summary>
    ''' Converts a point or line layer to cells on outRaster's grid and passes them to
    ''' ETR_CellsToDensity with radius dRadius and coefficient dCoef. Lines are converted with the
    ''' thick option on. An empty conversion returns False silently. An unsupported geometry type is
    ''' logged before returning False.
    ''' </summary>
    Public Function ETR_DensityRaster(ByRef inLayer As clsLayer, ByRef outRaster As clsRaster, _
            ByVal dRadius As Double, ByVal dCoef As Double, _
            ByRef frmProg As frmRun) As Boolean

        Dim bSuccess As Boolean = False

        Try

            Dim pCells() As SamplePoint = Nothing

            '   Points can have only single-point location associated with single point ID
            If inLayer.geometryType = wkbGeometryType.wkbPoint _
                    Or inLayer.geometryType = wkbGeometryType.wkbPoint25D Then
                ' Each point contributes one cell carrying the value from inLayer.valueField.
                pCells = ETR_PointsToCells(inLayer.hLayer, outRaster, inLayer.valueField, frmProg)

                '   For lines use M-value and slit the line per cell
            ElseIf inLayer.geometryType = wkbGeometryType.wkbLineString _
                    Or inLayer.geometryType = wkbGeometryType.wkbLineString25D Then
                ' True requests the thick conversion, so lines feed the density step with the
                ' cells that conversion yields.
                pCells = ETR_PolylinesToCells(inLayer.hLayer, outRaster, inLayer.valueField, True, frmProg)

            Else
                ETR_WriteLogEntry(ETR_Construct(10899), ETR_Construct(11044), False)
                Return False
            End If

            '   Add cells to the raster
            If pCells Is Nothing Then
                ' Nothing and empty lists both end the run here, because the density step would
                ' have no sources.
                Return False
            End If

            If pCells.Length = 0 Then
                Return False
            End If

            ' The density result is returned as is; no statistics are computed here.
            bSuccess = ETR_CellsToDensity(pCells, outRaster, dRadius, dCoef, frmProg)

            Return bSuccess

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), ETR_Construct(11044), False)
            Return False
        End Try


    End Function
#End Region


    ''' <summary>
    ''' Inverse-distance interpolation in two passes over the same source cells. The first pass
    ''' writes into outRaster the sum of z / d^dPower for each reached cell. The second writes into
    ''' a temporary raster the sum of 1 / d^dPower, with each source counted as 1. ETR_RasterDiv
    ''' then receives both, outRaster first. Example with dPower 2: sources 10 at distance 1 and 20
    ''' at distance 2 give sums of 10 + 20/4 = 15 and 1 + 1/4 = 1.25, a ratio of 12.
    ''' </summary>
    Public Function ETR_IDW(ByRef inLayer As clsLayer, ByRef outRaster As clsRaster, _
            ByVal dPower As Double, ByVal iNumPoints As Integer, ByVal dCutoff As Double, _
            ByRef frmProg As frmRun) As Boolean

        Dim bSuccess As Boolean = False
        ' Declared outside Try so the Catch block can close and delete the temporary raster.
        Dim pNumRas As clsRaster = Nothing

        Try

            Dim pCell() As SamplePoint = Nothing

            If inLayer.geometryType = wkbGeometryType.wkbPoint Or _
                    inLayer.geometryType = wkbGeometryType.wkbPoint25D Then
                pCell = ETR_PointsToCells(inLayer.hLayer, outRaster, inLayer.valueField, frmProg)
            ElseIf inLayer.geometryType = wkbGeometryType.wkbLineString Or _
                   inLayer.geometryType = wkbGeometryType.wkbLineString25D Then
                ' Lines use the thin conversion here (bThick False), unlike the density path,
                ' which uses the thick one.
                pCell = ETR_PolylinesToCells(inLayer.hLayer, outRaster, inLayer.valueField, False, frmProg)
            Else
                ETR_WriteLogEntry(ETR_Construct(10899), ETR_Construct(11284), False)
                Return False
            End If

            '   Check cells count as they may be empty
            If pCell Is Nothing Then
                ' No sources means no surface can be interpolated, so the run stops before any
                ' raster is written.
                Return False
            End If

            If pCell.Length = 0 Then
                Return False
            End If

            '   Add value to the distance raster and calculate density per cell.

            If Not frmProg Is Nothing Then
                ' Each pass resets the form to a range of 0 to 10, matching the cycling 1..10
                ' values that ETR_IDWCore reports.
                frmProg.initStep(ETR_Construct(11299), ETR_Construct(7423), 0, 10, 0)
                frmProg.Show()
                Application.DoEvents()
            End If

            ' bDistance False makes reached cells accumulate z weighted by distance, while source
            ' cells keep their own z.
            bSuccess = ETR_IDWCore(pCell, outRaster, dPower, iNumPoints, False, dCutoff, frmProg)
            ' If the value pass fails, the run returns before the temporary raster exists, so
            ' nothing needs deleting.
            If bSuccess = True Then
                bSuccess = outRaster.ComputeStats()
            Else
                Return False
            End If

            '   Retrieve raster directory
            Dim spWorkDir As String = ETR_GetWorkDir()
            '   Define temp rasters for density calculation
            Dim sRasterName As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            ' The temporary path is the work directory, then the string from ETR_Construct(4235),
            ' then a generated name. Every temporary raster path in this module is assembled this
            ' way.
            Dim spRasterLoc As String = spWorkDir & ETR_Construct(4235) & sRasterName
            pNumRas = New clsRaster
            Dim iDataType As DataType = DataType.GDT_Float32
            Dim dNoData As Single = Single.MinValue
            ' pNumRas uses outRaster as its template, with one Float32 band and NoData
            ' Single.MinValue, so fractional weight sums can be stored.
            bSuccess = pNumRas.createFromRaster(spRasterLoc, outRaster, 1, dNoData, iDataType)
            If bSuccess = False Then
                ETR_WriteLogEntry(ETR_Construct(11322) & ETR_GetProcedureName(), ETR_Construct(11284), False)
                Return False
            End If

            '   Add value for the number of cells
            If Not frmProg Is Nothing Then
                frmProg.initStep(ETR_Construct(11369), ETR_Construct(7423), 0, 10, 0)
                frmProg.Show()
                Application.DoEvents()
            End If

            ' bDistance True repeats the same traversal with the same iNumPoints cap and source
            ' list. Each cell's weight sum therefore covers exactly the sources that contributed
            ' to its value sum in the first pass.
            bSuccess = ETR_IDWCore(pCell, pNumRas, dPower, iNumPoints, True, dCutoff, frmProg)
            If bSuccess = False Then
                If Not pNumRas Is Nothing Then
                    ' The temporary raster is closed before its file is deleted.
                    pNumRas.CloseDataset()
                    pNumRas.deleteRaster()
                End If
                Return False
            End If

            '   Divide value to the number of cells
            If Not frmProg Is Nothing Then
                frmProg.initStep(ETR_Construct(11392), ETR_Construct(7423), 0, 10, 0)
                frmProg.Show()
                Application.DoEvents()
            End If

            ' Statistics on the weights raster are computed before the division; the return value
            ' is overwritten by the next call.
            bSuccess = pNumRas.ComputeStats()
            ' The division needs both passes complete, so it cannot move before the second
            ' ETR_IDWCore call.
            bSuccess = ETR_RasterDiv(outRaster, pNumRas, ETR_Construct(11415), frmProg)
            If bSuccess = False Then
                If Not pNumRas Is Nothing Then
                    pNumRas.CloseDataset()
                    pNumRas.deleteRaster()
                End If
                Return False
            End If

            ' The weights raster is needed only for the division and is removed once it has been
            ' used.
            If Not pNumRas Is Nothing Then
                pNumRas.CloseDataset()
                pNumRas.deleteRaster()
            End If

            Return bSuccess

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), _
                         ETR_Construct(11284), False)
            ' The temporary raster is also removed when an exception interrupts the run after it
            ' was created.
            If Not pNumRas Is Nothing Then
                pNumRas.CloseDataset()
                pNumRas.deleteRaster()
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Spreads every source cell's value outward ring by ring over outRaster's grid, then writes
    ''' the accumulated Float32 buffer in one call. With bDistance False, each reached cell adds z /
    ''' d^dPower; with bDistance True, it adds 1 / d^dPower. A cell accepts at most iNumPoints
    ''' contributions, taken from the nearest rings first, and source cells never accumulate. The
    ''' search ends after rMax rings, or once every source has had a ring in which it changed no
    ''' cell.
    ''' </summary>
    Public Function ETR_IDWCore(ByVal cells() As SamplePoint, _
        ByRef outRaster As clsRaster, ByVal dPower As Double, ByVal iNumPoints As Integer, _
        ByVal bDistance As Boolean, ByVal dCutOff As Double, ByRef frmProg As frmRun) As Boolean

        Dim cols As Integer = outRaster.sizeX
        Dim rows As Integer = outRaster.sizeY
        Dim dCoef As Double = outRaster.cellSize
        Dim rMax As Integer

        Dim rasterValue() As Single = New Single(0) {}
        ' Per-cell counter: -1 marks a source cell, and 0 up to iNumPoints counts the
        ' contributions accepted so far.
        Dim iNumOfPnts() As Int16 = New Int16(0) {}
        ' Per-source state: the number of cells changed in the current ring, or -1 once the source
        ' is retired.
        Dim pointValues(cells.Length - 1) As Int16
        Dim indexCount As Integer
        Dim lIndex As Integer
        Dim iIndex As Integer

        '   Initial distance range and its increment
        Dim iStartDist As Integer = 100
        ' Growth step for the offset list: when processing nears the list's end, the list is
        ' extended by this many cells of distance.
        Dim iLongPercent As Integer = 50
        Dim position1 As Integer = 0
        Dim iStep As Integer
        Dim index As Integer
        Dim x As Integer
        Dim y As Integer
        Dim z As Single
        Dim xCell As Integer
        Dim yCell As Integer
        Dim posX As Double
        Dim posY As Double
        Dim dist As Integer
        Dim map As Integer

        Try

            '   Initialize maximum distance to process
            If dCutOff <> 0 Then
                ' The cutoff is converted to whole cells and capped at cols + rows. A cutoff of
                ' 250 with cell size 10 gives 25 rings. A zero cutoff uses cols + rows, for
                ' example 700 for a 400 by 300 grid.
                rMax = CInt(dCutOff / outRaster.cellSize)
                If rMax > cols + rows Then
                    rMax = cols + rows
                End If
            Else
                rMax = cols + rows
            End If

            '   Generate list of points that define circle with radius
            If rMax > iStartDist Then
                ' The offset list is first built to at most 100 cells of distance, or to rMax if
                ' that is smaller, and is extended on demand inside the ring loop.
                map = iStartDist
            Else
                map = rMax
            End If
            Dim distList As List(Of clsDist) = ETR_Distance(map)
            Dim dist1 As Integer = 0
            Dim distance As New List(Of clsDist)
            ' distIndex walks distList in list order, and dist1 is its position; each entry is
            ' consumed once across all rings.
            Dim distIndex As clsDist = distList.Item(dist1)
            Dim numValues As Integer = 0

            '   Redimension raster
            Dim exist As Boolean = ETR_RedimSingle(rasterValue, cols, rows)
            ' Both full-grid buffers must be sized. If either fails, the run logs and returns
            ' before the output is touched.
            If exist Then
                exist = ETR_RedimShort(iNumOfPnts, cols, rows)
            End If

            If exist = False Then
                ETR_WriteLogEntry(ETR_Construct(11079) & ETR_GetProcedureName(), _
                    ETR_Construct(11422), False)
                Return False
            End If

            For iStep = 0 To cells.Length - 1
                x = cells(iStep).x
                y = cells(iStep).y
                z = cells(iStep).z

                ' Row-major index: in a 500-column grid, x 12 and y 3 give 12 + 3 * 500 = 1512.
                position1 = x + (y * cols)
                ' Marking the source makes the acceptance test below reject it, so a source cell
                ' keeps exactly the value set here.
                iNumOfPnts(position1) = -1
                If bDistance = True Then    'binary
                    ' In the weight pass a source counts as weight 1, so dividing the value pass
                    ' by this one returns the source's z unchanged.
                    rasterValue(position1) = 1
                Else
                    rasterValue(position1) = z
                End If
                ' Every source starts the first ring active, with no cells counted.
                pointValues(iStep) = 0
            Next


            '      ************************************************
            '      **** cycle through the distances              **

            For lIndex = 1 To rMax

                ' Cycles the progress value through 1 to 10; ring 23, for example, reports 4.
                iIndex = lIndex Mod 10 + 1

                If Not frmProg Is Nothing Then
                    frmProg.updateProgress("", ETR_Construct(7423), iIndex)
                End If

                '   Process all distances up to the current one
                Do While distIndex.distance <= lIndex
                    '   Add all circle points to the collection
                    distance.Clear()
                    ' Entries are mirrored by symmetry, and each copy keeps the entry's distance.
                    ' An axis entry such as (3,0) gives (±3,0) and (0,±3). A diagonal such as
                    ' (2,2) gives the four (±2,±2). Any other pair, such as (2,1), gives eight
                    ' offsets: (±2,±1) and (±1,±2).
                    If distIndex.i1 = 0 Or distIndex.i2 = 0 Then
                        ' For a pair like (0,3) or (3,0), Math.Max returns 3, the length along the
                        ' axis.
                        dist = Math.Max(distIndex.i1, distIndex.i2)
                        distance.Add(New clsDist(dist, 0, distIndex.distance))
                        distance.Add(New clsDist(-dist, 0, distIndex.distance))
                        distance.Add(New clsDist(0, dist, distIndex.distance))
                        distance.Add(New clsDist(0, -dist, distIndex.distance))
                    ElseIf distIndex.i1 = distIndex.i2 Then
                        distance.Add(New clsDist(distIndex.i1, distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i1, distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(distIndex.i1, -distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i1, -distIndex.i1, distIndex.distance))
                    Else
                        distance.Add(New clsDist(distIndex.i1, distIndex.i2, distIndex.distance))
                        distance.Add(New clsDist(distIndex.i1, -distIndex.i2, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i1, distIndex.i2, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i1, -distIndex.i2, distIndex.distance))
                        distance.Add(New clsDist(distIndex.i2, distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(distIndex.i2, -distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i2, distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i2, -distIndex.i1, distIndex.distance))
                    End If

                    ' Add current distance value and calculate values for each point
                    For iStep = 0 To cells.Length - 1
                        ' Skip points that have no more cells to project
                        If pointValues(iStep) < 0 Then
                            ' Retired sources are skipped for all remaining rings, which keeps
                            ' their work from growing once they stop reaching new cells.
                            Continue For
                        End If

                        x = cells(iStep).x
                        y = cells(iStep).y
                        z = cells(iStep).z

                        indexCount = 0
                        For index = 0 To distance.Count - 1
                            xCell = x + distance.Item(index).i1
                            yCell = y + distance.Item(index).i2
                            posX = distance.Item(index).distance
                            ' Weight divisor: with dPower 2, an offset at distance 1.41 gives
                            ' about 2 (weight 1/2), and one at distance 3 gives 9 (weight 1/9).
                            posY = posX ^ dPower

                            '  Go through every cell
                            '  Check if outside
                            If xCell < 0 Or xCell >= cols Or yCell < 0 Or yCell >= rows Then
                                ' Offsets that fall off the grid are dropped and do not count
                                ' toward the source's ring total.
                                Continue For
                            End If
                            position1 = xCell + (yCell * cols)

                            '   Get Z for cell
                            If iNumOfPnts(position1) < iNumPoints And iNumOfPnts(position1) > -1 Then
                                ' A cell accepts a contribution only while it is not a source and
                                ' has fewer than iNumPoints. With iNumPoints 4, a fifth source
                                ' reaching the cell in a later ring is ignored.
                                iNumOfPnts(position1) = CShort(iNumOfPnts(position1) + 1)
                                If bDistance = True Then
                                    ' The weight pass adds only the weight, so sources with equal
                                    ' distance contribute equally regardless of z.
                                    rasterValue(position1) = rasterValue(position1) + CSng(1 / posY)
                                Else
                                    ' The value pass adds z scaled by the same weight that the
                                    ' weight pass adds, keeping the two sums consistent for the
                                    ' later division.
                                    rasterValue(position1) = rasterValue(position1) + CSng(z / posY)
                                End If
                                indexCount = indexCount + 1
                            End If


                        Next index

                        ' The ring total for this source grows only by the cells it actually
                        ' changed.
                        pointValues(iStep) = pointValues(iStep) + CShort(indexCount)
                    Next

                    ' Moves to the next offset entry before checking whether the list must be
                    ' extended.
                    dist1 = dist1 + 1

                    '***** extend the distance list when its end is reached
                    If distList.Item(dist1).distance >= CSng(map) Then
                        ' Extends the offset list by iLongPercent beyond map before it runs out.
                        ' map then tracks the new limit, for example from 100 to 150.
                        exist = ETR_DistanceAdd(distList, map, iLongPercent)
                        If exist = False Then
                            ETR_WriteLogEntry(ETR_Construct(11079) & ETR_GetProcedureName(), _
                                ETR_Construct(11422), False)
                            Return False
                        End If
                        map = map + iLongPercent
                    End If
                    ' The next entry is read after any extension, so it may come from the part
                    ' just added.
                    distIndex = distList.Item(dist1)
                Loop

                For iStep = 0 To cells.Length - 1
                    ' After each ring, sources that changed cells are reset to 0 for the next
                    ' ring. Sources that changed none are retired with -1 and counted in
                    ' numValues.
                    If pointValues(iStep) > 0 Then
                        pointValues(iStep) = 0
                    ElseIf pointValues(iStep) = 0 Then
                        pointValues(iStep) = -1
                        numValues = numValues + 1
                    End If
                Next

                '      * check to see if anything is left to project
                If numValues = cells.Length Then
                    ' Once every source is retired, further rings cannot change either buffer, so
                    ' the loop ends before rMax.
                    Exit For
                End If
            Next lIndex

            ' The whole grid is written in one call; the return value of this write is the
            ' function's result.
            exist = outRaster.WriteFloatBlock(rasterValue)
            ' Drops the large buffers and clears the offset list before returning.
            rasterValue = Nothing
            iNumOfPnts = Nothing
            distList.Clear()
            Return exist

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), _
                          ETR_Construct(11422), False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Allocates each reached cell of outRaster to the point with the smallest weighted distance,
    ''' writing that point's value-field value. Weights come from sWeightField. Only point layers
    ''' are accepted. After a successful allocation, statistics are computed and outRaster's dataset
    ''' is disposed, so callers must not use that dataset afterwards.
    ''' </summary>
    Public Function ETR_WeightedVoronoi(ByRef inLayer As clsLayer, ByRef outRaster As clsRaster, _
            ByVal sWeightField As String, ByVal dCutoff As Double, _
            ByRef frmProg As frmRun) As Boolean

        Dim bSuccess As Boolean = False

        Try


            Dim pCells() As clsXYZt = Nothing
            If inLayer.geometryType = wkbGeometryType.wkbPoint Or _
                    inLayer.geometryType = wkbGeometryType.wkbPoint25D Then

                ' Each point becomes a clsXYZt carrying its cell position, its value and the value
                ' of sWeightField.
                pCells = ETR_PointsToCellsW(inLayer.hLayer, outRaster, inLayer.valueField, sWeightField)
            Else
                ETR_WriteLogEntry(ETR_Construct(10899), ETR_Construct(11445), False)
                Return False
            End If

            '   Check cells count as they may be empty
            If pCells Is Nothing Then
                ' No weighted cells means nothing to allocate, so the run stops before outRaster
                ' is written.
                Return False
            End If

            If pCells.Length = 0 Then
                Return False
            End If

            '   Add value to the distance raster and calculate density per cell.
            bSuccess = ETR_WVoronoi(pCells, outRaster, dCutoff, frmProg)
            ' Statistics and disposal happen only on success; a failed allocation leaves the
            ' dataset open.
            If bSuccess = True Then
                bSuccess = outRaster.ComputeStats()
                ' The dataset is disposed after its statistics are written, ending this raster's
                ' use within this call.
                outRaster.dataset.Dispose()
            End If

            Return bSuccess

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), _
                         ETR_Construct(11445), False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Weighted nearest-source allocation using the same ring scheme as ETR_IDWCore. Each usable
    ''' source offers its z to cells at offset distance d at a cost of d times its weight, and each
    ''' cell keeps the z of the lowest cost offered. Example: a cell 3 cells from a source of weight
    ''' 2 (cost 6) and 4 cells from one of weight 1 (cost 4) takes the second source's value. The
    ''' search ends after rMax rings or after a ring that changes no cell.
    ''' </summary>
    Public Function ETR_WVoronoi(ByRef cells() As clsXYZt, _
        ByRef allocRaster As clsRaster, ByVal dRadius As Double, _
        ByRef frmProg As frmRun) As Boolean

        Dim bSuccess As Boolean = False
        Dim position1 As Integer = 0

        '***** Some definitions
        Dim numRows As Integer
        Dim numCols As Integer
        Dim rMax As Integer
        Dim cellSize As Double

        Dim projectCell As Integer
        Dim fNoData As Single

        '   Initial distance range and its increment
        Dim iStartDist As Integer = 100
        Dim iLongPercent As Integer = 50
        Dim iStep As Integer
        Dim lIndex As Integer
        Dim iIndex As Integer
        Dim index As Integer

        Dim x As Integer
        Dim y As Integer
        Dim z As Single
        Dim xCell As Integer
        Dim yCell As Integer
        Dim posY As Double
        Dim vWeight As Single
        Dim dist As Integer
        Dim map As Integer

        Try

            If Not frmProg Is Nothing Then
                ' The progress range is 0 to 10, and each ring reports a value cycling through 1
                ' to 10.
                frmProg.initStep(ETR_Construct(7423), "", 0, 10, 1)
                frmProg.Show()
                Application.DoEvents()
            End If

            '***** Define totalCells and maxDist
            numCols = allocRaster.sizeX
            numRows = allocRaster.sizeY
            cellSize = allocRaster.cellSize

            Dim rasterDistance() As Single = New Single(0) {}
            Dim rasterValue() As Single = New Single(0) {}

            If dRadius <> 0 Then
                ' The radius is turned into whole cells and capped at numCols + numRows, as in
                ' ETR_IDWCore; zero means no radius limit beyond that cap.
                rMax = CInt(dRadius / allocRaster.cellSize)
                If rMax > numCols + numRows Then
                    rMax = numCols + numRows
                End If
            Else
                rMax = numCols + numRows
            End If

            '   Generate list of points that define circle with radius
            If rMax > iStartDist Then
                ' The offset list starts at 100 cells of distance, or at rMax if that is smaller,
                ' and grows on demand.
                map = iStartDist
            Else
                map = rMax
            End If
            Dim distList As List(Of clsDist) = ETR_Distance(map)
            Dim dist1 As Integer = 0
            Dim distance As New List(Of clsDist)
            Dim NoData As Integer = 0
            ' distIndex walks distList in order, starting from its first entry.
            Dim distIndex As clsDist = distList.Item(dist1)

            '   Initialize NoData for the raster 
            fNoData = CSng(allocRaster.bandList(0).noDataValue)

            '   Redimension raster
            bSuccess = ETR_RedimSingle(rasterDistance, numCols, numRows)
            If bSuccess = True Then
                bSuccess = ETR_RedimSingle(rasterValue, numCols, numRows)
            End If
            ' Both full-grid buffers are required. Failure is logged and returns before the output
            ' is touched.
            If bSuccess = False Then
                ETR_WriteLogEntry(ETR_Construct(11079) & ETR_GetProcedureName(), _
                    ETR_Construct(11249), False)
                Return False
            End If

            ' rasterDistance uses 0 for an unassigned cell and -1 for a source, so it is cleared
            ' before the sources are marked.
            For iStep = 0 To rasterDistance.Length - 1
                rasterDistance(iStep) = 0
            Next


            For iStep = 0 To cells.Length - 1
                '      ***** Define position (cell ID) by x + (y * numCols)
                x = cells(iStep).x
                y = cells(iStep).y
                z = cells(iStep).z
                position1 = x + (y * numCols)
                ' -1 keeps sources fixed: every positive cost is larger, so a source's own value
                ' is never replaced by another source.
                rasterDistance(position1) = -1
                ' The value buffer starts with each source's z at its own cell; other cells get
                ' values only when reached.
                rasterValue(position1) = z
            Next iStep


            '      ************************************************
            '      **** cycle through the distances              **

            For lIndex = 1 To rMax

                ' Cycles progress through 1 to 10, the same as in ETR_IDWCore.
                iIndex = lIndex Mod 10 + 1

                If Not frmProg Is Nothing Then
                    frmProg.updateProgress("", ETR_Construct(7423), iIndex)
                End If

                ' Counts cell changes in this ring; a ring with none ends the search.
                projectCell = 0

                '   Process all distances up to the current one
                Do While distIndex.distance <= lIndex
                    '   Add all circle points to the collection
                    distance.Clear()
                    ' Offsets are mirrored with the same four- or eight-way symmetry used in
                    ' ETR_IDWCore.
                    If distIndex.i1 = 0 Or distIndex.i2 = 0 Then
                        dist = Math.Max(distIndex.i1, distIndex.i2)
                        distance.Add(New clsDist(dist, 0, distIndex.distance))
                        distance.Add(New clsDist(-dist, 0, distIndex.distance))
                        distance.Add(New clsDist(0, dist, distIndex.distance))
                        distance.Add(New clsDist(0, -dist, distIndex.distance))
                    ElseIf distIndex.i1 = distIndex.i2 Then
                        distance.Add(New clsDist(distIndex.i1, distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i1, distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(distIndex.i1, -distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i1, -distIndex.i1, distIndex.distance))
                    Else
                        distance.Add(New clsDist(distIndex.i1, distIndex.i2, distIndex.distance))
                        distance.Add(New clsDist(distIndex.i1, -distIndex.i2, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i1, distIndex.i2, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i1, -distIndex.i2, distIndex.distance))
                        distance.Add(New clsDist(distIndex.i2, distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(distIndex.i2, -distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i2, distIndex.i1, distIndex.distance))
                        distance.Add(New clsDist(-distIndex.i2, -distIndex.i1, distIndex.distance))
                    End If

                    ' Add current distance value and calculate values for each point
                    For iStep = 0 To cells.Length - 1
                        x = cells(iStep).x
                        y = cells(iStep).y
                        z = cells(iStep).z

                        '   Process only cells with a positive weight that is assigned
                        If cells(iStep).t > 0 And Not cells(iStep).t = Single.MaxValue Then

                            '   set weighted distance value (for an original point) 
                            vWeight = cells(iStep).t

                            ' Only sources whose t is greater than 0 and not Single.MaxValue reach
                            ' this loop. Others keep their own cell but never spread. The cost of
                            ' each offset is its distance times t.
                            For index = 0 To distance.Count - 1
                                xCell = x + distance.Item(index).i1
                                yCell = y + distance.Item(index).i2
                                posY = distance.Item(index).distance * vWeight

                                '  Go through every cell
                                '  Check if outside
                                If xCell < 0 Or xCell >= numCols Or yCell < 0 Or yCell >= numRows Then
                                    ' Offsets off the grid are skipped without counting as a
                                    ' change.
                                    Continue For
                                End If
                                position1 = xCell + (yCell * numCols)

                                '   Get Z for cell
                                If rasterDistance(position1) = 0 Then
                                    ' A cell still at 0 takes the first offer it receives,
                                    ' whatever its cost.
                                    rasterDistance(position1) = CSng(posY)
                                    rasterValue(position1) = z
                                    projectCell = projectCell + 1
                                ElseIf posY < rasterDistance(position1) Then
                                    ' A strictly lower cost replaces the earlier winner. On equal
                                    ' cost the earlier source keeps the cell, so source order
                                    ' breaks ties.
                                    rasterDistance(position1) = CSng(posY)
                                    rasterValue(position1) = z
                                    projectCell = projectCell + 1
                                End If
                            Next
                        End If
                    Next

                    dist1 = dist1 + 1

                    '***** extend the distance list when its end is reached
                    If distList.Item(dist1).distance >= CSng(map) Then
                        ' Extends the offset list by iLongPercent once the next entry reaches map,
                        ' then raises map by the same amount.
                        bSuccess = ETR_DistanceAdd(distList, map, iLongPercent)
                        If bSuccess = False Then
                            ETR_WriteLogEntry(ETR_Construct(11079) & ETR_GetProcedureName(), _
                                ETR_Construct(11422), False)
                            Return False
                        End If
                        map = map + iLongPercent
                    End If
                    ' Reads the next entry after any extension of the list.
                    distIndex = distList.Item(dist1)
                Loop

                '      * check to see if anything was projected
                If projectCell = 0 Then Exit For

            Next lIndex

            ' Only the value buffer is written; the cost buffer is dropped when the function
            ' returns.
            bSuccess = allocRaster.WriteFloatBlock(rasterValue)

            Return bSuccess

        Catch ex As Exception
            ' Exceptions are logged with the procedure name and end the allocation with False.
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), _
                ETR_Construct(11484), False)
            Return False
        End Try
    End Function
#Region "Clip raster by a polygon layer"
    ''' <summary>
    ''' Rasterizes the polygon layer into a temporary mask on outRaster's grid. Then, for each band
    ''' of inRaster, it copies the aligned window into outRaster in blocks. Cells with a nonzero
    ''' mask take the input value; cells with a zero mask get outRaster's NoData for that band. When
    ''' ETR_UseInputLayerNoData returns True, masked input cells equal to fAOIValue are written as
    ''' fBlankValue instead. The mask raster is closed and deleted in Finally on every exit once it
    ''' exists.
    ''' </summary>
    Public Function ETR_EraseRasterPg(ByRef inLayer As clsLayer, ByRef inRaster As clsRaster, _
        ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean

        Dim iI As Integer
        Dim bSuccess As Boolean
        '*** Create new raster
        Dim inBuf(0) As Single
        Dim iPercent As Integer
        '   Mask raster
        Dim maskBuf(0) As Single
        Dim outBuf() As Single
        Dim iStep As Integer = 1
        Dim iProgCounter As Integer = 0

        '***** Define variables used in views
        Dim outRaster1 As clsRaster = Nothing
        Dim pMaskTemp As String
        Dim pMaskTempName As String
        Dim pPolyRange As List(Of clsPolyRange)
        Dim iColumn As Integer
        Dim cellsizeX As Double
        Dim iTotalRows As Integer
        Dim iXBegin As Integer
        Dim iTotalCols As Integer

        Dim fAOIValue As Single      ' Area-of-Interest (AOI) Value
        Dim fBlankValue As Single    ' Blank Cell Value (non of the existing values)

        Dim iYBegin As Integer
        Dim iRowSteps As Integer
        Dim bUseInLayer As Boolean
        Dim iBandIndex As Integer
        Dim dInNoData As Double
        Dim dOutNoData As Double
        Dim iNumSteps As Long
        Dim iInYBegin As Integer
        Dim iOutYBegin As Integer
        Dim iLineCount As Integer
        Dim iVertical As Integer
        Dim iIndex As Integer

        Try
            '***** open the input raster for this project
            '***** setup to read input cell block
            '***** setup output raster and prepare output buffer

            pMaskTemp = ETR_GetWorkDir()
            pMaskTempName = ETR_GetTempRasterName(ETR_Construct(4208), "")
            ' The mask path follows the same work-directory naming pattern as the other temporary
            ' rasters.
            pMaskTemp = pMaskTemp & ETR_Construct(4235) & pMaskTempName

            '*** Create mask raster
            outRaster1 = New clsRaster

            ' Block reads below use the same row offsets for the mask and for outRaster, so the
            ' mask must be created on outRaster's grid.
            bSuccess = outRaster1.createFromRasterMask(pMaskTemp, outRaster)
            If inLayer.geometryType = wkbGeometryType.wkbPolygon Or _
                    inLayer.geometryType = wkbGeometryType.wkbPolygon25D Then
                ' Ranges are computed on outRaster's grid with no value field, because only
                ' coverage matters for the mask.
                pPolyRange = ETR_PolygonsToRanges(inLayer.hLayer, outRaster, String.Empty, frmProg)

                If pPolyRange.Count <> 0 Then
                    bSuccess = outRaster1.RasterizePolyRangesValue(pPolyRange, True, frmProg)
                Else
                    ' No polygon ranges means nothing to keep. The function logs and fails, and
                    ' Finally still removes the mask.
                    ETR_WriteLogEntry(ETR_Construct(11603), _
                        ETR_Construct(11654), False)
                    Return False
                End If

                ETR_GetProgressSteps(100, iI, iStep)
                If bSuccess = True Then
                    iTotalCols = outRaster.sizeX
                    iTotalRows = outRaster.sizeY
                    cellsizeX = outRaster.cellSize

                    '***** Define dimensions and progress frequency
                    iColumn = 4 * 1024 * 1024 \ iTotalCols   ' # of cells is equal to 2^22
                    ' Rows per block come from a budget of 4 * 1024 * 1024 cells. With 3000
                    ' columns, a block holds 1398 rows; 5000 rows give iRowSteps 3, that is, four
                    ' passes starting at rows 0, 1398, 2796 and 4194, the last holding 806 rows.
                    iRowSteps = iTotalRows \ iColumn

                    '   Find the difference between the upper left corners of the two extents
                    '   in number of cells
                    iXBegin = CInt(Math.Floor((outRaster.xMin - inRaster.xMin) / cellsizeX))
                    ' The window offset into inRaster is counted in cells between the upper-left
                    ' corners, using the X cell size on both axes. An xMin of 1050 against 1000
                    ' with size 10 gives column 5; a yMax of 1970 against 2000 gives row 3.
                    iYBegin = CInt(Math.Floor((inRaster.yMax - outRaster.yMax) / cellsizeX))

                    ' Both start at 0 and are handed to ETR_UseInputLayerNoData for each band.
                    fAOIValue = 0.0
                    fBlankValue = 0.0

                    For iBandIndex = 0 To inRaster.numBands - 1
                        ' Progress restarts for each band.
                        iProgCounter = 0
                        If Not frmProg Is Nothing Then
                            frmProg.initStep(ETR_Construct(7423), ETR_Construct(7188), 0, iI, iStep)
                        End If

                        dInNoData = inRaster.bandList(iBandIndex).noDataValue
                        dOutNoData = outRaster.bandList(iBandIndex).noDataValue
                        ' Evaluate input and output layers No Data value
                        ' Allowing assignment first existed value from the input layer
                        bUseInLayer = ETR_UseInputLayerNoData(inRaster, outRaster, iBandIndex, fAOIValue, fBlankValue)
                        iNumSteps = 0

                        For iVertical = 0 To iRowSteps
                            '*** Show progress
                            If Not frmProg Is Nothing Then
                                ' A single pass shows a fixed 50 percent, because iRowSteps 0
                                ' leaves nothing to divide by.
                                If iRowSteps = 0 Then
                                    iPercent = 50
                                Else
                                    iPercent = CInt(iNumSteps * 100 \ iRowSteps)
                                End If
                                If iPercent - iProgCounter >= iStep Then
                                    iProgCounter = iPercent \ iStep * iStep
                                    frmProg.updateProgress("", iProgCounter.ToString & ETR_Construct(7400), iProgCounter)
                                End If
                            End If

                            '   Defining vertical indexes
                            iOutYBegin = iVertical * iColumn
                            ' Input rows are shifted by the window offset; output and mask rows
                            ' start at the same index.
                            iInYBegin = iYBegin + iOutYBegin
                            iLineCount = iColumn
                            ' The last block is trimmed to the rows that remain.
                            If iOutYBegin + iLineCount > iTotalRows Then
                                iLineCount = iTotalRows - iOutYBegin
                            End If

                            '*** Redimension raster
                            ReDim inBuf(iTotalCols * iLineCount)
                            ' ReDim takes an upper bound, so each buffer holds one element more
                            ' than the block's cell count.
                            ReDim outBuf(iTotalCols * iLineCount)
                            ReDim maskBuf(iTotalCols * iLineCount)

                            '   Populate cell block buffer
                            bSuccess = inRaster.readBlock(iXBegin, iInYBegin, iTotalCols, iLineCount, iBandIndex, inBuf)
                            bSuccess = outRaster.readBlock(0, iOutYBegin, iTotalCols, iLineCount, iBandIndex, outBuf)
                            ' The mask read has no band argument, so the same mask applies to
                            ' every band.
                            bSuccess = outRaster1.readBlock(0, iOutYBegin, iTotalCols, iLineCount, maskBuf)

                            For iIndex = 0 To inBuf.Length - 1
                                If bUseInLayer = True Then
                                    ' Inside the polygons the input is kept, except that an exact
                                    ' fAOIValue is replaced by fBlankValue.
                                    If maskBuf(iIndex) <> 0 Then
                                        If inBuf(iIndex) = fAOIValue Then
                                            outBuf(iIndex) = fBlankValue
                                        Else
                                            outBuf(iIndex) = inBuf(iIndex)
                                        End If
                                    Else
                                        ' Cells outside the polygons get outRaster's NoData for
                                        ' this band.
                                        outBuf(iIndex) = CSng(dOutNoData)
                                    End If
                                Else
                                    ' Without the input-layer substitution, the mask alone
                                    ' decides: 0 gives NoData, and any other value copies the
                                    ' input.
                                    Select Case maskBuf(iIndex)
                                        Case 0
                                            outBuf(iIndex) = CSng(dOutNoData)
                                        Case Else
                                            outBuf(iIndex) = inBuf(iIndex)
                                    End Select
                                End If
                            Next iIndex

                            '   Saving the output
                            bSuccess = outRaster.writeBlock(0, iOutYBegin, iTotalCols, iLineCount, iBandIndex, outBuf)
                            ' Counts finished blocks for the progress percentage.
                            iNumSteps = iNumSteps + 1


                        Next iVertical

                    Next iBandIndex
                End If
            Else
                ' Non-polygon layers are rejected after the mask raster was created; Finally still
                ' deletes it.
                ETR_WriteLogEntry(ETR_Construct(11687), _
                    ETR_Construct(11654), False)
                Return False
            End If

            ' Individual block read and write results do not affect the result once the loops
            ' complete.
            Return True
        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), _
                ETR_Construct(11728), False)
            Return False
        Finally
            ' The mask is closed before its file is deleted.
            If Not outRaster1 Is Nothing Then
                outRaster1.CloseDataset()
                outRaster1.deleteRaster()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Uses the same mask and block scheme as ETR_EraseRasterPg with the opposite selection. Cells
    ''' under a nonzero mask become outRaster's NoData. Cells outside the polygons take the input
    ''' value, or fBlankValue where ETR_UseInputLayerNoData returned True and the input equals
    ''' fAOIValue. The mask raster is finished with ComputeStatsAndClose just before the successful
    ''' return.
    ''' </summary>
    Public Function ETR_ClipRasterPg(ByRef inLayer As clsLayer, ByRef inRaster As clsRaster, _
    ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean

        Dim iI As Integer
        Dim bSuccess As Boolean
        '*** Create new raster
        Dim inBuf(0) As Single
        Dim iPercent As Integer
        '   Mask raster
        Dim maskBuf(0) As Single
        Dim outBuf() As Single
        Dim iStep As Integer = 1
        Dim iProgCounter As Integer = 0

        '***** Define variables used in views
        Dim outRaster1 As clsRaster
        Dim pMaskTemp As String
        Dim pMaskTempName As String
        Dim pPolyRange As List(Of clsPolyRange)
        Dim iColumn As Integer
        Dim cellsizeX As Double
        Dim iTotalRows As Integer
        Dim iXBegin As Integer
        Dim iTotalCols As Integer

        Dim fAOIValue As Single      ' Area-of-Interest (AOI) Value
        Dim fBlankValue As Single    ' Blank Cell Value (non of the existing values)

        Dim iYBegin As Integer
        Dim iRowSteps As Integer
        Dim bUseInLayer As Boolean
        Dim iBandIndex As Integer
        Dim dInNoData As Double
        Dim dOutNoData As Double
        Dim iNumSteps As Long
        Dim iInYBegin As Integer
        Dim iOutYBegin As Integer
        Dim iLineCount As Integer
        Dim iVertical As Integer
        Dim iIndex As Integer

        Try

            '***** open the input raster for this project
            '***** setup to read input cell block
            '***** setup output raster and prepare output buffer

            pMaskTemp = ETR_GetWorkDir()
            pMaskTempName = ETR_GetTempRasterName(ETR_Construct(4208), "")
            pMaskTemp = pMaskTemp & ETR_Construct(4235) & pMaskTempName

            '*** Create mask raster
            outRaster1 = New clsRaster

            ' The mask shares outRaster's row offsets in the block reads below, so it is created
            ' from outRaster.
            bSuccess = outRaster1.createFromRasterMask(pMaskTemp, outRaster)
            If inLayer.geometryType = wkbGeometryType.wkbPolygon Or _
                    inLayer.geometryType = wkbGeometryType.wkbPolygon25D Then
                pPolyRange = ETR_PolygonsToRanges(inLayer.hLayer, outRaster, String.Empty, frmProg)

                If pPolyRange.Count <> 0 Then
                    ' Polygons are written into the mask with the same call and flag as in
                    ' ETR_EraseRasterPg.
                    bSuccess = outRaster1.RasterizePolyRangesValue(pPolyRange, True, frmProg)
                Else
                    ETR_WriteLogEntry(ETR_Construct(11603), _
                        ETR_Construct(11654), False)
                    Return False
                End If

                ETR_GetProgressSteps(100, iI, iStep)
                If bSuccess = True Then
                    iTotalCols = outRaster.sizeX
                    iTotalRows = outRaster.sizeY
                    cellsizeX = outRaster.cellSize

                    '***** Define dimensions and progress frequency
                    iColumn = 4 * 1024 * 1024 \ iTotalCols   ' # of cells is equal to 2^22
                    ' Same block sizing as in ETR_EraseRasterPg: up to 4 * 1024 * 1024 cells per
                    ' block, plus one trimmed pass for the remaining rows.
                    iRowSteps = iTotalRows \ iColumn

                    '   Find the difference between the upper left corners of the two extents
                    '   in number of cells
                    iXBegin = CInt(Math.Floor((outRaster.xMin - inRaster.xMin) / cellsizeX))
                    ' Whole-cell offsets of outRaster's upper-left corner inside inRaster,
                    ' measured with the X cell size on both axes.
                    iYBegin = CInt(Math.Floor((inRaster.yMax - outRaster.yMax) / cellsizeX))

                    fAOIValue = 0.0
                    fBlankValue = 0.0

                    For iBandIndex = 0 To inRaster.numBands - 1
                        If Not frmProg Is Nothing Then
                            ' Here the form is also shown and DoEvents pumped at the start of each
                            ' band.
                            iProgCounter = 0
                            frmProg.initStep(ETR_Construct(7423), ETR_Construct(7188), 0, iI, iStep)
                            frmProg.Show()
                            Application.DoEvents()
                        End If

                        dInNoData = inRaster.bandList(iBandIndex).noDataValue
                        dOutNoData = outRaster.bandList(iBandIndex).noDataValue
                        ' Chooses, per band, whether an input equal to fAOIValue becomes
                        ' fBlankValue outside the polygons.
                        bUseInLayer = ETR_UseInputLayerNoData(inRaster, outRaster, iBandIndex, fAOIValue, fBlankValue)
                        iNumSteps = 0

                        For iVertical = 0 To iRowSteps
                            '*** Show progress
                            If Not frmProg Is Nothing Then
                                If iRowSteps = 0 Then
                                    ' A single pass shows a fixed 50 percent.
                                    iPercent = 50
                                Else
                                    iPercent = CInt(iNumSteps * 100 \ iRowSteps)
                                End If
                                If iPercent - iProgCounter >= iStep Then
                                    iProgCounter = iPercent \ iStep * iStep
                                    frmProg.updateProgress("", iProgCounter.ToString & ETR_Construct(7400), iProgCounter)
                                End If
                            End If

                            '   Defining vertical indexes
                            iOutYBegin = iVertical * iColumn
                            iInYBegin = iYBegin + iOutYBegin
                            iLineCount = iColumn
                            If iOutYBegin + iLineCount > iTotalRows Then
                                ' Trims the last block to the rows that remain.
                                iLineCount = iTotalRows - iOutYBegin
                            End If

                            '*** Redimension raster
                            ReDim inBuf(iTotalCols * iLineCount)
                            ' Buffers are resized for every block, so the final shorter block gets
                            ' smaller arrays.
                            ReDim outBuf(iTotalCols * iLineCount)
                            ReDim maskBuf(iTotalCols * iLineCount)

                            '   Populate cell block buffer
                            bSuccess = inRaster.readBlock(iXBegin, iInYBegin, iTotalCols, iLineCount, iBandIndex, inBuf)
                            bSuccess = outRaster.readBlock(0, iOutYBegin, iTotalCols, iLineCount, iBandIndex, outBuf)
                            ' A single mask covers every band.
                            bSuccess = outRaster1.readBlock(0, iOutYBegin, iTotalCols, iLineCount, maskBuf)

                            For iIndex = 0 To inBuf.Length - 1
                                If bUseInLayer = True Then
                                    ' Cells under the polygons are blanked to NoData; the
                                    ' substitution applies only outside them.
                                    If maskBuf(iIndex) <> 0 Then
                                        outBuf(iIndex) = CSng(dOutNoData)
                                    ElseIf inBuf(iIndex) = fAOIValue Then
                                        outBuf(iIndex) = fBlankValue
                                    Else
                                        outBuf(iIndex) = inBuf(iIndex)
                                    End If
                                Else
                                    ' Without the substitution, only the mask decides between
                                    ' NoData and the input value.
                                    If maskBuf(iIndex) <> 0 Then
                                        outBuf(iIndex) = CSng(dOutNoData)
                                    Else
                                        outBuf(iIndex) = inBuf(iIndex)
                                    End If
                                End If
                            Next iIndex

                            '   Saving the output
                            bSuccess = outRaster.writeBlock(0, iOutYBegin, iTotalCols, iLineCount, iBandIndex, outBuf)
                            ' Counts finished blocks for the progress percentage.
                            iNumSteps = iNumSteps + 1

                        Next iVertical

                    Next iBandIndex
                End If
            Else
                ETR_WriteLogEntry(ETR_Construct(11687), _
                    ETR_Construct(11654), False)
                Return False
            End If

            ' Reached only on success; an early return or exception leaves the mask raster as it
            ' was.
            outRaster1.ComputeStatsAndClose()
            Return True

        Catch ex As Exception
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), _
                ETR_Construct(11654), False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies the window of inRaster that lines up with outRaster's extent into outRaster, band by
    ''' band, in blocks of up to 4 * 1024 * 1024 cells, with no resampling. Offsets are whole cells:
    ''' the floor of the extent difference divided by outRaster's cell size. Band i of inRaster goes
    ''' to band i of outRaster, so outRaster needs at least as many bands as inRaster.
    ''' </summary>
    Public Function ETR_ClipRaster(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim bSuccess As Boolean
        Dim iI As Integer
        '   input buffer
        Dim inBuf(0) As Single
        Dim iPercent As Integer
        Dim iStep As Integer = 1
        Dim iProgCounter As Integer = 0

        '   Raster output
        Dim iColumn As Integer
        Dim cellsizeX As Double
        Dim iTotalRows As Integer
        Dim iXBegin As Integer
        Dim iTotalCols As Integer
        Dim iYBegin As Integer
        Dim iYSteps As Integer
        Dim iBandIndex As Integer
        Dim pBand As clsBand
        Dim pOutBand As Band
        Dim iNumSteps As Long
        Dim iVertical As Integer

        Try

            ' Progress is set up once for the whole copy; the counter is not reset between bands.
            If Not frmProg Is Nothing Then
                ETR_GetProgressSteps(100, iI, iStep)
                frmProg.initStep(ETR_Construct(7423), ETR_Construct(7188), 0, iI, iStep)
                frmProg.Show()
                Application.DoEvents()
            End If

            iTotalCols = outRaster.sizeX
            iTotalRows = outRaster.sizeY
            cellsizeX = outRaster.cellSize

            '***** Define dimensions and progress frequency
            iColumn = 1024 * 1024 * 4 \ iTotalCols
            ' With 2048 columns, a block holds 2048 rows; 5000 rows give iYSteps 2, with passes at
            ' rows 0, 2048 and 4096, the last holding 904 rows.
            iYSteps = iTotalRows \ iColumn

            iXBegin = CInt(Math.Floor((outRaster.xMin - inRaster.xMin) / cellsizeX))
            ' Row offset from the top edges, using the X cell size, as in the polygon clip
            ' functions.
            iYBegin = CInt(Math.Floor((inRaster.yMax - outRaster.yMax) / cellsizeX))

            '   Working on different bands
            For iBandIndex = 0 To inRaster.numBands - 1
                pBand = inRaster.bandList(iBandIndex)
                pOutBand = outRaster.bandList(iBandIndex).band

                ' Block counter for this band's progress percentage.
                iNumSteps = 0

                For iVertical = 0 To iYSteps

                    If Not frmProg Is Nothing Then
                        ' A single pass shows a fixed 50 percent.
                        If iYSteps = 0 Then
                            iPercent = 50
                        Else
                            iPercent = CInt(iNumSteps * 100 \ iYSteps)
                        End If
                        If iPercent - iProgCounter >= iStep Then
                            iProgCounter = iPercent \ iStep * iStep
                            frmProg.updateProgress("", iProgCounter.ToString & ETR_Construct(7400), iProgCounter)
                        End If
                    End If

                    '***** Define number of rows to be read and get cell block
                    '***** Save cell block to output raster

                    '   Defining vertical indexes
                    Dim iOutYBegin As Integer = iVertical * iColumn
                    ' Only the input row is shifted; the output is written from row 0 of
                    ' outRaster.
                    Dim iInYBegin As Integer = iYBegin + iOutYBegin
                    Dim iLineCount As Integer = iColumn

                    ' The last block is trimmed to the rows that remain.
                    If iOutYBegin + iLineCount > iTotalRows Then
                        iLineCount = iTotalRows - iOutYBegin
                    End If

                    ReDim inBuf(iTotalCols * iLineCount)

                    '   Defining cell block
                    bSuccess = inRaster.readBlock(iXBegin, iInYBegin, iTotalCols, iLineCount, iBandIndex, inBuf)
                    ' A failed read leaves the row loop for this band only; the band loop moves on
                    ' to the next band.
                    If bSuccess = False Then
                        Exit For
                    End If

                    ' The buffer read from inRaster is written unchanged; no NoData or mask
                    ' handling happens here.
                    bSuccess = outRaster.writeBlock(0, iOutYBegin, iTotalCols, iLineCount, iBandIndex, inBuf)
                    ' A failed write also ends only this band's rows.
                    If bSuccess = False Then
                        Exit For
                    End If

                    iNumSteps = iNumSteps + 1

                Next iVertical

            Next iBandIndex

            ' The result is the status of the last read or write performed.
            Return bSuccess

        Catch ex As Exception
            ' Exceptions are logged with the procedure name and reported as False.
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), ETR_Construct(11763), False)
            Return False
        End Try
    End Function
#End Region

#Region "ETR_ContoursToRaster"
    ''' <summary>
    ''' Builds a surface from contour lines in eleven stages, each announced through frmProg.initOne
    ''' with its stage number. The lines are first rasterized into outRaster. Later stages create
    ''' temporary rasters in the work directory, most with outRaster as the template, and pass them
    ''' between the ETR_ helpers in a fixed order. The last stage passes pBorder and outRaster to
    ''' ETR_RasterSmooth with 5. Every temporary raster is declared before Try and closed and
    ''' deleted in Finally, so early returns and exceptions clean up whatever was already created.
    ''' </summary>
    Public Function ETR_ContoursToRaster(ByRef inLayer As clsLayer, ByRef outRaster As clsRaster, _
            ByVal bThick As Boolean, ByRef frmProg As frmRun) As Boolean
        Dim bSuccess As Boolean
        ' One element at first; the line conversion replaces it.
        Dim pLineCells(0) As SamplePoint
        Dim pCellVL As clsRaster = Nothing
        Dim pCellCL As clsRaster = Nothing
        Dim pCostRast As clsRaster = Nothing
        Dim pAccumRast As clsRaster = Nothing
        Dim pEucDir As clsRaster = Nothing
        Dim pCostLayer As clsRaster = Nothing
        Dim pSlope As clsRaster = Nothing
        Dim pCostGrid As clsRaster = Nothing
        Dim pDirGrid As clsRaster = Nothing
        Dim pEucAlloc As clsRaster = Nothing
        Dim pBorder As clsRaster = Nothing
        Try

            If Not frmProg Is Nothing Then
                ' Stage 1 of 11: rasterizing the contours.
                frmProg.initOne(ETR_Construct(11792), ETR_Construct(7423), 0, 11, 1, 1)
            End If

            '***** Test for input layer type (if not line, exit)
            If inLayer.geometryType = wkbGeometryType.wkbLineString Or _
                           inLayer.geometryType = wkbGeometryType.wkbLineString25D Then
                ' Contour lines use the thick conversion, and their value field supplies the cell
                ' values.
                pLineCells = ETR_PolylinesToCells(inLayer.hLayer, outRaster, inLayer.valueField, True, frmProg)
                ' Nothing and empty results are both logged the same way and stop the build before
                ' anything is written.
                If pLineCells Is Nothing Then
                    ETR_WriteLogEntry(ETR_Construct(10443), ETR_Construct(11817), False)
                    Return False
                ElseIf pLineCells.Length = 0 Then
                    ETR_WriteLogEntry(ETR_Construct(10443), ETR_Construct(11817), False)
                    Return False
                End If
                ' The contour cells go into outRaster itself, which then serves as the template
                ' and input for the later stages.
                bSuccess = outRaster.RasterizePoints(pLineCells, False, False, frmProg)
                outRaster.ComputeStats()
            Else
                ETR_WriteLogEntry(ETR_Construct(10899), ETR_Construct(11817), False)
                Return False
            End If

            '*** Check for errors in Contours and create LineValues, 
            '    CostSource and barrier rasters
            bSuccess = ETR_CheckContours(outRaster, frmProg)

            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(11858), ETR_Construct(7423), 0, 11, 1, 2)
            End If

            ' All temporary rasters below are placed in this directory.
            Dim sWDir As String = ETR_GetWorkDir()

            '***** Generate rasters for an average value in the area and height in each cell
            Dim sRasterCD As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterCD As String = sWDir & ETR_Construct(4235) & sRasterCD
            Dim iDataType As DataType = DataType.GDT_Float32
            Dim fNoData As Single = Single.MinValue
            pCellVL = New clsRaster
            ' Float32 with NoData Single.MinValue, the pattern for every Float32 temporary here;
            ' Int16 temporaries use Int16.MinValue.
            bSuccess = pCellVL.createFromRaster(spRasterCD, outRaster, 1, fNoData, iDataType)
            '*** Create lines raster
            Dim sRasterCL As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterCL As String = sWDir & ETR_Construct(4235) & sRasterCL
            Dim iDataTypeL As DataType = DataType.GDT_Float32
            Dim fNoDataL As Single = Single.MinValue
            pCellCL = New clsRaster
            bSuccess = pCellCL.createFromRaster(spRasterCL, outRaster, 1, fNoDataL, iDataTypeL)
            ' The same pLineCells array from the first stage feeds both new rasters in one call.
            bSuccess = ETR_LinesToRasters(pLineCells, pCellVL, pCellCL, frmProg)

            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(11883), ETR_Construct(7423), 0, 11, 1, 3)
            End If

            '*** Compute statistics and correct the raster edges
            pCellVL.ComputeStats()
            pCellCL.ComputeStats()
            ' Statistics are computed on both rasters before this call, which also receives
            ' outRaster.
            bSuccess = ETR_EdgeCorrection(pCellVL, pCellCL, outRaster)

            '***************************************************************************
            '*** Creates cost layer from existing, calculated raster
            '************************************************************
            Dim sRasterCS As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterCS As String = sWDir & ETR_Construct(4235) & sRasterCS
            Dim iDataTypeF As DataType = DataType.GDT_Int16
            Dim fNoDataF As Single = Int16.MinValue
            pCostRast = New clsRaster
            ' The cost raster is Int16 with NoData Int16.MinValue, unlike the Float32 rasters
            ' around it.
            bSuccess = pCostRast.createFromRaster(spRasterCS, outRaster, 1, fNoDataF, iDataTypeF)
            bSuccess = pCostRast.ApplyMaskFrom(outRaster, 0.0F)

            Dim pMidCells() As SamplePoint
            ' No mid cells means the distance stages have no seeds, so the run ends; Finally
            ' removes the rasters already created.
            pMidCells = ETR_MidContourCells(pCellCL, pCostRast, frmProg)
            If pMidCells Is Nothing Then
                Return False
            ElseIf pMidCells.Length = 0 Then
                Return False
            End If
            '****************************************************
            '********** EucDist from source   *******************
            '******************************************
            '*** Create accum Distance grid
            '******************************************
            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(11908), ETR_Construct(7423), 0, 11, 1, 4)
            End If

            Dim sRasterAD As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterAD As String = sWDir & ETR_Construct(4235) & sRasterAD
            Dim iDataTypeAD As DataType = DataType.GDT_Float32
            Dim fNoDataAD As Single = Single.MinValue
            pAccumRast = New clsRaster
            bSuccess = pAccumRast.createFromRaster(spRasterAD, outRaster, 1, fNoDataAD, iDataTypeAD)

            '*** Create direction grid
            Dim sRasterCC As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterCC As String = sWDir & ETR_Construct(4235) & sRasterCC
            Dim iDataTypeCC As DataType = DataType.GDT_Float32
            Dim fNoDataCC As Single = Single.MinValue
            pEucDir = New clsRaster
            bSuccess = pEucDir.createFromRaster(spRasterCC, outRaster, 1, fNoDataCC, iDataTypeCC)

            '******************************************
            '*** Create accum and allocation grids
            bSuccess = pAccumRast.RasterizePoints(pMidCells, False, True, frmProg)
            ' Both rasters are seeded from the same mid cells; the calls differ only in the third
            ' argument, True for pAccumRast and False for pEucDir.
            bSuccess = pEucDir.RasterizePoints(pMidCells, False, False, frmProg)

            '*** Create incremental value raster
            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(11933), ETR_Construct(7423), 0, 11, 1, 5)
            End If

            ' ReDim without Preserve swaps in a one-element array, so the seed list is no longer
            ' held during the remaining stages.
            ReDim pMidCells(0)
            ' From this stage on, a False result returns at once and skips the remaining stages.
            bSuccess = ETR_CostDASource(pAccumRast, pEucDir, pCostRast, frmProg)
            If bSuccess = False Then
                Return False
            End If

            '******************************************
            '*** Apply contours to the raster
            Dim sRasterCF As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterCF As String = sWDir & ETR_Construct(4235) & sRasterCF
            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(11958), ETR_Construct(7423), 0, 11, 1, 6)
            End If
            ' ETR_ContourMath creates the raster at spRasterCF and returns it. It is held in
            ' pCostLayer so Finally deletes it as well.
            pCostLayer = ETR_ContourMath(outRaster, pCellCL, pCellVL, pEucDir, pAccumRast, spRasterCF, frmProg)
            ' Runs on the raster just returned, before it is used as the template for the relief
            ' raster.
            bSuccess = ETR_FixSmallNodata(pCostLayer, frmProg)
            If bSuccess = False Then
                Return False
            End If

            '*** Create relief raster
            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(11983), ETR_Construct(7423), 0, 11, 1, 7)
            End If
            Dim sRasterRL As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterRL As String = sWDir & ETR_Construct(4235) & sRasterRL
            Dim iDataRL As DataType = DataType.GDT_Float32
            Dim fNoDataRL As Single = Single.MinValue
            pSlope = New clsRaster
            ' pSlope takes pCostLayer as its template, unlike the other temporaries here, which
            ' use outRaster.
            bSuccess = pSlope.createFromRaster(spRasterRL, pCostLayer, 1, fNoDataRL, iDataRL)

            ' pCostLayer is read and pSlope is the target; a False ends the build.
            bSuccess = ETR_Slope(pCostLayer, pSlope, False, frmProg)
            If bSuccess = False Then
                Return False
            End If

            '***************************************************************************
            '*** Fill web by IDW for border values
            '************************************************************
            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(12008), ETR_Construct(7423), 0, 11, 1, 8)
            End If

            '*** Create cost grid
            Dim sRasterDU As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterDU As String = sWDir & ETR_Construct(4235) & sRasterDU
            Dim iDataTypeDU As DataType = DataType.GDT_Float32
            Dim fNoDataDU As Single = Single.MinValue
            pCostGrid = New clsRaster
            ' Float32 grid created on outRaster's template for the hole stage.
            bSuccess = pCostGrid.createFromRaster(spRasterDU, outRaster, 1, fNoDataDU, iDataTypeDU)

            '*** Create direction grid
            Dim sRasterDV As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterDV As String = sWDir & ETR_Construct(4235) & sRasterDV
            Dim iDataTypeDV As DataType = DataType.GDT_Float32
            Dim fNoDataDV As Single = Single.MinValue
            pDirGrid = New clsRaster
            bSuccess = pDirGrid.createFromRaster(spRasterDV, outRaster, 1, fNoDataDV, iDataTypeDV)

            '*** Create allocation grid
            Dim sRasterAL As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterAL As String = sWDir & ETR_Construct(4235) & sRasterAL
            Dim iDataTypeAL As DataType = DataType.GDT_Int16
            Dim fNoDataAL As Single = Int16.MinValue
            pEucAlloc = New clsRaster
            ' The allocation grid is Int16, like the cost raster.
            bSuccess = pEucAlloc.createFromRaster(spRasterAL, outRaster, 1, fNoDataAL, iDataTypeAL)
            ' Takes pCostLayer and pSlope together with the three grids just created; a False ends
            ' the build.
            bSuccess = ETR_CreateHoleRasters(pCostLayer, pSlope, pCostGrid, pDirGrid, pEucAlloc, frmProg)
            If bSuccess = False Then
                Return False
            End If

            '******************************************
            '*** Create value raster
            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(12033), ETR_Construct(7423), 0, 11, 1, 9)
            End If
            ' Works on the three grids from the previous stage, so it must run after
            ' ETR_CreateHoleRasters.
            bSuccess = ETR_CostDSource(pCostGrid, pDirGrid, pEucAlloc, frmProg)
            If bSuccess = False Then
                Return False
            End If

            '*** Create single pixel line
            Dim sRasterPL As String = ETR_GetTempRasterName(ETR_Construct(4208), String.Empty)
            Dim spRasterPL As String = sWDir & ETR_Construct(4235) & sRasterPL

            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(12058), ETR_Construct(7423), 0, 11, 1, 10)
            End If
            ' pBorder is created by ETR_ContourMath2 at spRasterPL and, like pCostLayer, is
            ' deleted in Finally.
            pBorder = ETR_ContourMath2(pCostLayer, pCellCL, pCostGrid, spRasterPL, frmProg)

            If Not frmProg Is Nothing Then
                frmProg.initOne(ETR_Construct(12085), ETR_Construct(7423), 0, 11, 1, 11)
            End If
            ' A False here fails the run even though all earlier stages completed.
            bSuccess = ETR_RasterSmooth(pBorder, outRaster, 5, frmProg)
            If bSuccess = False Then
                Return False
            End If

            ' True only if the smoothing stage reported success.
            Return bSuccess

        Catch ex As Exception
            ' The exception is logged with the procedure name; Finally still runs and removes
            ' every temporary raster that exists.
            ETR_WriteLogEntry(ex.Message & ETR_GetProcedureName(), ETR_Construct(11817), False)
            Return False
        Finally
            '*** Dispose all used rasters
            If Not pCellVL Is Nothing Then
                ' Each temporary is closed before its file is deleted. The Nothing checks cover
                ' rasters that were never created because of an early return.
                pCellVL.CloseDataset()
                pCellVL.deleteRaster()
            End If
            If Not pCellCL Is Nothing Then
                pCellCL.CloseDataset()
                pCellCL.deleteRaster()
            End If
            If Not pCostRast Is Nothing Then
                pCostRast.CloseDataset()
                pCostRast.deleteRaster()
            End If
            If Not pAccumRast Is Nothing Then
                pAccumRast.CloseDataset()
                pAccumRast.deleteRaster()
            End If
            If Not pEucDir Is Nothing Then
                pEucDir.CloseDataset()
                pEucDir.deleteRaster()
            End If
            If Not pCostLayer Is Nothing Then
                pCostLayer.CloseDataset()
                pCostLayer.deleteRaster()
            End If
            If Not pSlope Is Nothing Then
                pSlope.CloseDataset()
                pSlope.deleteRaster()
            End If
            If Not pCostGrid Is Nothing Then
                pCostGrid.CloseDataset()
                pCostGrid.deleteRaster()
            End If
            If Not pDirGrid Is Nothing Then
                pDirGrid.CloseDataset()
                pDirGrid.deleteRaster()
            End If
            If Not pEucAlloc Is Nothing Then
                pEucAlloc.CloseDataset()
                pEucAlloc.deleteRaster()
            End If
            If Not pBorder Is Nothing Then
                pBorder.CloseDataset()
                pBorder.deleteRaster()
            End If
        End Try

    End Function
#End Region


End Module
End Namespace
