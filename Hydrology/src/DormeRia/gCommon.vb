Option Strict Off
Option Explicit On

Imports OSGeo.OGR
Imports OSGeo.GDAL
Imports Hydrology


Namespace DormeRia
''' <summary>
''' Runs one geoprocessing job per public function, taking file paths and parameters and returning
''' an Integer status. Most functions follow one sequence: optionally show a frmRun progress window
''' placed relative to hW, open inputs as clsLayer or clsRaster, create the output, refresh and test
''' AppConstants' index table, then hand everything to one processing routine. They then close the
''' inputs, compute statistics on the output, close the window and force a collection. Most
''' raster-producing functions pass the output to RasterAlgorithms.ETR_Test when giCheckLicense
''' rejects the licence state, before the output is closed. The module keeps no fields, so each call
''' works only on its locals and the shared AppConstants table.
''' </summary>
Public Module gCommon

    ''' <summary>
    ''' Entry point that builds sRasterOut from the features of sLayerIn through
    ''' RasterConversions.ETR_FeaturesToRaster. Result codes used by every function in this module:
    ''' -1 on success, 1000099 when a step reports failure, 1000098 when an exception is caught, and
    ''' 0 when the index-table check stops the run, because nothing assigns the result on that path.
    ''' </summary>
    Public Function giFeaturesToRaster(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal dCellSize As Double, ByVal sValueField As String, ByVal sPriorityField As String, ByVal extXmin As Double, ByVal extXmax As Double, ByVal extYmin As Double, ByVal extYmax As Double, ByVal bThick As Boolean, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        ' Declared as Nothing so that, when bP is False, the same variable can still be handed to
        ' GeneralTerminateProcess and ETR_FeaturesToRaster. Those routines then receive Nothing
        ' instead of a window.
        Dim hFileName As frmRun = Nothing
        ' Holds the status only on the path that reaches FINISH. Every early exit writes the
        ' function name directly instead, so iRet matters only after all steps have run.
        Dim iRet As Integer
        Dim bRet As Boolean
        ' A Double, so that one variable can carry the nodata for any cell type: -32768 for Int16,
        ' -2147483648 for Int32, or Single.MinValue widened for Float32. All three values are
        ' exactly representable as a Double.
        Dim noDataValue As Double
        ' Owns the open vector layer. Its hLayer handle is what createFromLayer reads for the
        ' output bounds, and finalise in FINISH is the last call made on it.
        Dim oLayerA As clsLayer
        Dim oExtent As clsExtent
        ' In this function the only raster is the output. createFromLayer creates it empty from
        ' the layer, and ETR_FeaturesToRaster fills it.
        Dim oRasterA As clsRaster
        ' Set from the value field's type and used twice: to choose noDataValue below, and as the
        ' cell type handed to createFromLayer.
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Everything up to the return sits inside one Try, so an exception from a resource lookup,
        ' a GDAL/OGR wrapper or the processing routine becomes status 1000098 through the Catch.
        Try
            ' The progress window exists only when bP is True, and hFileName is assigned nowhere
            ' else. From here on "hFileName Is Nothing = False" and "bP = True" always mean the
            ' same thing.
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                ' x and y are filled by the call with the screen position to use for the window
                ' relative to hW.
                Call LogWriter.GetCentredFormPosition(hW, x, y)
                ' The window is created and positioned before Show, so it first appears at the x,
                ' y computed from hW rather than at the default form location.
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                hFileName.titleText = EmbeddedResources.LoadResString(278)

                ' initStep is called once, before Show. After that the window is driven only
                ' through updateProgress: here once before the inputs are read, and once more
                ' right before the processing call.
                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                ' DoEvents lets the new window paint before the long synchronous work below blocks
                ' the UI thread.
                System.Windows.Forms.Application.DoEvents()
            End If

            ' First progress stage. The Refresh and DoEvents that follow make the new label
            ' visible before the layer is opened, which can keep the UI thread busy.
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, sValueField, sPriorityField)

            'get the input datatype => the user decide the final output dataype
            laDataType = oLayerA.getDataType(sValueField)
            ' The output cell type follows the value field's type. Float32, Int16 and Int32 each
            ' take their type's minimum as nodata. GDT_Unknown aborts with 1000099. Any other type
            ' leaves noDataValue at 0, the Double default.
            Select Case laDataType
                ' Reached when getDataType reports GDT_Unknown for the value field. No output
                ' dataset has been created at this point, so there is nothing on disk to remove.
                Case DataType.GDT_Unknown
                    ' Assigning to the function name sets the return value, and Exit Try then
                    ' jumps past End Try to End Function. The FINISH section, including closing
                    ' the progress window and GC.Collect, does not run on this path.
                    giFeaturesToRaster = 1000099
                    Exit Try
                Case DataType.GDT_Float32
                    ' Single.MinValue is about -3.4E38. Widened to a Double it keeps exactly that
                    ' value, so a Float32 cell can store the nodata marker without rounding.
                    noDataValue = Single.MinValue
                Case DataType.GDT_Int16
                    ' The lowest Int16, -32768, is reserved as nodata, which leaves -32767 through
                    ' 32767 for real values in an Int16 output.
                    noDataValue = Int16.MinValue
                Case DataType.GDT_Int32
                    noDataValue = Int32.MinValue
            End Select

            ' Reset on every call, because the custom extent is only built when the bound test
            ' below succeeds and must not carry over.
            oExtent = Nothing
            ' A custom extent is used only when all four bounds are nonzero. For example, xMin 0,
            ' xMax 500, yMin 100, yMax 900 counts as no extent at all, and Nothing is passed to
            ' createFromLayer. The And operator evaluates all four comparisons.
            If (extXmin <> 0) And (extXmax <> 0) And (extYmin <> 0) And (extYmax <> 0) Then
                ' clsExtent takes its bounds as xMin, xMax, yMin, yMax, which matches this
                ' function's argument order.
                oExtent = New clsExtent(extXmin, extXmax, extYmin, extYmax)
            End If
            'OUPUT WRITE
            '1) Create output raster
            oRasterA = New clsRaster()
            ' The arguments are the output name, the layer handle, the literal 1 also passed by
            ' the other create calls in this module, the cell size, nodata, cell type, the extent
            ' or Nothing, and the current AddHalfCellAtLowEdges setting, which is read fresh at
            ' each call.
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellSize, noDataValue, laDataType, oExtent, LogWriter.AddHalfCellAtLowEdges())
            ' Only this creation failure writes its own log entry in this function. The other
            ' 1000099 exits return without logging.
            If bRet = False Then

                ' The failure is logged with two resource texts before returning 1000099. Like
                ' every other Exit Try in this function, this exit skips FINISH.
                Call LogWriter.ETR_WriteLogEntry(EmbeddedResources.LoadResString(414), EmbeddedResources.LoadResString(457), False)
                giFeaturesToRaster = 1000099
                Exit Try
            End If

            ' The table is refreshed immediately before its entries are read, so the check below
            ' works on current values and not on whatever an earlier call left behind.
            AppConstants.RefreshIndexTable()
            ' The run continues only when twice IndexTableB(5) plus IndexTableB(2) plus
            ' IndexTableB(9) equals exactly 10, read right after RefreshIndexTable. Any other sum
            ' calls GeneralTerminateProcess and leaves through Exit Try without assigning the
            ' result, so the caller receives 0 rather than -1, 1000099 or 1000098.
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                ' GeneralTerminateProcess is given the message resource and the window, which is
                ' Nothing when bP is False.
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                ' Second progress stage, set just before the long-running conversion. Unlike the
                ' first stage, it is not followed by Refresh or DoEvents.
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' hFileName may be Nothing here when bP is False, so the processing routine receives
            ' either a live progress window or Nothing.
            bRet = RasterConversions.ETR_FeaturesToRaster(oLayerA, oRasterA, bThick, hFileName)
            ' In this function a failed conversion does its own cleanup before returning 1000099.
            ' The layer is finalised, the output gets statistics and is closed, the partly written
            ' file is deleted and the window is closed.
            If bRet = False Then
                oLayerA.finalise()
                ' ComputeStatsAndClose comes before deleteRaster, so the output dataset is already
                ' closed when deleteRaster runs.
                Call oRasterA.ComputeStatsAndClose()
                Call oRasterA.deleteRaster()
                ' Tested through bP rather than hFileName. The two always agree, so the window
                ' exists whenever this branch runs.
                If bP = True Then
                    hFileName.Close()
                    hFileName.Dispose()
                End If
                giFeaturesToRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' When the licence state does not pass giCheckLicense, ETR_Test is applied to the
            ' output raster. It runs while the raster is still open, before statistics are
            ' computed and the dataset is closed.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' giGetLicenseState is read on every call and handed straight to giCheckLicense. No
            ' licence result is cached in this module, so each run decides afresh whether ETR_Test
            ' is applied.
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' ComputeStatsAndClose both writes statistics and closes the output, so the raster
            ' must not be used after this call.
            If bRet = True Then
                ' On the success path, statistics are written into the output and the dataset is
                ' closed before -1 is recorded.
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            ' Close then Dispose. The window is only released on paths that reach this point.
            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            ' Forces a collection before returning, so that GDAL/OGR wrapper objects dropped above
            ' become eligible for finalization now rather than at an arbitrary later time.
            GC.Collect()
            ' Assigned after GC.Collect, so the value returned is whatever iRet received in
            ' FINISH.
            giFeaturesToRaster = iRet

        Catch eError As System.Exception

            ' The log entry combines the exception message with a stack-trace string. Code 1000098
            ' marks a caught exception, distinct from the 1000099 returned by a step that reports
            ' failure.
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(457), False)
            giFeaturesToRaster = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Builds sRasterOut from the contour features of sLayerIn, with cell values from sValueField.
    ''' Unlike giFeaturesToRaster there is no priority field and no custom extent.
    ''' </summary>
    Public Function giContoursToRaster(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal dCellSize As Double, ByVal sValueField As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oExtent As clsExtent
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the contour layer with its value field, create a Float32 grid from the
        ' layer's bounds, pass the index-table gate, run ETR_ContoursToRaster, apply the licence
        ' step, then finalise the layer and close the output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' The step label set just below and the first updateProgress label come from the
                ' same resource. With no second update before processing, the window shows one
                ' stage text for the whole run.
                hFileName.titleText = EmbeddedResources.LoadResString(536)

                hFileName.initStep(EmbeddedResources.LoadResString(603), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(603), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, sValueField, String.Empty)

            ' The output is always Float32 with Single.MinValue as nodata, whatever the value
            ' field's type.
            laDataType = DataType.GDT_Float32
            ' Fixed whatever the value field holds, so an integer field still produces Float32
            ' cells. giFeaturesToRaster instead follows getDataType.
            noDataValue = Single.MinValue

            ' Always Nothing here, so createFromLayer takes the output bounds from the layer alone
            ' and no caller-supplied extent is possible.
            oExtent = Nothing

            'OUPUT WRITE
            '1) Create output raster
            oRasterA = New clsRaster()
            ' From this call onward the output dataset exists, and the later steps (processing,
            ' ETR_Test, statistics) all write into this same oRasterA.
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellSize, noDataValue, laDataType, oExtent, LogWriter.AddHalfCellAtLowEdges())
            ' No log entry is written here, unlike the same failure in giFeaturesToRaster. The
            ' caller only sees 1000099.
            If bRet = False Then
                giContoursToRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            bRet = RasterConversions.ETR_ContoursToRaster(oLayerA, oRasterA, False, hFileName)
            ' ETR_ContoursToRaster just above receives a fixed False where giFeaturesToRaster
            ' passes bThick.
            If bRet = False Then
                ' Unlike giFeaturesToRaster, this branch only sets the code. Finalise,
                ' deleteRaster and the window Close do not run on this exit.
                giContoursToRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence decision is made after processing succeeds, so ETR_Test only ever sees a
            ' fully rasterised output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' ComputeStatsAndClose runs after the licence step, so any change ETR_Test makes to
            ' the cells is reflected in the statistics written with the output.
            If bRet = True Then
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Reached only after FINISH has run, so the returned code is the iRet set there.
            giContoursToRaster = iRet

        Catch eError As System.Exception

            ' The log entry is tagged with a resource different from the one in
            ' giFeaturesToRaster, so the two can be told apart in the log.
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(634), False)
            giContoursToRaster = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Density surface from the features of sLayerIn, using sElField as the value field, search
    ''' radius dRadius and coefficient dCoef.
    ''' </summary>
    Public Function giDensityRaster(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal sElField As String, ByVal dCellSize As Double, ByVal dRadius As Double, ByVal dCoef As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oExtent As clsExtent
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the layer with sElField as its value field, create a Float32 grid from the
        ' layer's bounds at dCellSize, pass the index-table gate, run ETR_DensityRaster, apply the
        ' licence step, then finalise and close.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' The title comes from a resource specific to this function, while the step label
                ' reuses the one giFeaturesToRaster shows first.
                hFileName.titleText = EmbeddedResources.LoadResString(671)

                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(345), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, sElField, String.Empty)
            ' The value field is also assigned through the property after construction.
            oLayerA.valueField = sElField

            ' Density output is always Float32 with Single.MinValue as nodata.
            noDataValue = Single.MinValue

            ' The type is fixed after nodata is chosen, and the two are used together only in
            ' createFromLayer. The field type of sElField is not queried in this function.
            laDataType = DataType.GDT_Float32

            ' No extent parameter exists in this function, so the grid always spans the layer's
            ' own bounds.
            oExtent = Nothing

            'OUPUT WRITE
            '1) Create output raster
            oRasterA = New clsRaster()
            ' dRadius and dCoef play no part in sizing the grid. Only dCellSize and the layer
            ' bounds shape the output, and the two density parameters reach ETR_DensityRaster
            ' alone.
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellSize, noDataValue, laDataType, oExtent, LogWriter.AddHalfCellAtLowEdges())
            If bRet = False Then
                giDensityRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                ' Stage label switched to the processing text just before the density calculation
                ' starts.
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' dRadius and dCoef are forwarded exactly as received. No range check is made here, so
            ' a zero or negative radius reaches ETR_DensityRaster unchanged.
            bRet = RasterConversions.ETR_DensityRaster(oLayerA, oRasterA, dRadius, dCoef, hFileName)
            If bRet = False Then
                giDensityRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' As in the other functions, the licence state is fetched and checked only after
            ' processing has succeeded.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' The output gets statistics and is closed only after the licence step, so the stored
            ' statistics describe the final cell values.
            If bRet = True Then
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' The status is taken from iRet after the forced collection, matching the other entry
            ' points.
            giDensityRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(716), False)
            giDensityRaster = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Inverse-distance-weighted surface from the points of sLayerIn, using field sElField, power
    ''' dPower, at most iNumPoints neighbours and cutoff dCutoff, all passed on to ETR_IDW.
    ''' </summary>
    Public Function InverseDistanceWeightedRaster(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal sElField As String, ByVal dCellSize As Double, ByVal dPower As Double, ByVal iNumPoints As Integer, ByVal dCutoff As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oExtent As clsExtent
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the sample layer with sElField, create a Float32 grid from the layer bounds,
        ' pass the index-table gate, run ETR_IDW with the weighting parameters, apply the licence
        ' step, then finalise and close.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Window title from this function's own resource. The step text is shared with the
                ' density and feature functions.
                hFileName.titleText = EmbeddedResources.LoadResString(747)

                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(345), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, sElField, String.Empty)
            oLayerA.valueField = sElField

            ' The output is Float32 with Single.MinValue as nodata whatever the field type, so
            ' integer sample values come out as Float32 cells.
            noDataValue = Single.MinValue

            laDataType = DataType.GDT_Float32

            ' No custom extent is offered, so the interpolation grid covers exactly the bounds
            ' createFromLayer derives from the sample layer.
            oExtent = Nothing

            'OUPUT WRITE
            '1) Create output raster
            oRasterA = New clsRaster()
            ' The grid is created before the gate and before ETR_IDW, and dPower, iNumPoints and
            ' dCutoff do not affect its size.
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellSize, noDataValue, laDataType, oExtent, LogWriter.AddHalfCellAtLowEdges())
            If bRet = False Then
                InverseDistanceWeightedRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' dPower, iNumPoints and dCutoff are passed through unchanged. For example, iNumPoints
            ' 12 is forwarded as 12, and no lower or upper bound is enforced here.
            bRet = RasterConversions.ETR_IDW(oLayerA, oRasterA, dPower, iNumPoints, dCutoff, hFileName)
            If bRet = False Then
                InverseDistanceWeightedRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step follows a successful interpolation, and any ETR_Test treatment
            ' lands on oRasterA before statistics.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' ComputeStatsAndClose is used here as a bare statement without Call. In VB both forms
            ' run the method and ignore any result it returns.
            If bRet = True Then
                oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    oRasterA.ComputeStatsAndClose()
                    ' The empty If only evaluates deleteRaster, and its result is not used.
                    If oRasterA.deleteRaster = True Then
                    End If
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after a complete run. Early exits have already set the function name
            ' themselves.
            InverseDistanceWeightedRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(784), False)
            InverseDistanceWeightedRaster = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Curvature of sRasterIn written to sRasterOut. sOption is passed unchanged to
    ''' ETR_RasterCurvature.
    ''' </summary>
    Public Function giRasterCurvature(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal sOption As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the input surface, create a Float32 raster on its grid, pass the index-table
        ' gate, run ETR_RasterCurvature with sOption, apply the licence step to the output, then
        ' close the input and finish the output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for this function. The step label is the same one the feature
                ' functions use.
                hFileName.titleText = EmbeddedResources.LoadResString(795)

                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(345), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)


            'OUPUT WRITE
            '1) Create output raster
            noDataValue = Single.MinValue
            ' Chosen without looking at the input type, so an Int16 surface still yields Float32
            ' curvature values.
            laDataType = DataType.GDT_Float32
            ' A second clsRaster object is used for the output, so oRasterA can stay opened for
            ' reading throughout processing.
            oRasterB = New clsRaster()
            ' The output shares the input grid but is always Float32 with Single.MinValue as
            ' nodata, whatever the input type.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, 1, noDataValue, laDataType)
            ' Creation failure returns 1000099 with no log entry. The input raster opened above is
            ' not closed on this exit.
            If bRet = False Then
                giRasterCurvature = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' sOption is not validated here. Whatever text the caller supplies is interpreted by
            ' ETR_RasterCurvature alone.
            bRet = RasterOperations.ETR_RasterCurvature(oRasterA, oRasterB, sOption, hFileName)
            If bRet = False Then
                giRasterCurvature = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' Fetched and checked only after the curvature succeeded, so a failed run never
            ' reaches ETR_Test.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                ' The licence step is applied to the output oRasterB, not to the input.
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()

            ' The input is already closed at this point, and only oRasterB is still open for
            ' ComputeStatsAndClose to finish.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    If oRasterB.deleteRaster = True Then
                    End If
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' The caller receives -1 here, after the window is gone and the collection has run.
            giRasterCurvature = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(844), False)
            giRasterCurvature = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Inverts sRasterIn into sRasterOut over the full input extent.
    ''' </summary>
    Public Function giRasterInvert(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim oExtentA As clsExtent
        ' Carries the fixed flag into the four-argument createFromRaster overload, which takes the
        ' output name, the template raster, an extent and this flag.
        Dim bDoTempCopyA As Boolean

        Dim bButtonValue As Boolean

        ' Path: open the input, create an output on the input's own extent, pass the index-table
        ' gate, run ETR_RasterInvert, apply the licence step, then close the input and finish the
        ' output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the invert window. The later stage labels are the ones shared
                ' by all raster functions.
                hFileName.titleText = EmbeddedResources.LoadResString(879)

                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(345), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)


            'OUPUT WRITE
            '1) Create output raster
            oRasterB = New clsRaster()
            ' The output extent is the input's own extent, so the grid is unchanged.
            oExtentA = oRasterA.getExtent()
            bDoTempCopyA = False
            ' The copy flag is False here.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, oExtentA, bDoTempCopyA)
            ' A creation failure exits with 1000099 before the gate, so the index table is not
            ' refreshed on this path.
            If bRet = False Then
                giRasterInvert = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' Both rasters cover the same extent here, so ETR_RasterInvert works on two grids with
            ' matching bounds.
            bRet = RasterOperations.ETR_RasterInvert(oRasterA, oRasterB, hFileName)
            If bRet = False Then
                giRasterInvert = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' ETR_Test is applied to oRasterB, the inverted output, and never to the input.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()

            ' Statistics are computed on the inverted output only after the input has been closed
            ' just above.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Final status assignment for the path that ran every step.
            giRasterInvert = iRet
        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(936), False)
            giRasterInvert = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Smooths sRasterIn into sRasterOut. filterSize is passed only to ETR_RasterSmooth.
    ''' </summary>
    Public Function giRasterSmooth(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal filterSize As Integer, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the input, create an empty output from it, pass the index-table gate, run
        ' ETR_RasterSmooth with filterSize, apply the licence step, then close the input and
        ' finish the output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the smoothing window.
                hFileName.titleText = EmbeddedResources.LoadResString(965)

                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(345), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output raster
            noDataValue = Single.MinValue
            laDataType = DataType.GDT_Float32
            oRasterB = New clsRaster()
            ' createFromRasterEmpty takes only the name and the template raster, so cell type and
            ' nodata come from oRasterA.
            bRet = oRasterB.createFromRasterEmpty(sRasterOut, oRasterA)
            ' Creation failure returns 1000099 without a log entry and before the index table is
            ' refreshed.
            If bRet = False Then
                giRasterSmooth = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' filterSize is passed through unchanged. For example, 3 is forwarded as 3, and no
            ' check for a positive or odd size is made here.
            bRet = RasterOperations.ETR_RasterSmooth(oRasterA, oRasterB, filterSize, hFileName)
            If bRet = False Then
                giRasterSmooth = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence decision follows a successful smooth, and ETR_Test targets the smoothed
            ' output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()

            ' The output's statistics are computed only after the input is closed.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    If oRasterB.deleteRaster = True Then
                    End If
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Status set after GC.Collect, the same as in the other functions.
            giRasterSmooth = iRet
        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1022), False)
            giRasterSmooth = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Cleans boundaries of sRasterIn into sRasterOut, on an empty output shaped like the input.
    ''' </summary>
    Public Function giRasterCleanBoundaries(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim bButtonValue As Boolean

        ' Path: open the input, create an empty output shaped like it, pass the index-table gate,
        ' run ETR_RasterCleanBoundaries, apply the licence step, then close the input and finish
        ' the output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for this operation's window.
                hFileName.titleText = EmbeddedResources.LoadResString(1051)

                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(345), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output raster
            oRasterB = New clsRaster()
            ' Same empty-template creation as giRasterSmooth, with oRasterA as the only source for
            ' the new dataset's layout.
            bRet = oRasterB.createFromRasterEmpty(sRasterOut, oRasterA)
            If bRet = False Then

                giRasterCleanBoundaries = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' Only the two rasters and the window are passed. No tuning parameter exists for this
            ' operation.
            bRet = RasterOperations.ETR_RasterCleanBoundaries(oRasterA, oRasterB, hFileName)
            If bRet = False Then
                giRasterCleanBoundaries = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' As elsewhere, a rejected licence state sends the output, not the input, to ETR_Test.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()

            ' FINISH order matches the other raster-to-raster functions: the input is closed
            ' first, then the output gets statistics and is closed.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If
            GC.Collect()
            ' Returns -1 for a completed run.
            giRasterCleanBoundaries = iRet
        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1114), False)
            giRasterCleanBoundaries = 1000098
        End Try
    End Function
#Region "Conversion"
    ''' <summary>
    ''' Copies sRasterIn into sRasterOut with the cell type named by sType. ETR_RasterChangeDataType
    ''' performs the value conversion.
    ''' </summary>
    Public Function giChangeRasterType(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal sType As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the input, choose the target cell type from sType, create the output with
        ' that type, pass the index-table gate, run ETR_RasterChangeDataType, apply the licence
        ' step, then close both.
        Try

            If bP = True Then
                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)

                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                hFileName.titleText = EmbeddedResources.LoadResString(1161)

                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(345), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If

            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)
            ' The output object exists before the type is chosen, but its dataset is only created
            ' once laDataType is known.
            oRasterB = New clsRaster()

            ' sType is lower-cased before matching the resource keys. If nothing matches,
            ' laDataType keeps the enum default of 0, GDAL's GDT_Unknown, and that value reaches
            ' createFromRaster.
            Select Case LCase(sType)
                ' The Case expressions are evaluated top to bottom, calling LoadResString for each
                ' until one equals LCase(sType). Later keys are never loaded once a match is
                ' found.
                Case EmbeddedResources.LoadResString(1238)
                    laDataType = DataType.GDT_Byte
                Case EmbeddedResources.LoadResString(1247)
                    laDataType = DataType.GDT_Int16
                Case EmbeddedResources.LoadResString(1258)
                    laDataType = DataType.GDT_Int32
                Case EmbeddedResources.LoadResString(1267)
                    laDataType = DataType.GDT_Float32
                Case EmbeddedResources.LoadResString(1280)
                    ' Float64 is the last listed choice. The Select Case has no Case Else, so an
                    ' unmatched name falls through with laDataType unchanged.
                    laDataType = DataType.GDT_Float64
            End Select

            'OUPUT WRITE
            '1) Create output raster
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, laDataType)
            ' This is the three-argument createFromRaster overload, given only the name, the
            ' template raster and the chosen type.
            If bRet = False Then
                giChangeRasterType = 1000099
                Exit Try
            End If


            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' ETR_RasterChangeDataType receives only the two rasters. The target type reaches it
            ' through how oRasterB was created, not as an argument.
            bRet = RasterOperations.ETR_RasterChangeDataType(oRasterA, oRasterB, hFileName)
            If bRet = False Then
                giChangeRasterType = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step sees the converted output, after the value conversion has run.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()

            ' Statistics are computed in the new cell type when the converted output is closed.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Status returned after the progress window has been released.
            giChangeRasterType = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1293), False)
            giChangeRasterType = 1000098
        End Try
    End Function
#End Region
#Region "Interpolation"
    ''' <summary>
    ''' Writes sRasterOut as a copy of sRasterIn and then replaces its nodata cells. The source is
    ''' either the optional raster sRasterInB or the constant dValue, both handled inside
    ''' ETR_ReplaceNoData.
    ''' </summary>
    Public Function giChangeNoData(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal sRasterInB As String, ByVal dValue As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim oRasterC As clsRaster

        Dim bButtonValue As Boolean

        ' Path: open the input, copy it to sRasterOut, optionally open a replacement raster, pass
        ' the index-table gate, replace nodata cells in the copy, apply the licence step, then
        ' close everything.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the nodata replacement window.
                hFileName.titleText = EmbeddedResources.LoadResString(1330)

                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(345), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output raster
            oRasterB = New clsRaster()
            ' The replacement below works on this copy, so sRasterIn is only read.
            bRet = oRasterB.copyFromRaster(sRasterOut, oRasterA)
            ' A failed copy returns 1000099 before the optional second raster is opened.
            If bRet = False Then
                giChangeNoData = 1000099
                Exit Try
            End If

            ' Initialised each call so the later tests on oRasterC are reliable when no second
            ' raster is named.
            oRasterC = Nothing
            ' An empty name leaves oRasterC as Nothing, and ETR_ReplaceNoData then receives
            ' Nothing for it.
            If sRasterInB <> String.Empty Then
                ' Opened only after the copy has succeeded, so a failed copy never opens the
                ' replacement raster.
                oRasterC = New clsRaster(sRasterInB)
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' oRasterB is both the data source and the target of the replacement.
            bRet = RasterCalculator.ETR_ReplaceNoData(oRasterB, oRasterC, dValue, hFileName)
            ' oRasterC is closed straight after the replacement and before bRet is tested, so it
            ' is released whether or not the replacement succeeded.
            If oRasterC Is Nothing = False Then
                oRasterC.CloseDataset()
            End If
            If bRet = False Then
                giChangeNoData = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' ETR_Test is applied to oRasterB, the copy that now holds the replaced values.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()
            ' oRasterA served only as the copy source and is closed in FINISH. The statistics
            ' computed here describe oRasterB after replacement.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' The caller receives -1 once the copy has been finished and closed.
            giChangeNoData = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1399), False)
            giChangeNoData = 1000098
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Focal statistics of sRasterIn. sStatsType, sNeighborhoodType and iSize go to
    ''' ETR_FocalStatistics, and the output is Float32 on the input grid.
    ''' </summary>
    Public Function giFocalStatistics(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal sStatsType As String, ByVal sNeighborhoodType As String, ByVal iSize As Integer, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim laDataType As DataType
        Dim bButtonValue As Boolean

        ' Path: open the input, create a Float32 output on its grid, pass the index-table gate,
        ' run ETR_FocalStatistics with the neighbourhood settings, apply the licence step, then
        ' close the input and finish the output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the focal statistics window.
                hFileName.titleText = EmbeddedResources.LoadResString(1428)

                hFileName.initStep(EmbeddedResources.LoadResString(345), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(345), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output raster
            noDataValue = Single.MinValue
            ' Float32 is used for every statistic type, so even count-like results are stored as
            ' Float32 cells.
            laDataType = DataType.GDT_Float32
            oRasterB = New clsRaster()
            ' The output shares the input's grid, so each output cell lines up with the input cell
            ' its neighbourhood is centred on.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, 1, noDataValue, laDataType)
            If bRet = False Then
                giFocalStatistics = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' sStatsType, sNeighborhoodType and iSize go through unchanged. For example, iSize 5
            ' reaches ETR_FocalStatistics as 5 with no check here.
            bRet = RasterOperations.ETR_FocalStatistics(oRasterA, oRasterB, sStatsType, sNeighborhoodType, iSize, hFileName)
            If bRet = False Then
                giFocalStatistics = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step runs once the focal pass has completed successfully.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()

            ' The input is closed before the output statistics are computed, as in the other
            ' raster-to-raster entry points.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after FINISH.
            giFocalStatistics = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1491), False)
            giFocalStatistics = 1000098
        End Try
    End Function
#Region "Spatial Analysis~Map Calculator"
    ''' <summary>
    ''' Samples sRasterIn around each feature of sLayerIn with a kernel sKernelType of size iSize.
    ''' Results go into a copy of the layer at sLayerOut, with field names built from sPrefix.
    ''' </summary>
    Public Function giPointStatistics(ByVal sLayerIn As String, ByVal sRasterIn As String, ByVal sLayerOut As String, ByVal sKernelType As String, ByVal iSize As Integer, ByVal sPrefix As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oLayerA As clsLayer
        Dim oLayerB As clsLayer
        Dim oRasterA As clsRaster

        ' Path: open the point layer without value fields, open the raster, copy the layer to
        ' sLayerOut, pass the index-table gate, run ETR_PointStatistics into the copy, then close
        ' the raster and finalise both layers.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the point statistics window. Its step label is shared with
                ' the contour functions.
                hFileName.titleText = EmbeddedResources.LoadResString(1526)

                hFileName.initStep(EmbeddedResources.LoadResString(603), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(603), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read Raster
            oLayerA = New clsLayer(sLayerIn, String.Empty, String.Empty)
            ' The raster is opened after the layer but before the output copy, so both inputs
            ' exist when createFromLayerCopy runs.
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output layer
            oLayerB = New clsLayer()
            ' All attribute writes go to this copy, never to sLayerIn.
            bRet = oLayerB.createFromLayerCopy(sLayerOut, oLayerA)
            ' A failed layer copy exits with 1000099 before the gate.
            If bRet = False Then
                giPointStatistics = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                ' The result of GeneralTerminateProcess is discarded here. The function still
                ' returns 0 because nothing assigns it.
                Call RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' Statistics are read from oRasterA and written into oLayerB. oLayerA is only the copy
            ' source and is not passed on.
            bRet = RasterOperations.ETR_PointStatistics(oRasterA, oLayerB, sKernelType, iSize, sPrefix, hFileName)
            If bRet = False Then
                giPointStatistics = 1000099
                Exit Try
            End If


            'FINISH
            oRasterA.CloseDataset()
            ' The output is a vector layer, so there is no statistics step and no licence step.
            oLayerA.finalise()
            ' Both layers are finalised after the raster is closed. finalise is the last call on
            ' oLayerB, the layer ETR_PointStatistics wrote into.
            oLayerB.finalise()


            ' Without a licence step or statistics, the status depends only on the processing
            ' result.
            If bRet = True Then
                iRet = -1
            Else
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Status assignment after the collection.
            giPointStatistics = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1589), False)
            giPointStatistics = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Zonal statistics of sRasterIn per feature of sLayerIn. Results are written to a copy of the
    ''' layer at sLayerOut, with field names built from sPrefix.
    ''' </summary>
    Public Function giZonalStatistics(ByVal sLayerIn As String, ByVal sRasterIn As String, ByVal sLayerOut As String, ByVal sPrefix As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oLayerA As clsLayer
        Dim oLayerB As clsLayer
        Dim oRasterA As clsRaster

        ' Path: open the zone layer and the value raster, copy the layer to sLayerOut, pass the
        ' index-table gate, run ETR_ZonalStatistics into the copy, then close the raster and
        ' finalise both layers.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the zonal statistics window.
                hFileName.titleText = EmbeddedResources.LoadResString(1624)

                hFileName.initStep(EmbeddedResources.LoadResString(603), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(603), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read Raster
            oLayerA = New clsLayer(sLayerIn, String.Empty, String.Empty)
            ' The value raster is opened alongside the zone layer, before the output copy exists.
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output layer
            oLayerB = New clsLayer()
            ' As in giPointStatistics, the copy receives the statistics fields.
            bRet = oLayerB.createFromLayerCopy(sLayerOut, oLayerA)
            If bRet = False Then
                giZonalStatistics = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                Call RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' Only sPrefix is forwarded besides the two datasets and the window. No kernel type or
            ' size exists for this operation.
            bRet = RasterOperations.ETR_ZonalStatistics(oRasterA, oLayerB, sPrefix, hFileName)
            If bRet = False Then
                giZonalStatistics = 1000099
                Exit Try
            End If


            'FINISH
            oRasterA.CloseDataset()
            oLayerA.finalise()
            ' The output layer is finalised last, after the raster and the source layer.
            oLayerB.finalise()


            If bRet = True Then
                iRet = -1
            Else
                iRet = 1000099
            End If


            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 once both layers are finalised and the window is gone.
            giZonalStatistics = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1687), False)
            giZonalStatistics = 1000098
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Slope of sRasterIn. bDegrees is passed to ETR_Slope, and the output is Float32 with
    ''' Single.MinValue as nodata.
    ''' </summary>
    Public Function giSlopeRaster(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal bDegrees As Boolean, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim laDataType As DataType
        Dim bButtonValue As Boolean

        ' Path: open the surface, create a Float32 output on its grid, pass the index-table gate,
        ' run ETR_Slope with bDegrees, apply the licence step, then close the input and finish the
        ' output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the slope window. From this function onward the step label
                ' uses a different resource than the earlier raster functions.
                hFileName.titleText = EmbeddedResources.LoadResString(1722)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            ' Here the first progress update has no Refresh or DoEvents after it, unlike the other
            ' functions.
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
            End If

            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output raster
            noDataValue = Single.MinValue
            laDataType = DataType.GDT_Float32
            oRasterB = New clsRaster()
            ' The output grid and extent come from oRasterA, so slope cells align with the input
            ' cells.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, 1, noDataValue, laDataType)
            If bRet = False Then
                giSlopeRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' bDegrees is forwarded unchanged. The output type is Float32 whichever unit is
            ' chosen.
            bRet = RasterOperations.ETR_Slope(oRasterA, oRasterB, bDegrees, hFileName)
            If bRet = False Then
                giSlopeRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step follows the slope computation and acts on the output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()

            ' Statistics are computed on the slope output after the input has been closed.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after a full run.
            giSlopeRaster = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1777), False)
            giSlopeRaster = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Aspect of sRasterIn into a Float32 raster on the same grid.
    ''' </summary>
    Public Function giAspectRaster(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim laDataType As DataType
        Dim bButtonValue As Boolean


        ' Path: open the surface, create a Float32 output on its grid, pass the index-table gate,
        ' run ETR_Aspect, apply the licence step, then close the input and finish the output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the aspect window.
                hFileName.titleText = EmbeddedResources.LoadResString(1804)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If

            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output raster
            noDataValue = Single.MinValue
            laDataType = DataType.GDT_Float32
            oRasterB = New clsRaster()
            ' Same Float32 creation on the input grid as giSlopeRaster.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, 1, noDataValue, laDataType)
            If bRet = False Then
                giAspectRaster = 1000099
                Exit Try
            End If


            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' ETR_Aspect takes no parameters beyond the two rasters and the window, so the output
            ' depends on the input surface alone.
            bRet = RasterOperations.ETR_Aspect(oRasterA, oRasterB, hFileName)
            If bRet = False Then
                giAspectRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step acts on the aspect output once processing has succeeded.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()
            ' The input was closed just above, so only the output remains open here.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Status returned after cleanup.
            giAspectRaster = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1861), False)
            giAspectRaster = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Hillshade of sRasterIn with azimuth dAz and altitude dAlt, passed unchanged to
    ''' ETR_Hillshade.
    ''' </summary>
    Public Function giHillshadeRaster(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal dAz As Double, ByVal dAlt As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim laDataType As DataType
        Dim bButtonValue As Boolean

        ' Path: open the surface, create a Float32 output on its grid, pass the index-table gate,
        ' run ETR_Hillshade with the sun position, apply the licence step, then close the input
        ' and finish the output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the hillshade window.
                hFileName.titleText = EmbeddedResources.LoadResString(1890)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If

            'INPUT READ
            '1) Read Raster
            oRasterA = New clsRaster(sRasterIn)


            'OUPUT WRITE
            '1) Create output raster
            noDataValue = Single.MinValue
            laDataType = DataType.GDT_Float32
            oRasterB = New clsRaster()
            ' The output matches the input grid, with Float32 cells and Single.MinValue as nodata.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, 1, noDataValue, laDataType)
            If bRet = False Then
                giHillshadeRaster = 1000099
                Exit Try
            End If


            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' dAz and dAlt are not range-checked here. For example, an azimuth of 400 or an
            ' altitude of -10 is forwarded unchanged.
            bRet = RasterOperations.ETR_Hillshade(oRasterA, oRasterB, dAz, dAlt, hFileName)
            If bRet = False Then
                giHillshadeRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' A rejected licence state sends the shaded output to ETR_Test before statistics.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()
            ' FINISH mirrors giAspectRaster: the input is closed, then statistics are computed and
            ' the output closed.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after the full run.
            giHillshadeRaster = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(1953), False)
            giHillshadeRaster = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Volume between sRasterIn and either sAfterRaster or a level dLevel, as selected by sOption.
    ''' No output raster is created in this function; sRasterOut is handed to ETR_RasterVolume.
    ''' </summary>
    Public Function giRasterVolume(ByVal sRasterIn As String, ByVal sRasterOut As String, _
                                   ByVal sAfterRaster As String, ByVal sOption As String, _
                                   ByVal dLevel As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer

        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim bButtonValue As Boolean
        Dim bTest As Boolean
        Dim iTest As Integer

        ' Path: open the base surface and, if named, the second surface, pass the index-table
        ' gate, run ETR_RasterVolume with the output name, option and level, apply the licence
        ' step, then close the inputs.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the volume window.
                hFileName.titleText = EmbeddedResources.LoadResString(1988)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
            End If


            Dim oRasterBefore As clsRaster
            ' Opened unconditionally before the optional second surface, and closed in FINISH.
            oRasterBefore = New clsRaster(sRasterIn)

            Dim oRasterAfter As clsRaster

            oRasterAfter = Nothing
            ' An empty name means no second surface, and Nothing is passed in its place.
            If sAfterRaster <> String.Empty Then
                oRasterAfter = New clsRaster(sAfterRaster)
            End If

            Dim oRasterVolume As clsRaster
            ' oRasterVolume is still Nothing when passed to ETR_RasterVolume. Whatever it holds
            ' afterwards is what ETR_Test receives below.
            oRasterVolume = Nothing

            ' The gate runs after both surfaces are open. No output dataset has been created by
            ' this function at this point.
            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' Besides the surfaces, both sRasterOut as a name and oRasterVolume as an object go
            ' in, together with sOption and dLevel, which is forwarded as given.
            bRet = RasterOperations.ETR_RasterVolume(oRasterBefore, oRasterVolume, sRasterOut, oRasterAfter, sOption, dLevel, hFileName)
            If bRet = False Then
                giRasterVolume = 1000099
                Exit Try
            End If

            '3) Set the license flag

            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' ETR_Test receives oRasterVolume in whatever state ETR_RasterVolume left it.
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterVolume)
            End If

            'FINISH
            oRasterBefore.CloseDataset()
            ' Only the inputs are closed here, because this function never opened an output
            ' dataset.
            If oRasterAfter Is Nothing = False Then
                oRasterAfter.CloseDataset()
            End If
            ' Only the status is set here. No ComputeStatsAndClose or deleteRaster runs in this
            ' function.
            If bRet = True Then
                iRet = -1
            Else
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after both inputs are closed.
            giRasterVolume = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(2045), False)
            giRasterVolume = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Cut/fill from the features of sLayerIn against sRasterIn. As in giRasterVolume, the output
    ''' is named by sRasterOut and not created in this function.
    ''' </summary>
    Public Function giRasterCutFillPg(ByVal sLayerIn As String, ByVal sRasterIn As String, _
                                      ByVal sRasterOut As String, ByVal sElField As String, _
                                      ByVal bP As Boolean, ByVal hW As Integer) As Integer

        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim bButtonValue As Boolean
        Dim oLayerA As clsLayer
        ' In VB.NET this Dim gives both oRasterA and oRasterB the clsRaster type.
        Dim oRasterA, oRasterB As clsRaster
        Dim bTest As Boolean
        Dim iTest As Integer

        ' Path: open the polygon layer with sElField and the surface, pass the index-table gate,
        ' run ETR_CutFillRasterPg with the output name, apply the licence step to oRasterB, then
        ' finalise the layer and close the surface.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the cut/fill window.
                hFileName.titleText = EmbeddedResources.LoadResString(2074)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            ' The elevation field is given to clsLayer here and is also passed separately by name
            ' to ETR_CutFillRasterPg below.
            oLayerA = New clsLayer(sLayerIn, sElField, String.Empty)
            ' The surface raster is opened right after the layer. No output is created in this
            ' function.
            oRasterA = New clsRaster(sRasterIn)

            ' oRasterB starts as Nothing and is passed to ETR_CutFillRasterPg, and afterwards to
            ' ETR_Test.
            oRasterB = Nothing

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            bRet = RasterOperations.ETR_CutFillRasterPg(oLayerA, oRasterA, oRasterB, sRasterOut, sElField, hFileName)
            ' There is no progress-stage update before this processing step, unlike most functions
            ' here.
            If bRet = False Then
                giRasterCutFillPg = 1000099
                Exit Try
            End If

            '3) Set the license flag

            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' As in giRasterVolume, ETR_Test gets whatever oRasterB holds after the processing
            ' call.
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oLayerA.finalise()
            oRasterA.CloseDataset()

            ' The status depends only on the processing result, since no output statistics are
            ' computed here.
            If bRet = True Then
                iRet = -1
            Else
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 once the layer is finalised and the surface closed.
            giRasterCutFillPg = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(2153), False)
            giRasterCutFillPg = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Erases the parts of sRasterIn covered by sLayerIn into sRasterOut. The output keeps the full
    ''' input extent.
    ''' </summary>
    Public Function giRasterErase(ByVal sLayerIn As String, ByVal sRasterIn As String, _
                                  ByVal sRasterOut As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer

        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oLayerA As clsLayer
        Dim oRasterA, oRasterB As clsRaster
        Dim bButtonValue As Boolean
        ' Copy flag for the four-argument createFromRaster overload, set to True below.
        Dim bDoTempCopy As Boolean

        ' Path: open the erase polygons and the input raster, create an output over the input's
        ' full extent, pass the index-table gate, run ETR_EraseRasterPg, apply the licence step,
        ' then close inputs and finish the output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the erase window.
                hFileName.titleText = EmbeddedResources.LoadResString(2188)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If

            'INPUT READ
            '1) Read Raster
            oLayerA = New clsLayer(sLayerIn, String.Empty, String.Empty)

            ' The input raster is opened after the polygon layer. Its extent is read next to size
            ' the output.
            oRasterA = New clsRaster(sRasterIn)


            Dim oExtent As clsExtent
            ' The output keeps the input's full extent, because the erase is done by
            ' ETR_EraseRasterPg inside the grid rather than by trimming the grid.
            oExtent = oRasterA.getExtent()
            bDoTempCopy = True
            oRasterB = New clsRaster()
            ' The copy flag is True here, unlike giRasterInvert and giRasterClipWithEnvelope.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, oExtent, bDoTempCopy)
            ' Creation failure exits with 1000099 before the gate.
            If bRet = False Then
                giRasterErase = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' Receives the polygons, the input and the output. The output already spans the
            ' input's extent from createFromRaster.
            bRet = RasterConversions.ETR_EraseRasterPg(oLayerA, oRasterA, oRasterB, hFileName)
            If bRet = False Then
                giRasterErase = 1000099
                Exit Try
            End If

            '3) Set the license flag

            Dim bTest2 As Boolean
            ' The licence state is checked after a successful erase.
            bTest2 = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest2 = False Then
                ' The licence step result is discarded here, while most functions keep it in
                ' iTest.
                Call RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oLayerA.finalise()
            oRasterA.CloseDataset()

            ' The success branch closes the output through an If that only serves to evaluate
            ' ComputeStatsAndClose.
            If bRet = True Then
                ' The empty If only evaluates ComputeStatsAndClose, and its result is not used.
                If oRasterB.ComputeStatsAndClose = True Then
                End If
                iRet = -1
            Else

                If oRasterB Is Nothing = False Then
                    Call oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after the full run.
            giRasterErase = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(2271), False)

            giRasterErase = 1000098
        End Try
    End Function


    ''' <summary>
    ''' Clips sRasterIn to the polygons of sLayerIn. The output covers only the overlap of the layer
    ''' envelope and the raster extent, then ETR_ClipRasterPg fills it.
    ''' </summary>
    Public Function giRasterClipWithPolygons(ByVal sLayerIn As String, ByVal sRasterIn As String, _
                                             ByVal sRasterOut As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer

        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim bButtonValue As Boolean
        Dim oLayerA As clsLayer
        Dim oRasterA, oRasterB As clsRaster
        Dim bTest As Boolean
        Dim iTest As Integer

        ' Path: open the polygons and the raster, compute the overlap of their extents, create the
        ' output over that overlap, pass the index-table gate, run ETR_ClipRasterPg, apply the
        ' licence step, then close and finish.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the polygon clip window.
                hFileName.titleText = EmbeddedResources.LoadResString(2298)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                ' Show is not followed by DoEvents here, but the update blocks below each run
                ' Refresh and DoEvents.
                hFileName.Show()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            ' The layer is opened without value or priority fields, because only its geometry and
            ' extent are used.
            oLayerA = New clsLayer(sLayerIn, String.Empty, String.Empty)
            oRasterA = New clsRaster(sRasterIn)

            Dim oEnvelope As OSGeo.OGR.Envelope
            Dim iResult As Integer
            ' A new Envelope object is created for GetExtent to fill with the layer's bounds.
            oEnvelope = New OSGeo.OGR.Envelope
            ' The second argument is OGR's force flag. With 0 the driver may return the extent
            ' without a full scan of the features.
            iResult = oLayerA.hLayer.GetExtent(oEnvelope, 0)
            Dim oExtentA As clsExtent
            ' OGR envelopes store MinX, MaxX, MinY, MaxY, the same order clsExtent expects.
            oExtentA = New clsExtent(oEnvelope.MinX, oEnvelope.MaxX, oEnvelope.MinY, oEnvelope.MaxY)

            Dim oExtentB, oExtentC As clsExtent
            ' The raster extent is intersected with the layer envelope, so the output never
            ' extends beyond the input raster.
            oExtentB = oRasterA.getExtent()
            ' A Nothing result is treated as no overlap between the polygons and the raster. It is
            ' logged and returns 1000099 before any output is created.
            oExtentC = oExtentB.intersect(oExtentA)
            If oExtentC Is Nothing Then
                Call LogWriter.ETR_WriteLogEntry(EmbeddedResources.LoadResString(2379), EmbeddedResources.LoadResString(2426), False)
                giRasterClipWithPolygons = 1000099
                Exit Try
            End If

            Dim bDoTempCopy As Boolean
            bDoTempCopy = True
            ' The output object is created only after the overlap test passes, so a no-overlap run
            ' never creates it.
            oRasterB = New clsRaster
            ' The copy flag is True here, the same as in giRasterErase.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, oExtentC, bDoTempCopy)
            ' Creation failure over the overlap extent returns 1000099 without a log entry.
            If bRet = False Then
                giRasterClipWithPolygons = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' The output already covers only oExtentC, so ETR_ClipRasterPg works within the
            ' overlap of the polygons and the raster.
            bRet = RasterConversions.ETR_ClipRasterPg(oLayerA, oRasterA, oRasterB, hFileName)
            If bRet = False Then
                giRasterClipWithPolygons = 1000099
                Exit Try
            End If

            '3) Set the license flag

            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' A rejected licence state sends the clipped output to ETR_Test.
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oLayerA.finalise()
            oRasterA.CloseDataset()

            ' The output is finished after the layer is finalised and the input raster closed.
            If bRet = True Then
                oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giRasterClipWithPolygons = iRet

        Catch eError As System.Exception
            ' Uses the same resource as the second text of the no-overlap log entry above, so both
            ' entries carry one tag.
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(2426), False)
            giRasterClipWithPolygons = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Clips sRasterIn to an envelope given as envXMin, envYMin, envXMax, envYMax. The envelope is
    ''' first limited to the raster's own bounds, and then ETR_ClipRaster fills the new raster.
    ''' </summary>
    Public Function giRasterClipWithEnvelope(ByVal sRasterIn As String, ByVal sRasterOut As String, _
                                  ByVal envXMin As Double, ByVal envYMin As Double, _
                                  ByVal envXMax As Double, ByVal envYMax As Double, _
                                  ByVal bP As Boolean, ByVal hW As Integer) As Integer

        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim bButtonValue As Boolean
        Dim oRasterA As clsRaster
        Dim oBands As Integer
        Dim oExtent As clsExtent
        Dim oRasterB As clsRaster
        Dim iTest As Integer
        Dim bTest As Boolean
        Dim bDoTempCopy As Boolean

        ' Path: open the raster, limit the requested envelope to its bounds, reject an empty
        ' result, create the output over the limited extent, pass the index-table gate, run
        ' ETR_ClipRaster, apply the licence step, then close and finish.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the envelope clip window.
                hFileName.titleText = EmbeddedResources.LoadResString(2475)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            ' The raster is opened first, because its xMin, xMax, yMin and yMax are needed to
            ' limit the envelope.
            oRasterA = New clsRaster(sRasterIn)
            ' The requested envelope is intersected with the raster bounds by taking the larger
            ' minimum and the smaller maximum on each axis. For example, raster x 0..100 and
            ' envelope x 50..150 give x 50..100. The arguments arrive as xMin, yMin, xMax, yMax
            ' but clsExtent takes xMin, xMax, yMin, yMax.
            oExtent = New clsExtent(Math.Max(oRasterA.xMin, envXMin), Math.Min(oRasterA.xMax, envXMax), Math.Max(oRasterA.yMin, envYMin), Math.Min(oRasterA.yMax, envYMax))
            ' For example, raster x 0..100 and envelope x 100..200 give a maximum of 100 and a
            ' minimum of 100. Since 100 >= 100 the clip is rejected, so a zero-width result is
            ' treated the same as no overlap.
            If oExtent Is Nothing OrElse Math.Max(oRasterA.xMin, envXMin) >= Math.Min(oRasterA.xMax, envXMax) OrElse Math.Max(oRasterA.yMin, envYMin) >= Math.Min(oRasterA.yMax, envYMax) Then
                Call LogWriter.ETR_WriteLogEntry(EmbeddedResources.LoadResString(2379), EmbeddedResources.LoadResString(2528), False)
                giRasterClipWithEnvelope = 1000099
                Exit Try
            End If

            ' The output object is created only after the envelope has passed the test above.
            oRasterB = New clsRaster()
            oBands = oRasterA.numBands
            bDoTempCopy = False
            ' Output is created over the clipped extent with the copy flag False, whereas the
            ' polygon clip and erase pass True.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, oExtent, bDoTempCopy)
            ' Creation failure over the clipped extent returns 1000099 without a log entry.
            If bRet = False Then
                giRasterClipWithEnvelope = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' ETR_ClipRaster receives no extent argument. The clip area reaches it through
            ' oRasterB, which was created over the limited envelope.
            bRet = RasterConversions.ETR_ClipRaster(oRasterA, oRasterB, hFileName)
            If bRet = False Then
                giRasterClipWithEnvelope = 1000099
                Exit Try
            End If

            '3) Set the license flag

            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' The licence step acts on the clipped output.
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()

            ' The success branch evaluates ComputeStatsAndClose inside an If whose body is empty.
            If bRet = True Then
                If oRasterB.ComputeStatsAndClose = True Then
                End If
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If


            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giRasterClipWithEnvelope = iRet

        Catch eError As System.Exception
            ' The Catch uses the same resource as the no-overlap log entry's second text.
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(2528), False)
            giRasterClipWithEnvelope = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Resamples sRasterIn onto a new grid with cell size dCellsize over the given envelope. The
    ''' envelope is used as given and not limited to the input bounds.
    ''' </summary>
    Public Function giResampleRaster(ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal dCellsize As Double, _
                                  ByVal envXMin As Double, ByVal envYMin As Double, _
                                  ByVal envXMax As Double, ByVal envYMax As Double, _
                                  ByVal bP As Boolean, ByVal hW As Integer) As Integer

        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim bButtonValue As Boolean

        Dim oExtent As clsExtent
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim iTest As Integer
        Dim bTest As Boolean

        ' Path: open the input, build the target extent from the envelope, create the output at
        ' dCellsize, pass the index-table gate, run ETR_ResampleRaster, apply the licence step,
        ' then close and finish.
        Try
            If bP = True Then
                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the resample window.
                hFileName.titleText = EmbeddedResources.LoadResString(2577)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If
            ' The input is opened before the extent is built, but its bounds are not used to limit
            ' the envelope here.
            oRasterA = New clsRaster(sRasterIn)
            ' The envelope arrives as xMin, yMin, xMax, yMax, and is reordered here into
            ' clsExtent's xMin, xMax, yMin, yMax.
            oExtent = New clsExtent(envXMin, envXMax, envYMin, envYMax)


            oRasterB = New clsRaster()
            ' The fourth argument here is the cell size, where the clip and erase functions pass a
            ' copy flag in that position.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, oExtent, dCellsize)
            If bRet = False Then
                giResampleRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            'Resample
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' The resampling method is a fixed resource string and not a parameter.
            bRet = RasterResampler.ETR_ResampleRaster(oRasterA, oRasterB, EmbeddedResources.LoadResString(2638), hFileName)
            ' A resampling failure returns 1000099 before the licence step.
            If bRet = False Then
                giResampleRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag

            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' The licence step acts on the resampled output.
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oRasterA.CloseDataset()

            ' As in the clip functions, the success branch evaluates ComputeStatsAndClose inside
            ' an empty If.
            If bRet = True Then
                If oRasterB.ComputeStatsAndClose = True Then
                End If
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after a full run.
            giResampleRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(2653), False)
            giResampleRaster = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Creates sRasterOut over the envelope given as envXMin, envYMin, envXMax, envYMax, with every
    ''' cell set to constValue through FillAllCells. There is no input dataset, so FINISH has
    ''' nothing to close besides the output.
    ''' </summary>
    Public Function giCreateConstantRaster(ByVal sRasterOut As String, _
                                         ByVal sDataType As String, ByVal dCellSize As Double, ByVal constValue As Single, _
                                  ByVal envXMin As Double, ByVal envYMin As Double, _
                                  ByVal envXMax As Double, ByVal envYMax As Double, _
                                  ByVal bP As Boolean, ByVal hW As Integer) As Integer

        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noData As Double
        Dim oExtent As clsExtent
        Dim oRasterB As clsRaster
        Dim laDataType As DataType
        Dim bButtonValue As Boolean
        Dim bTest As Boolean
        ' Path: choose cell type and nodata from sDataType, create a new raster over the envelope,
        ' pass the index-table gate, fill every cell with constValue, apply the licence step, then
        ' compute statistics and close.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the constant raster window.
                hFileName.titleText = EmbeddedResources.LoadResString(2686)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            ' sDataType is lower-cased before comparison, so the resource keys must be lower case
            ' to match. Two different keys both select Int32.
            Select Case LCase(sDataType)
                Case EmbeddedResources.LoadResString(1238) 'Byte
                    laDataType = DataType.GDT_Byte
                    ' Byte has no negative range, so its nodata is the top value 255. Every other
                    ' type uses its minimum, for example -32768 for Int16.
                    noData = Byte.MaxValue
                Case EmbeddedResources.LoadResString(1247) 'Int16
                    laDataType = DataType.GDT_Int16
                    noData = Int16.MinValue
                Case EmbeddedResources.LoadResString(2761) ' 32 bit
                    laDataType = DataType.GDT_Int32
                    noData = Int32.MinValue
                Case EmbeddedResources.LoadResString(1258) ' 32 bit integer
                    laDataType = DataType.GDT_Int32
                    noData = Int32.MinValue
                Case EmbeddedResources.LoadResString(2776) ' 32 bit float
                    laDataType = DataType.GDT_Float32
                    noData = Single.MinValue
                ' Float64 uses Double.MinValue, the lowest Double, as nodata.
                Case EmbeddedResources.LoadResString(1280) '64 bit double
                    laDataType = DataType.GDT_Float64
                    noData = Double.MinValue

                ' An unrecognised type name is logged and returns 1000099 before any file is
                ' created.
                Case Else
                    ' Logged with the same second resource the Catch uses for this function, so
                    ' both entries share one tag.
                    Call LogWriter.ETR_WriteLogEntry(EmbeddedResources.LoadResString(2787), EmbeddedResources.LoadResString(2830), False)
                    giCreateConstantRaster = 1000099
                    Exit Try
            End Select

            ' The envelope is used as given and is not checked for minimum below maximum.
            oExtent = New clsExtent(envXMin, envXMax, envYMin, envYMax)
            ' The output object is created only after a cell type has been chosen.
            oRasterB = New clsRaster()
            ' createRaster takes the name, the literal 1, the extent, cell size, type, an empty
            ' string and the nodata value. No template raster is involved.
            bRet = oRasterB.createRaster(sRasterOut, 1, oExtent, dCellSize, _
                                        laDataType, String.Empty, noData)

            If bRet = False Then
                giCreateConstantRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            'Fill
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If

            ' constValue is a Single whatever cell type was chosen above.
            bRet = oRasterB.FillAllCells(constValue, hFileName)

            ' A failed fill returns 1000099 before the licence step.
            If bRet = False Then
                giCreateConstantRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag

            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' ETR_Test runs after the fill, so it sees the constant values.
            If bTest = False Then
                Call RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            If bRet = True Then
                ' Statistics are computed over the filled cells as the output is closed.
                Call oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    Call oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giCreateConstantRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(2830), False)
            giCreateConstantRaster = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Creates sRasterOut over the given envelope with cells filled by FillRandomInRange between
    ''' minValue and maxValue. The integer type is picked automatically and not supplied by the
    ''' caller.
    ''' </summary>
    Public Function giCreateRandomRaster(ByVal sRasterOut As String, ByVal dCellSize As Double, _
                                         ByVal minValue As Integer, ByVal maxValue As Integer, _
                                         ByVal envXMin As Double, ByVal envYMin As Double, _
                                         ByVal envXMax As Double, ByVal envYMax As Double, _
                                         ByVal bP As Boolean, ByVal hW As Integer) As Integer

        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noData As Double
        Dim oExtent As clsExtent
        Dim oRasterB As clsRaster
        Dim laDataType As DataType
        Dim bTest As Boolean
        Dim bButtonValue As Boolean
        ' Holds the type name chosen from the value range. Unlike giCreateConstantRaster, no type
        ' name is taken from the caller.
        Dim DataTypeFixed As String

        ' Path: pick Int16 or Int32 from the requested range, map it to a cell type and nodata,
        ' create the raster over the envelope, pass the index-table gate, fill with random values
        ' in range, apply the licence step, then close.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the random raster window.
                hFileName.titleText = EmbeddedResources.LoadResString(2875)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If

            ' The cell type is chosen from the requested range. Both bounds must lie strictly
            ' inside the Int16 range to get Int16, so minValue -100 with maxValue 500 gives Int16,
            ' while maxValue 32767 or minValue -32768 gives Int32. The strict lower bound keeps
            ' minValue above the Int16 nodata value -32768.
            If minValue > Int16.MinValue And maxValue < Int16.MaxValue Then
                ' Chosen when both bounds lie strictly inside the Int16 range. For example,
                ' minValue 0 and maxValue 255 select this branch.
                DataTypeFixed = EmbeddedResources.LoadResString(1247)
            Else
                ' Any range touching or leaving the Int16 limits falls here. For example, maxValue
                ' 40000 selects Int32.
                DataTypeFixed = EmbeddedResources.LoadResString(1258)
            End If
            ' DataTypeFixed holds one of two resource strings set just above, and LCase is applied
            ' before matching against the resource keys.
            Select Case LCase(DataTypeFixed)
                Case EmbeddedResources.LoadResString(1238) 'Byte
                    laDataType = DataType.GDT_Byte
                    noData = Byte.MaxValue
                Case EmbeddedResources.LoadResString(1247) 'Int16
                    laDataType = DataType.GDT_Int16
                    noData = Int16.MinValue
                Case EmbeddedResources.LoadResString(1258) ' 32 bit integer
                    laDataType = DataType.GDT_Int32
                    noData = Int32.MinValue
                Case EmbeddedResources.LoadResString(1267) 'Float32
                    laDataType = DataType.GDT_Float32
                    noData = Single.MinValue
                Case EmbeddedResources.LoadResString(1280) 'Float64
                    laDataType = DataType.GDT_Float64
                    noData = Double.MinValue
            End Select

            ' Same extent ordering as giCreateConstantRaster, with the caller's yMin and xMax
            ' swapped into clsExtent's order.
            oExtent = New clsExtent(envXMin, envXMax, envYMin, envYMax)
            oRasterB = New clsRaster()
            ' The same createRaster call as giCreateConstantRaster, with the type and nodata
            ' chosen from the range.
            bRet = oRasterB.createRaster(sRasterOut, 1, oExtent, dCellSize, _
                                        laDataType, String.Empty, noData)

            If bRet = False Then
                giCreateRandomRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            'Fill
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If

            ' The range is passed as received, with no check that minValue is not above maxValue.
            bRet = oRasterB.FillRandomInRange(minValue, maxValue, hFileName)

            ' A failed fill returns 1000099 before the licence step.
            If bRet = False Then
                giCreateRandomRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag

            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' ETR_Test runs on the filled output.
            If bTest = False Then
                Call RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            If bRet = True Then
                ' Statistics are computed over the random values as the output is closed.
                Call oRasterB.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    Call oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giCreateRandomRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(2946), False)
            giCreateRandomRaster = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Euclidean distance from the features of sLayerIn, on a Float32 grid derived from the layer
    ''' at dCellSize.
    ''' </summary>
    Public Function giEucledeanDistance(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal dCellSize As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oExtent As clsExtent
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the source layer without fields, create a Float32 grid from its bounds, pass
        ' the index-table gate, run ETR_EuclideanDistance, apply the licence step, then finalise
        ' the layer and close the output.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the distance window.
                hFileName.titleText = EmbeddedResources.LoadResString(2987)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, String.Empty, String.Empty)


            ' The output is fixed to Float32 with Single.MinValue as nodata, since no value field
            ' is involved.
            laDataType = DataType.GDT_Float32
            noDataValue = Single.MinValue

            ' No extent option exists, so the distance grid spans the layer's own bounds.
            oExtent = Nothing

            'OUPUT WRITE
            '1) Create output raster
            oRasterA = New clsRaster()
            ' The grid is derived from the layer's bounds at dCellSize, with the
            ' AddHalfCellAtLowEdges setting read at call time.
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellSize, noDataValue, laDataType, oExtent, LogWriter.AddHalfCellAtLowEdges())
            If bRet = False Then
                giEucledeanDistance = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' Only the layer, the output and the window are passed to ETR_EuclideanDistance.
            bRet = DistanceTools.ETR_EuclideanDistance(oLayerA, oRasterA, hFileName)
            If bRet = False Then
                giEucledeanDistance = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step follows a successful distance computation.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' Statistics on the distance output are computed after the layer is finalised.
            If bRet = True Then
                oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giEucledeanDistance = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(3054), False)
            giEucledeanDistance = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Euclidean direction from the features of sLayerIn. The output setup is the same as for
    ''' giEucledeanDistance.
    ''' </summary>
    Public Function giEucledeanDirection(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal dCellSize As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oExtent As clsExtent
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: same setup as giEucledeanDistance, with ETR_EuclideanDirection as the processing
        ' step.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the direction window.
                hFileName.titleText = EmbeddedResources.LoadResString(3093)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, String.Empty, String.Empty)


            ' Float32 with Single.MinValue as nodata, the same fixed choice as the distance
            ' function.
            laDataType = DataType.GDT_Float32
            noDataValue = Single.MinValue

            oExtent = Nothing

            'OUPUT WRITE
            '1) Create output raster
            oRasterA = New clsRaster()
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellSize, noDataValue, laDataType, oExtent, LogWriter.AddHalfCellAtLowEdges())
            If bRet = False Then
                giEucledeanDirection = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' The layer, the output and the window are the only inputs to the direction
            ' calculation.
            bRet = DistanceTools.ETR_EuclideanDirection(oLayerA, oRasterA, hFileName)
            If bRet = False Then
                giEucledeanDirection = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step acts on the direction output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' Statistics are computed on the direction output after the layer is finalised.
            If bRet = True Then
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giEucledeanDirection = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(3162), False)
            giEucledeanDirection = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Euclidean allocation from sLayerIn. Cells carry sValueField values, so the cell type follows
    ''' that field's type.
    ''' </summary>
    Public Function giEucledeanAllocation(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal dCellSize As Double, ByVal sValueField As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oExtent As clsExtent
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the source layer with sValueField, take the output type from that field,
        ' create the grid from the layer bounds, pass the index-table gate, run
        ' ETR_EuclideanAllocation, apply the licence step, then finalise and close.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the allocation window.
                hFileName.titleText = EmbeddedResources.LoadResString(3203)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, sValueField, String.Empty)

            'get the input datatype => the user decide the final output dataype
            laDataType = oLayerA.getDataType(sValueField)
            ' Same type-to-nodata rule as giFeaturesToRaster. GDT_Unknown returns 1000099, and
            ' other unlisted types keep nodata 0.
            Select Case laDataType
                ' As in giFeaturesToRaster, this exit happens before any output is created.
                Case DataType.GDT_Unknown
                    giEucledeanAllocation = 1000099
                    Exit Try
                Case DataType.GDT_Float32
                    noDataValue = Single.MinValue
                Case DataType.GDT_Int16
                    noDataValue = Int16.MinValue
                Case DataType.GDT_Int32
                    noDataValue = Int32.MinValue
            End Select

            oExtent = Nothing

            'OUPUT WRITE
            '1) Create output raster
            oRasterA = New clsRaster()
            ' The output type here follows the value field, unlike the distance and direction
            ' functions, which fix Float32.
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellSize, noDataValue, laDataType, oExtent, LogWriter.AddHalfCellAtLowEdges())
            If bRet = False Then
                giEucledeanAllocation = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' Only the layer and the output go in. The value field chosen above reaches
            ' ETR_EuclideanAllocation through oLayerA.
            bRet = DistanceTools.ETR_EuclideanAllocation(oLayerA, oRasterA, hFileName)
            If bRet = False Then
                giEucledeanAllocation = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step acts on the allocation output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' Statistics are computed in the field-derived cell type as the output is closed.
            If bRet = True Then
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giEucledeanAllocation = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(3274), False)
            giEucledeanAllocation = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Cost-distance surface from the features of sLayerIn over sCostRaster, limited by dCutOff in
    ''' CostDistanceModule.ETR_CostDistanceRaster.
    ''' </summary>
    Public Function giCostDistRaster(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal sCostRaster As String, ByVal dCutOff As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oRasterCost As clsRaster
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the source layer and the cost raster, reject non-positive costs, create a
        ' Float32 output on the cost grid, pass the index-table gate, run ETR_CostDistanceRaster,
        ' apply the licence step, then close everything.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the cost distance window.
                hFileName.titleText = EmbeddedResources.LoadResString(3317)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, String.Empty, String.Empty)

            ' The cost raster is opened right after the layer, because its minimum is checked
            ' before anything is created.
            oRasterCost = New clsRaster(sCostRaster)

            Dim dMinCost As Double
            ' getMinValue is read before any output exists, so a rejected cost surface leaves no
            ' new file. For example, a minimum of -1 is rejected, while 0.5 passes.
            dMinCost = oRasterCost.getMinValue()
            ' Zero or negative costs are rejected before any output is created. A cost raster
            ' whose minimum is 0 is logged and returns 1000099.
            If dMinCost <= 0 Then
                ' The rejection is logged with its own message resource before returning 1000099.
                Call LogWriter.ETR_WriteLogEntry(EmbeddedResources.LoadResString(3374), EmbeddedResources.LoadResString(3481), False)
                giCostDistRaster = 1000099
                Exit Try
            End If

            oRasterA = New clsRaster()
            ' Float32 output, independent of the cost raster's cell type.
            laDataType = DataType.GDT_Float32
            noDataValue = Single.MinValue
            ' The output takes its grid from the cost raster rather than from the layer, as a
            ' single Float32 band with Single.MinValue as nodata.
            bRet = oRasterA.createFromRaster(sRasterOut, oRasterCost, 1, noDataValue, laDataType)
            If bRet = False Then
                giCostDistRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' dCutOff is forwarded unchanged. The cost raster is passed as its own argument, in
            ' addition to serving as the template for oRasterA.
            bRet = CostDistanceModule.ETR_CostDistanceRaster(oLayerA, oRasterA, oRasterCost, dCutOff, hFileName)
            If bRet = False Then
                giCostDistRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step acts on the cost distance output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()
            ' The cost raster is closed only after processing, since ETR_CostDistanceRaster reads
            ' it.
            oRasterCost.CloseDataset()

            ' The layer and cost raster are released just above, so only the output is still open
            ' here.
            If bRet = True Then
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giCostDistRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(3508), False)
            giCostDistRaster = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Cost allocation from sLayerIn over sCostRaster. Output cells carry sValueField values, so
    ''' the cell type is sized from the largest of them.
    ''' </summary>
    Public Function giCostAllocRaster(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal sCostRaster As String, ByVal dCutOff As Double, ByVal sValueField As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oRasterCost As clsRaster
        Dim oRasterA As clsRaster
        Dim laDataType As DataType
        Dim iMaxValue As Integer
        Dim bButtonValue As Boolean

        ' Path: open the source layer with sValueField, read its largest value, open the cost
        ' raster, size the output type from that maximum, create the output on the cost grid, pass
        ' the index-table gate, run ETR_CostAllocationRaster, then close.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the cost allocation window.
                hFileName.titleText = EmbeddedResources.LoadResString(3541)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, sValueField, String.Empty)
            ' The largest value is stored in an Integer, so the type decision below works on a
            ' whole number.
            iMaxValue = oLayerA.getMaxFieldValue(sValueField)

            ' Unlike giCostDistRaster, no minimum-cost check is made on this cost raster.
            oRasterCost = New clsRaster(sCostRaster)

            oRasterA = New clsRaster()
            ' The largest value-field value picks the output type. 32766 gives Int16, while 32767
            ' (Int16.MaxValue) or more gives Int32. Only the maximum is consulted.
            If iMaxValue >= Int16.MaxValue Then
                laDataType = DataType.GDT_Int32
                noDataValue = Int32.MinValue
            Else
                laDataType = DataType.GDT_Int16
                noDataValue = Int16.MinValue
            End If
            ' As in giCostDistRaster, the output grid comes from the cost raster.
            bRet = oRasterA.createFromRaster(sRasterOut, oRasterCost, 1, noDataValue, laDataType)
            ' Creation failure on the cost grid returns 1000099 without a log entry.
            If bRet = False Then
                giCostAllocRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' dCutOff is forwarded unchanged, with the cost raster passed alongside the output it
            ' shaped.
            bRet = CostDistanceModule.ETR_CostAllocationRaster(oLayerA, oRasterA, oRasterCost, dCutOff, hFileName)
            If bRet = False Then
                giCostAllocRaster = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step acts on the allocation output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()
            oRasterCost.CloseDataset()

            ' Statistics are computed in the chosen integer type after the layer is finalised and
            ' the cost raster closed.
            If bRet = True Then
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after cleanup.
            giCostAllocRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(3602), False)
            giCostAllocRaster = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Cost distance from sources alone. The layer is opened with sWeightField as its value field,
    ''' and the output is always Float32.
    ''' </summary>
    Public Function giCostDistSource(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal sWeightField As String, ByVal dCellsize As Double, ByVal dCutOff As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the source layer with sWeightField as its value field, create a Float32 grid
        ' from the layer bounds, pass the index-table gate, run ETR_CostDistanceSource with
        ' dCutOff, apply the licence step, then finalise and close.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for this window.
                hFileName.titleText = EmbeddedResources.LoadResString(3637)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, sWeightField, String.Empty)


            ' Float32 is used regardless of sWeightField's type.
            laDataType = DataType.GDT_Float32
            noDataValue = Single.MinValue

            ' No cost raster is involved, so the grid comes from the layer at dCellsize rather
            ' than from a template.
            oRasterA = New clsRaster()
            ' Nothing is passed directly as the extent, so there is no custom-extent option here.
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellsize, noDataValue, laDataType, Nothing, LogWriter.AddHalfCellAtLowEdges())
            If bRet = False Then
                giCostDistSource = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' Only dCutOff is forwarded besides the layer, the output and the window. sWeightField
            ' reaches the routine as oLayerA's value field.
            bRet = CostDistanceModule.ETR_CostDistanceSource(oLayerA, oRasterA, dCutOff, hFileName)
            If bRet = False Then
                giCostDistSource = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step acts on the cost distance output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' Statistics are computed after the layer is finalised.
            If bRet = True Then
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giCostDistSource = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(3708), False)
            giCostDistSource = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Cost allocation from sources without a cost raster. The grid comes from the layer at
    ''' dCellsize, and sWeightField and dCutOff reach only ETR_CostAllocationSource.
    ''' </summary>
    Public Function giCostAllocSource(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal sValueField As String, ByVal sWeightField As String, ByVal dCellsize As Double, ByVal dCutOff As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim iMaxValue As Integer
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the source layer with sValueField, size an integer output type from its
        ' maximum, create the grid from the layer bounds, pass the index-table gate, run
        ' ETR_CostAllocationSource with the weight field, then finalise and close.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for this window.
                hFileName.titleText = EmbeddedResources.LoadResString(3741)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, sValueField, String.Empty)
            ' The maximum value of the allocation field decides between Int16 and Int32 below.
            iMaxValue = oLayerA.getMaxFieldValue(sValueField)

            ' Same boundary as giCostAllocRaster. A maximum below 32767 gives Int16 with nodata
            ' -32768, and anything else gives Int32.
            If iMaxValue < Int16.MaxValue Then
                laDataType = DataType.GDT_Int16
                noDataValue = Int16.MinValue
            Else
                laDataType = DataType.GDT_Int32
                noDataValue = Int32.MinValue
            End If
            ' The grid comes from the layer at dCellsize, as in giCostDistSource.
            oRasterA = New clsRaster()
            ' Nothing as extent lets createFromLayer decide the output bounds from the layer.
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellsize, noDataValue, laDataType, Nothing, LogWriter.AddHalfCellAtLowEdges())
            If bRet = False Then
                giCostAllocSource = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' sWeightField is passed by name here, while sValueField was given to clsLayer, so the
            ' two fields reach the routine by different routes.
            bRet = CostDistanceModule.ETR_CostAllocationSource(oLayerA, oRasterA, sWeightField, dCutOff, hFileName)
            If bRet = False Then
                giCostAllocSource = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step acts on the allocation output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' Statistics are computed in the chosen integer type as the output is closed.
            If bRet = True Then
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after cleanup.
            giCostAllocSource = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(3816), False)
            giCostAllocSource = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Weighted Voronoi surface from sLayerIn. Cells hold value-field values, and weights come from
    ''' sWeightField in RasterConversions.ETR_WeightedVoronoi.
    ''' </summary>
    Public Function giWeightedVoronoi(ByVal sLayerIn As String, ByVal sRasterOut As String, ByVal sValueField As String, ByVal sWeightField As String, ByVal dCellsize As Double, ByVal dCutOff As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim iMaxValue As Integer
        Dim oRasterA As clsRaster
        Dim laDataType As DataType

        Dim bButtonValue As Boolean

        ' Path: open the site layer with sValueField, size an integer output type from its
        ' maximum, create the grid from the layer bounds, pass the index-table gate, run
        ' ETR_WeightedVoronoi with the weight field and cutoff, then finalise and close.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the weighted Voronoi window.
                hFileName.titleText = EmbeddedResources.LoadResString(3851)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerIn, sValueField, String.Empty)
            ' The largest site value drives the Int16/Int32 choice just below.
            iMaxValue = oLayerA.getMaxFieldValue(sValueField)

            ' Same Int16/Int32 choice as the allocation functions, driven by the largest
            ' sValueField value.
            If iMaxValue < Int16.MaxValue Then
                laDataType = DataType.GDT_Int16
                noDataValue = Int16.MinValue
            Else
                laDataType = DataType.GDT_Int32
                noDataValue = Int32.MinValue
            End If
            ' The grid comes from the layer's bounds at dCellsize, with no cost raster or extent
            ' argument.
            oRasterA = New clsRaster()
            bRet = oRasterA.createFromLayer(sRasterOut, oLayerA.hLayer, _
                                            1, dCellsize, noDataValue, laDataType, Nothing, LogWriter.AddHalfCellAtLowEdges())
            If bRet = False Then
                giWeightedVoronoi = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' sWeightField and dCutOff are forwarded as given, the same way giCostAllocSource
            ' forwards them.
            bRet = RasterConversions.ETR_WeightedVoronoi(oLayerA, oRasterA, sWeightField, dCutOff, hFileName)
            If bRet = False Then
                giWeightedVoronoi = 1000099
                Exit Try
            End If

            '3) Set the license flag
            Dim bTest As Boolean
            Dim iTest As Integer
            ' The licence step acts on the Voronoi output.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            oLayerA.finalise()

            ' Statistics are computed after the layer is finalised.
            If bRet = True Then
                oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If

                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after cleanup.
            giWeightedVoronoi = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(3914), False)
            giWeightedVoronoi = 1000098
        End Try
    End Function

#Region "Conversions"
    ''' <summary>
    ''' Builds sLayerOut from the features of sLayerIn and sRasterIn, using sample spacing dSample.
    ''' The output is a vector layer, so there is no raster statistics step and no licence step.
    ''' </summary>
    Public Function giFeaturesTo3DRaster(ByVal sLayerIn As String, ByVal sRasterIn As String, ByVal sLayerOut As String, ByVal dSample As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oLayerA As clsLayer
        Dim oLayerB As clsLayer
        Dim oRasterA As clsRaster
        Dim bButtonValue As Boolean

        ' Path: open the feature layer and the raster, create sLayerOut from the layer, pass the
        ' index-table gate, run ETR_FeaturesTo3DRaster with dSample, then close the raster and
        ' finalise both layers.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for this window. Its step label is shared with the contour and
                ' statistics functions.
                hFileName.titleText = EmbeddedResources.LoadResString(3949)

                hFileName.initStep(EmbeddedResources.LoadResString(603), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(603), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read Raster
            oLayerA = New clsLayer(sLayerIn, String.Empty, String.Empty)
            ' The raster is opened before the output layer is created, so both inputs are ready
            ' for processing.
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output layer
            oLayerB = New clsLayer()
            ' This uses createFromLayer, whereas the statistics functions use createFromLayerCopy.
            bRet = oLayerB.createFromLayer(sLayerOut, oLayerA)
            ' A failed layer creation returns 1000099 before the gate.
            If bRet = False Then
                giFeaturesTo3DRaster = 1000099
                Exit Try
            End If

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' dSample goes through unchanged. oLayerA and oRasterA are the inputs, and oLayerB is
            ' the destination.
            bRet = RasterConversions.ETR_FeaturesTo3DRaster(oLayerA, oRasterA, oLayerB, dSample, hFileName)
            If bRet = False Then
                giFeaturesTo3DRaster = 1000099
                Exit Try
            End If

            'FINISH
            oRasterA.CloseDataset()
            ' The input layer and the output layer are both finalised here, after the raster is
            ' closed.
            oLayerA.finalise()
            oLayerB.finalise()

            ' Without a licence step or statistics, the status reflects only the processing
            ' result.
            If bRet = True Then
                iRet = -1
            Else
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after both layers are finalised.
            giFeaturesTo3DRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(4008), False)
            giFeaturesTo3DRaster = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Map-algebra entry point. Up to four optional input rasters are evaluated with sExpression
    ''' into outRasName by RasterCalculator.ETR_CalcRasters, and no output raster object is created
    ''' here.
    ''' </summary>
    Public Function giCalcRasters(ByVal sRasNameA As String, ByVal sRasNameB As String, ByVal sRasNameC As String, ByVal sRasNameD As String, ByVal outRasName As String, ByVal sExpression As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean

        Dim bButtonValue As Boolean

        ' Path: open each named operand raster, pass the index-table gate, run ETR_CalcRasters
        ' with the expression and output name, close the operands, then return the status.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the map-algebra window.
                hFileName.titleText = EmbeddedResources.LoadResString(4049)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            Dim oRasterA As clsRaster
            ' Each operand slot starts as Nothing on every call, so a slot left unnamed never
            ' refers to a raster opened earlier.
            oRasterA = Nothing
            ' An empty name leaves that slot as Nothing, so unused operands are passed as Nothing
            ' in the same position.
            If sRasNameA <> String.Empty Then
                oRasterA = New clsRaster(sRasNameA)
            End If

            Dim oRasterB As clsRaster
            oRasterB = Nothing
            If sRasNameB <> String.Empty Then
                oRasterB = New clsRaster(sRasNameB)
            End If

            Dim oRasterC As clsRaster
            oRasterC = Nothing
            If sRasNameC <> String.Empty Then
                oRasterC = New clsRaster(sRasNameC)
            End If
            Dim oRasterD As clsRaster
            oRasterD = Nothing
            If sRasNameD <> String.Empty Then
                oRasterD = New clsRaster(sRasNameD)
            End If

            ' The gate runs after all named operands are open and before the expression is
            ' evaluated.
            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            '2) Process
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' The three trailing False flags are passed unchanged. There is no licence step in
            ' this function.
            bRet = RasterCalculator.ETR_CalcRasters(outRasName, oRasterA, oRasterB, oRasterC, oRasterD, _
                                    sExpression, hFileName, False, False, False)
            ' The inputs are closed right after the calculation and before bRet is checked, so
            ' they are released on both success and failure.
            If oRasterA Is Nothing = False Then
                oRasterA.CloseDataset()
            End If
            If oRasterB Is Nothing = False Then
                oRasterB.CloseDataset()
            End If
            If oRasterC Is Nothing = False Then
                oRasterC.CloseDataset()
            End If
            If oRasterD Is Nothing = False Then
                oRasterD.CloseDataset()
            End If

            ' No output statistics are computed here, so the status depends only on
            ' ETR_CalcRasters.
            If bRet = True Then
                iRet = -1
            Else
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' Returns -1 after the operands are closed.
            giCalcRasters = iRet

        Catch eError As System.Exception

            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(4114), False)
            giCalcRasters = 1000098
        End Try
    End Function

    ''' <summary>
    ''' Traces contours from sRasterIn into the layer named sLayerOut. baseC, contInt, iSmooth and
    ''' bZ are passed unchanged to ContourGenerator.ETR_RasterToContours. Processing uses a
    ''' temporary copy of the raster, never the input itself.
    ''' </summary>
    Public Function giRasterToContours(ByVal sRasterIn As String, ByVal sLayerOut As String, ByVal baseC As Double, ByVal contInt As Double, ByVal iSmooth As Integer, ByVal bZ As Boolean, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oLayerA As clsLayer
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        ' sDirTmp and sFileName are joined into sFileTmpName, the path of the working copy.
        Dim sDirTmp As String, sFileName As String
        Dim sFileTmpName As String
        Dim bButtonValue As Boolean

        ' Set before the Try so the Finally block can test it even when an exception occurs before
        ' the temporary copy is created.
        oRasterB = Nothing
        ' Path: open the target layer and the input raster, copy the raster to a temporary file,
        ' apply the licence step to the copy, pass the index-table gate, trace contours from the
        ' copy into the layer, then close and finalise while Finally removes the copy.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the contour tracing window.
                hFileName.titleText = EmbeddedResources.LoadResString(4141)

                hFileName.initStep(EmbeddedResources.LoadResString(603), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(603), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            'INPUT READ
            '1) Read layer
            oLayerA = New clsLayer(sLayerOut, String.Empty, String.Empty)

            '2) Read the raster
            oRasterA = New clsRaster(sRasterIn)

            'Work on a temporary copy of the raster
            sDirTmp = LogWriter.giGetTmpDir()
            ' The generated name comes from ETR_GetTempRasterName, given a resource prefix and an
            ' empty second argument.
            sFileName = RasterFileTools.ETR_GetTempRasterName(EmbeddedResources.LoadResString(4208), String.Empty)

            ' The temporary path is the temp directory, a separator taken from resources, and a
            ' generated file name, joined in that order.
            sFileTmpName = sDirTmp & EmbeddedResources.LoadResString(4235) & sFileName
            ' The clsRaster object is created before the copy, so Finally has an object to close
            ' and delete even when the copy fails.
            oRasterB = New clsRaster()
            ' All later steps read oRasterB, the copy, and not oRasterA.
            bRet = oRasterB.copyFromRaster(sFileTmpName, oRasterA)
            ' A failed copy returns 1000099. oRasterB already exists as an object, so the Finally
            ' block still calls CloseDataset and deleteRaster on it.
            If bRet = False Then
                giRasterToContours = 1000099
                Exit Try
            End If


            Dim bTest As Boolean

            ' In this function the licence step comes before processing and is applied to the
            ' temporary copy, so contours are traced from the copy after any ETR_Test treatment.
            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' The licence decision is made before the gate here, while most other functions make
            ' it after processing.
            If bTest = False Then
                Call RasterAlgorithms.ETR_Test(oRasterB)
            End If

            ' The index-table gate follows the licence step in this function. An exit here still
            ' passes through Finally.
            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            'Call generation
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' oLayerA, opened from sLayerOut with the same constructor used for inputs, receives
            ' the generated contours.
            bRet = ContourGenerator.ETR_RasterToContours(oRasterB, oLayerA, baseC, contInt, iSmooth, bZ, hFileName)
            If bRet = False Then
                giRasterToContours = 1000099
                Exit Try
            End If

            ' Only the input raster is closed here. The temporary copy is handled in Finally,
            ' after the return value is set.
            oRasterA.CloseDataset()
            'FINISH
            Call oLayerA.finalise()

            ' Success is the only way to reach this point without an Exit Try, so -1 is recorded
            ' before the window closes.
            If bRet = True Then
                iRet = -1
            Else
                Call LogWriter.ETR_WriteLogEntry(EmbeddedResources.LoadResString(4238), EmbeddedResources.LoadResString(4285), False)
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If


            GC.Collect()
            ' The status is set before Finally runs, and the Finally block does not change it.
            giRasterToContours = iRet
        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(4285), False)
            ' Even on this exception path, Finally then closes and deletes the temporary copy.
            giRasterToContours = 1000098
        Finally
            ' Runs on every exit, including exceptions and the early Exit Try paths, so the
            ' temporary working copy is closed and deleted whatever happened. The empty If blocks
            ' only evaluate the calls.
            If oRasterB Is Nothing = False Then
                ' CloseDataset comes before deleteRaster, so the copy is closed when deleteRaster
                ' runs.
                If oRasterB.CloseDataset Then
                End If
                ' Deletes the temporary file named sFileTmpName, leaving sRasterIn untouched.
                If oRasterB.deleteRaster Then
                End If
            End If
        End Try
    End Function

#End Region
#Region "Surface Functions"

    ''' <summary>
    ''' Viewshed of the points in sLayerIn over the surface sRasterIn. sOffsetFieldName is opened as
    ''' the layer's value field, and the remaining numbers go to ETR_ViewshedRaster unchanged.
    ''' </summary>
    Public Function giViewshedRaster(ByVal sLayerIn As String, ByVal sRasterIn As String, ByVal sRasterOut As String, ByVal sOffsetFieldName As String, ByVal dOffB As Double, ByVal bCurv As Boolean, ByVal dRetraction As Double, ByVal dRadio As Double, ByVal dCutOff As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim noDataValue As Double
        Dim oLayerA As clsLayer
        Dim oRasterA As clsRaster
        Dim oRasterB As clsRaster
        Dim laDataType As DataType
        Dim bButtonValue As Boolean

        ' Path: open the observer layer with the offset field and the surface, create an Int16
        ' output on the surface grid, pass the index-table gate, run ETR_ViewshedRaster, apply the
        ' licence step, then close and finish.
        Try
            If bP = True Then

                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the viewshed window.
                hFileName.titleText = EmbeddedResources.LoadResString(4322)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            ' Declared before the inputs are opened, and used only after processing.
            Dim bTest As Boolean
            Dim iTest As Integer

            'INPUT READ
            '1) Read the point layer
            oLayerA = New clsLayer(sLayerIn, sOffsetFieldName, String.Empty)

            '2) Read the raster
            oRasterA = New clsRaster(sRasterIn)

            'OUPUT WRITE
            '1) Create output raster
            oRasterB = New clsRaster()
            ' Visibility output is Int16 on the input grid, with nodata -32768.
            laDataType = DataType.GDT_Int16
            ' Int16 nodata takes -32768, so output cells stay distinct from nodata only within
            ' -32767..32767.
            noDataValue = Int16.MinValue
            ' The output shares the surface grid, so each visibility cell aligns with an elevation
            ' cell.
            bRet = oRasterB.createFromRaster(sRasterOut, oRasterA, 1, noDataValue, laDataType)
            If bRet = False Then
                giViewshedRaster = 1000099
                Exit Try
            End If

            '4) Check the licence

            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            'Call the processing
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' dOffB, bCurv, dRetraction, dRadio and dCutOff are all forwarded unchanged. The
            ' offset field reaches the routine through oLayerA's value field.
            bRet = ViewshedAnalysis.ETR_ViewshedRaster(oLayerA, oRasterA, oRasterB, dOffB, bCurv, dRetraction, dRadio, dCutOff, hFileName)
            If bRet = False Then
                giViewshedRaster = 1000099
                Exit Try
            End If

            '5) Set the license flag

            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' The licence step acts on the visibility output.
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterB)
            End If

            'FINISH
            oLayerA.finalise()
            oRasterA.CloseDataset()

            ' The layer is finalised and the surface closed before the output's statistics are
            ' computed.
            If bRet = True Then
                If oRasterB.ComputeStatsAndClose = True Then
                End If
                iRet = -1
            Else
                If oRasterB Is Nothing = False Then
                    oRasterB.ComputeStatsAndClose()
                    Call oRasterB.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after cleanup.
            giViewshedRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(4383), False)
            giViewshedRaster = 1000098
        End Try
    End Function
    ''' <summary>
    ''' Creates sRasterOut at dCellSize covering the TIN's bounding box and fills it with
    ''' ETR_TinToRaster.
    ''' </summary>
    Public Function giTinToRaster(ByVal sInTinName As String, ByVal sRasterOut As String, ByVal dCellSize As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer

        Dim hFileName As frmRun = Nothing
        Dim iRet As Integer
        Dim bRet As Boolean
        Dim oTinIn As clsTin

        ' Path: read the TIN, create a Float32 raster over its bounding box at dCellSize, pass the
        ' index-table gate, run ETR_TinToRaster, apply the licence step, then compute statistics
        ' and close.
        Try
            If bP = True Then
                Dim x As Integer
                Dim y As Integer

                Call LogWriter.GetCentredFormPosition(hW, x, y)
                hFileName = New frmRun
                hFileName.Left = x
                hFileName.Top = y
                ' Title resource for the TIN conversion window.
                hFileName.titleText = EmbeddedResources.LoadResString(4416)

                hFileName.initStep(EmbeddedResources.LoadResString(376), "", 0, 2, 1)
                hFileName.Show()
                System.Windows.Forms.Application.DoEvents()
            End If
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(376), EmbeddedResources.LoadResString(407), 1)
                hFileName.Refresh()
                System.Windows.Forms.Application.DoEvents()
            End If


            ' Declared inside the Try, next to the steps that use them.
            Dim bTest As Boolean
            Dim iTest As Integer

            'INPUT READ
            '1) Read the input tin

            oTinIn = New clsTin
            ' The bRet from readTin is checked before the TIN bounds are used.
            bRet = oTinIn.readTin(sInTinName, hFileName)
            ' A failed read returns 1000099 before any raster is created.
            If bRet = False Then
                giTinToRaster = 1000099
                Exit Try
            End If

            ' In VB.NET this Dim gives all four bounds the Double type.
            Dim minX, maxX, minY, maxY As Double
            minX = oTinIn.xMin
            maxX = oTinIn.xMax
            minY = oTinIn.yMin
            maxY = oTinIn.yMax

            Dim oExtent As clsExtent
            ' The output extent is the TIN bounding box, passed as xMin, xMax, yMin, yMax.
            oExtent = New clsExtent(minX, maxX, minY, maxY)

            Dim laDataType As DataType
            ' Float32 is fixed here, whatever the TIN's values are.
            laDataType = DataType.GDT_Float32
            Dim noDataValue As Double
            noDataValue = Single.MinValue
            'OUPUT WRITE
            '1) Create output raster
            Dim oRasterA As clsRaster
            oRasterA = New clsRaster()
            ' A new Float32 raster with Single.MinValue as nodata. It is declared inside the Try,
            ' so the Catch cannot reach it.
            bRet = oRasterA.createRaster(sRasterOut, 1, oExtent, dCellSize, laDataType, String.Empty, noDataValue)
            ' Creation failure returns 1000099 before the gate.
            If bRet = False Then
                giTinToRaster = 1000099
                Exit Try
            End If

            '4) Check the licence


            AppConstants.RefreshIndexTable()
            If 2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10 Then
                Dim bButtonValue As Boolean
                bButtonValue = RasterFileTools.GeneralTerminateProcess(EmbeddedResources.LoadResString(494), hFileName)
                Exit Try
            End If

            'Call the processing
            If hFileName Is Nothing = False Then
                hFileName.updateProgress(EmbeddedResources.LoadResString(515), EmbeddedResources.LoadResString(407), 1)
            End If
            ' The TIN object and the new raster are passed together. The raster's extent already
            ' equals the TIN bounds.
            bRet = RasterAlgorithms.ETR_TinToRaster(oTinIn, oRasterA, hFileName)
            If bRet = False Then
                giTinToRaster = 1000099
                Exit Try
            End If

            '5) Set the license flag

            bTest = AppConstants.giCheckLicense(AppConstants.giGetLicenseState())
            ' The licence step acts on the rasterised TIN.
            If bTest = False Then
                iTest = RasterAlgorithms.ETR_Test(oRasterA)
            End If

            'FINISH
            If bRet = True Then
                ' FINISH here closes only oRasterA. No CloseDataset or finalise is called on
                ' oTinIn.
                Call oRasterA.ComputeStatsAndClose()
                iRet = -1
            Else
                If oRasterA Is Nothing = False Then
                    Call oRasterA.ComputeStatsAndClose()
                    Call oRasterA.deleteRaster()
                End If
                iRet = 1000099
            End If

            If bP = True Then
                hFileName.Close()
                hFileName.Dispose()
            End If

            GC.Collect()
            ' Returns -1 after cleanup.
            giTinToRaster = iRet

        Catch eError As System.Exception
            Call LogWriter.ETR_WriteLogEntry(eError.Message & LogWriter.GetStringFromStackTrace(), EmbeddedResources.LoadResString(4483), False)
            giTinToRaster = 1000098
        End Try
    End Function

#End Region
End Module
End Namespace
