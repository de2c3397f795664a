' Wraps a set of hydrologic raster operations (flow direction, flow accumulation, outlet
' extraction, stream rasters, stream order, stream links, stream-to-feature conversion and
' pour-point snapping) as public ETSCore methods. Each method checks its inputs and then hands the
' work to a matching ModuleFlags2.App* call. Every method keeps the same order: clear the shared
' ArcGisHelpers error state, reject null inputs, require the SecondaryIndexes sum to equal 10, add
' the Spatial Analyst environment, refuse an output that already exists, then delegate. The
' delegate fills sErrorMsg by reference, and one exit label per method logs either an error or a
' success entry followed by a separator line. Exceptions are caught and logged, so callers learn
' of any failure only through a Nothing result.
Imports ESRI.ArcGIS.Geodatabase
Imports RasterTools
Imports FenlaNia.ETStringConstants

Namespace FenlaNia
Partial Public Class ETSCore
#Region " FenlaNia Functions Hydrologic Modeling "

    ''' <summary>
    '''     Runs the Dinf analysis and generates a flowdirection grid.
    ''' </summary>
    Public Function FlowDirectionDinf(ByRef demRasterDataset As IRasterDataset2, sOutRaster As String) _
        As IRasterDataset2
        ' Tag written with every log entry of this method; it is a literal, not taken from the
        ' method itself, so it has to be kept in step by hand if the method is renamed.
        Dim sFxnName As String = "FlowDirectionDinf"
        ' Stays Nothing unless AppFlowDirectionDinf hands back a dataset; the exit label relies on
        ' that to choose between the error entry and the success entry.
        Dim flowDirDinfDS As IRasterDataset2 = Nothing
        ' Filled either by the checks below or, by reference, by AppFlowDirectionDinf; its text is
        ' what the failure entry at the exit label reports.
        Dim sErrorMsg As String = String.Empty

        Try
            ' Resets the error state held by ArcGisHelpers before any work, so that state reflects
            ' only this call.
            ArcGisHelpers.ClearError()

            ' Validate request and inputs
            'Check the FE and the spatial analyst extension.
            If demRasterDataset Is Nothing Then
                ' A missing DEM is logged with the null-object message and returns at once; this
                ' path does not pass through the exit label, so no separator line follows it.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            End If

            ' The run goes ahead only when twice the entry at index 5 plus the entries at indexes
            ' 2 and 9 add up to exactly 10. On any other sum the method returns Nothing straight
            ' away: sErrorMsg is set, but the exit label is skipped, so this branch writes nothing
            ' to the log.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.CALSINIT_SPATIALANALYST)
                Return Nothing
            End If

            ' Asks LookupTables2 to add the Spatial Analyst environment to the map; a False result
            ' ends the call the same way as the check above, returning Nothing without a log
            ' entry.
            If Not LookupTables2.ET_AddExtensionToMap(LookupTables2.GetSpatialAnalystEnvironment()) Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.SPATIALANALYST_DISABLED)
                Return Nothing
            End If

            ' Validate the input files.
            Dim sDirName As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFileExt As String = String.Empty
            Dim bIfExists As Boolean = False
            ' Splits sOutRaster into directory, file name and extension through the ByRef
            ' arguments and sets bIfExists when a raster of that name is already present.
            Dim sRasterName As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sDirName, sFileName, sFileExt, bIfExists, True)
            If bIfExists = True Then
                sErrorMsg = enumstrings(str.OUPUTGRID_EXISTS)
                ' An existing output is not overwritten: control jumps to the exit label with
                ' flowDirDinfDS still Nothing, so the call ends in the error branch with the
                ' output-exists message.
                GoTo FlowDirectionDinf_Function_Exit
            End If

            ' Process: Flow Direction
            flowDirDinfDS = ModuleFlags2.AppFlowDirectionDinf(demRasterDataset, sOutRaster, sErrorMsg)

' Both the normal path and the output-exists jump land here. The branch depends on the result
' alone, so if the delegate returns Nothing without setting sErrorMsg, the error entry is written
' with an empty reason.
FlowDirectionDinf_Function_Exit:
            If flowDirDinfDS Is Nothing Then
                ' Error entry is the version string, then the error prefix, then the reason; the
                ' separator written after it closes this call's block in the log.
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & sErrorMsg, sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return Nothing
            Else
                ' Success entry carries no detail beyond the success text and a newline, tagged
                ' with sFxnName.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SUCCESSFULL) & enumstrings(str.NEWLINE), sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return flowDirDinfDS
            End If

        Catch ex As Exception
            ' Any exception ends the call with Nothing, the same result as a refused or failed
            ' run, and its message is written to the log.
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & ex.ToString(), sFxnName, True)
            Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''     Runs the D8 analysis and generates a flowaccumulation grid.
    ''' </summary>
    Public Function FlowAccumulationD8(ByRef flowDirRasterDataset As IRasterDataset2, sOutRaster As String) _
        As IRasterDataset2
        ' Unlike FlowDirectionDinf, this tag includes the parentheses, so log entries from the two
        ' methods differ in form.
        Dim sFxnName As String = "FlowAccumulationD8()"
        Dim flowAccumDS As IRasterDataset2 = Nothing
        Dim sErrorMsg As String = String.Empty

        Try
            ArcGisHelpers.ClearError()

            ' Validate request and inputs
            'Check the FE and the spatial analyst extension.
            If flowDirRasterDataset Is Nothing Then
                ' Only the flow direction input is tested for Nothing; sOutRaster is passed on as
                ' given apart from the existence check below.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            End If

            ' Same weighted-sum gate as in FlowDirectionDinf; a mismatch returns Nothing with no
            ' log entry.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.CALSINIT_SPATIALANALYST)
                Return Nothing
            End If

            ' The environment is added on every call, not once per session, so each wrapper in
            ' this region can run on its own in any order.
            If Not LookupTables2.ET_AddExtensionToMap(LookupTables2.GetSpatialAnalystEnvironment()) Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.SPATIALANALYST_DISABLED)
                Return Nothing
            End If

            ' Validate the input files.
            Dim sDirName As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFileExt As String = String.Empty
            Dim bIfExists As Boolean = False
            ' Same name parsing as in FlowDirectionDinf; only the existence flag decides whether
            ' the run continues.
            Dim sRasterName As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sDirName, sFileName, sFileExt, bIfExists, True)
            If bIfExists = True Then
                sErrorMsg = enumstrings(str.OUPUTGRID_EXISTS)
                ' Skips the delegate and reaches the error branch with flowAccumDS still Nothing.
                GoTo FlowAccumulation_Function_Exit
            End If

            ' Process: Flow Accumulation
            flowAccumDS = ModuleFlags2.AppFlowAccumulationD8(flowDirRasterDataset, sOutRaster, sErrorMsg)

' Reached after AppFlowAccumulationD8 returns or after the output-exists jump; flowAccumDS alone
' decides the outcome.
FlowAccumulation_Function_Exit:
            If flowAccumDS Is Nothing Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & sErrorMsg, sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SUCCESSFULL) & enumstrings(str.NEWLINE), sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return flowAccumDS
            End If

        Catch ex As Exception
            ' An exception raised anywhere in the Try block, including inside
            ' AppFlowAccumulationD8, is logged with its full ToString text and becomes a Nothing
            ' result.
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & ex.ToString(), sFxnName, True)
            Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    '''     Returns a raster representing the flow accumulation from a given Dinf flow direction raster.
    ''' </summary>
    Public Function FlowAccumulationDinf(ByRef dinfFlowDirRaster As IRasterDataset2, sOutRaster As String,
                                         Optional ByVal iThreshhold As Integer = 0,
                                         Optional ByRef d8FlowDirRaster As IRasterDataset2 = Nothing) As IRasterDataset2
        ' Shares the label name and log layout of FlowAccumulationD8 but reports under its own
        ' tag.
        Dim sFxnName As String = "FlowAccumulationDinf()"
        Dim flowAccumDS As IRasterDataset2 = Nothing
        Dim sErrorMsg As String = String.Empty

        Try
            ArcGisHelpers.ClearError()

            ' Validate request and inputs
            'Check the FE and the spatial analyst extension.
            If dinfFlowDirRaster Is Nothing Then
                ' Only the Dinf flow direction raster is required. d8FlowDirRaster may stay
                ' Nothing and is handed on unchecked, as is iThreshhold, which defaults to 0.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            End If

            ' Same weighted-sum gate; on a mismatch the call returns Nothing before any output
            ' check.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.CALSINIT_SPATIALANALYST)
                Return Nothing
            End If

            If Not LookupTables2.ET_AddExtensionToMap(LookupTables2.GetSpatialAnalystEnvironment()) Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.SPATIALANALYST_DISABLED)
                Return Nothing
            End If

            ' Validate the input files.
            Dim sDirName As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFileExt As String = String.Empty
            Dim bIfExists As Boolean = False
            ' Existence is tested on the raster path before AppFlowAccumulationDinf sees it, so an
            ' existing output is never handed to the delegate.
            Dim sRasterName As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sDirName, sFileName, sFileExt, bIfExists, True)
            If bIfExists = True Then
                sErrorMsg = enumstrings(str.OUPUTGRID_EXISTS)
                ' The label name matches the one in FlowAccumulationD8; VB labels are scoped to
                ' their method, so the two do not clash.
                GoTo FlowAccumulation_Function_Exit
            End If

            ' Process: Flow Accumulation
            flowAccumDS = ModuleFlags2.AppFlowAccumulationDinf(dinfFlowDirRaster, sOutRaster, iThreshhold, d8FlowDirRaster,
                                                               sErrorMsg)

' The result test covers both the normal path and the output-exists jump, exactly as in the other
' wrappers.
FlowAccumulation_Function_Exit:
            If flowAccumDS Is Nothing Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & sErrorMsg, sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SUCCESSFULL) & enumstrings(str.NEWLINE), sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return flowAccumDS
            End If

        Catch ex As Exception
            ' A caught exception is logged with the version prefix, so entries from different
            ' builds can be told apart in one log.
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & ex.ToString(), sFxnName, True)
            Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''     Returns a point feature that represents watershed outlets for each sink from a given flow direction raster.
    ''' </summary>
    Public Function ExtractOutlets(ByRef flowDirRasterDataset As IRasterDataset2, sOutFName As String) As IFeatureClass
        ' The output of this method is a feature class, not a raster, so its existence check below
        ' uses a file test instead of the raster-name parser.
        Dim sFxnName As String = "ExtractOutlets"
        Dim outFeatureClass As IFeatureClass = Nothing
        Dim sErrorMsg As String = String.Empty

        Try
            ArcGisHelpers.ClearError()

            ' Validate request and inputs
            'Check the FE and the spatial analyst extension.
            If flowDirRasterDataset Is Nothing Then
                ' A missing flow direction raster returns Nothing after a single log entry and no
                ' separator line.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            End If

            ' Same weighted-sum gate; nothing is logged when it refuses the run.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.CALSINIT_SPATIALANALYST)
                Return Nothing
            End If

            ' The Spatial Analyst environment must be added before AppExtractOutlets is called; a
            ' failure here returns Nothing.
            If Not LookupTables2.ET_AddExtensionToMap(LookupTables2.GetSpatialAnalystEnvironment()) Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.SPATIALANALYST_DISABLED)
                Return Nothing
            End If

            ' Validate the input files.
            If FieldConverter.ET_FileExist(sOutFName) Then
                ' An existing sOutFName, checked with FieldConverter.ET_FileExist, is reported
                ' with the same output-exists message that the raster wrappers use.
                sErrorMsg = enumstrings(str.OUPUTGRID_EXISTS)
                GoTo ExtractOutlets_Function_Exit
            End If

            ' Process
            outFeatureClass = ModuleFlags2.AppExtractOutlets(flowDirRasterDataset, sOutFName, sErrorMsg)

' outFeatureClass is still Nothing after the jump, so the error branch reports the output-exists
' reason.
ExtractOutlets_Function_Exit:
            ' Success is judged only by AppExtractOutlets returning a feature class; its contents
            ' are not inspected here.
            If outFeatureClass Is Nothing Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & sErrorMsg, sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SUCCESSFULL) & enumstrings(str.NEWLINE), sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return outFeatureClass
            End If

        Catch ex As Exception
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & ex.ToString(), sFxnName, True)
            Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    '''     Returns a raster that is the stream representation of a given flowAccumulationRaster and threshhold value.
    ''' </summary>
    Public Function CreateStreamRaster(ByRef flowAccumRaster As IRasterDataset2, sOutRaster As String,
                                       dThreshhold As Double) As IRasterDataset2
        ' Takes an accumulation raster and a threshold and returns a new raster built by
        ' AppCreateStreamRaster.
        Dim sFxnName As String = "CreateStreamRaster"
        ' Remains Nothing on the output-exists jump, which sends the exit label to the error
        ' branch.
        Dim outRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMsg As String = String.Empty

        Try
            ArcGisHelpers.ClearError()

            ' Validate request and inputs
            'Check the FE and the spatial analyst extension.
            If flowAccumRaster Is Nothing Then
                ' Only flowAccumRaster is checked; dThreshhold goes to AppCreateStreamRaster
                ' untested, so zero or negative values are left to the delegate.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            End If

            ' Same weighted-sum gate; a mismatch returns Nothing without a log entry.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.CALSINIT_SPATIALANALYST)
                Return Nothing
            End If

            If Not LookupTables2.ET_AddExtensionToMap(LookupTables2.GetSpatialAnalystEnvironment()) Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.SPATIALANALYST_DISABLED)
                Return Nothing
            End If

            ' Validate the input files.
            Dim sDirName As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFileExt As String = String.Empty
            Dim bIfExists As Boolean = False
            ' A name already in use sets bIfExists and blocks the run before any raster is
            ' written.
            Dim sRasterName As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sDirName, sFileName, sFileExt, bIfExists, True)
            If bIfExists = True Then
                sErrorMsg = enumstrings(str.OUPUTGRID_EXISTS)
                ' Jumps past the delegate so that the existing raster is left untouched.
                GoTo CreateStreamRaster_Function_Exit
            End If

            ' Process:
            outRasterDataset = ModuleFlags2.AppCreateStreamRaster(flowAccumRaster, sOutRaster, dThreshhold, _
                                                                  sErrorMsg)

' Shared exit for the delegate result and the output-exists jump; either one ends in exactly one
' error or success entry and one separator.
CreateStreamRaster_Function_Exit:
            If outRasterDataset Is Nothing Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & sErrorMsg, sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SUCCESSFULL) & enumstrings(str.NEWLINE), sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return outRasterDataset
            End If

        Catch ex As Exception
            ' Exceptions are converted to a logged Nothing result, so callers must test the return
            ' value rather than catch.
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & ex.ToString(), sFxnName, True)
            Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''     Generates Strahler stream order numbers on a raster.
    ''' </summary>
    Public Function StrahlerStreamOrder(ByRef streamRaster As IRasterDataset2, ByRef flowDirD8Raster As IRasterDataset2,
                                        sOutRaster As String) As IRasterDataset2
        ' Requires two inputs, a stream raster and a D8 flow direction raster, and passes both to
        ' AppStrahlerStreamOrder.
        Dim sFxnName As String = "StrahlerStreamOrder"
        Dim outRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMsg As String = String.Empty

        Try
            ArcGisHelpers.ClearError()

            ' Validate request and inputs
            'Check the FE and the spatial analyst extension.
            If streamRaster Is Nothing Then
                ' Either input missing writes the same null-object message, so the log does not
                ' say which of the two was absent.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            ElseIf flowDirD8Raster Is Nothing Then
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            End If

            ' Same weighted-sum gate; the null checks above run first, so a null input is reported
            ' even when this gate would refuse the run.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.CALSINIT_SPATIALANALYST)
                Return Nothing
            End If

            If Not LookupTables2.ET_AddExtensionToMap(LookupTables2.GetSpatialAnalystEnvironment()) Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.SPATIALANALYST_DISABLED)
                Return Nothing
            End If

            ' Validate the input files.
            Dim sDirName As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFileExt As String = String.Empty
            Dim bIfExists As Boolean = False
            ' Same name parsing and existence test as in the other raster wrappers.
            Dim sRasterName As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sDirName, sFileName, sFileExt, bIfExists, True)
            If bIfExists = True Then
                sErrorMsg = enumstrings(str.OUPUTGRID_EXISTS)
                GoTo StrahlerStreamOrder_Function_Exit
            End If

            ' Process:
            outRasterDataset = ModuleFlags2.AppStrahlerStreamOrder(streamRaster, flowDirD8Raster, sOutRaster, _
                                                                   sErrorMsg)

' outRasterDataset decides the branch; an empty sErrorMsg from the delegate still yields an error
' entry, only without a reason.
StrahlerStreamOrder_Function_Exit:
            If outRasterDataset Is Nothing Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & sErrorMsg, sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SUCCESSFULL) & enumstrings(str.NEWLINE), sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return outRasterDataset
            End If

        Catch ex As Exception
            ' The exception text and a separator are logged before the Nothing result is returned.
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & ex.ToString(), sFxnName, True)
            Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''     Generates a raster with a unique value for each link from a stream raster.
    ''' </summary>
    Public Function StreamLink(ByRef streamRaster As IRasterDataset2, ByRef flowDirD8Raster As IRasterDataset2,
                               sOutRaster As String) As IRasterDataset2
        ' Same two-input pattern as StrahlerStreamOrder, delegating to AppStreamLink.
        Dim sFxnName As String = "StreamLink"
        Dim outRasterDataset As IRasterDataset2 = Nothing
        Dim sErrorMsg As String = String.Empty

        Try
            ArcGisHelpers.ClearError()

            ' Validate request and inputs
            'Check the FE and the spatial analyst extension.
            If streamRaster Is Nothing Then
                ' Both rasters are mandatory; each missing case returns Nothing after one log
                ' entry.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            ElseIf flowDirD8Raster Is Nothing Then
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            End If

            ' Same weighted-sum gate; a mismatch returns Nothing without a log entry.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.CALSINIT_SPATIALANALYST)
                Return Nothing
            End If

            If Not LookupTables2.ET_AddExtensionToMap(LookupTables2.GetSpatialAnalystEnvironment()) Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.SPATIALANALYST_DISABLED)
                Return Nothing
            End If

            ' Validate the input files.
            Dim sDirName As String = String.Empty
            Dim sFileName As String = String.Empty
            Dim sFileExt As String = String.Empty
            Dim bIfExists As Boolean = False
            ' Only the existence flag from the parser controls whether AppStreamLink runs.
            Dim sRasterName As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sDirName, sFileName, sFileExt, bIfExists, True)
            If bIfExists = True Then
                sErrorMsg = enumstrings(str.OUPUTGRID_EXISTS)
                GoTo StreamLink_Function_Exit
            End If

            ' Process:
            outRasterDataset = ModuleFlags2.AppStreamLink(streamRaster, flowDirD8Raster, sOutRaster, sErrorMsg)

' Reached after AppStreamLink or after the output-exists jump.
StreamLink_Function_Exit:
            If outRasterDataset Is Nothing Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & sErrorMsg, sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SUCCESSFULL) & enumstrings(str.NEWLINE), sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return outRasterDataset
            End If

        Catch ex As Exception
            ' Any exception becomes a logged Nothing result, matching the refused and failed
            ' paths.
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & ex.ToString(), sFxnName, True)
            Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts a stream raster, together with a D8 flow direction raster, into a feature class
    ''' through AppStreamRasterToFeatures. sOutNode is an optional second output name that defaults
    ''' to an empty string and is passed on as given.
    ''' </summary>
    Public Function StreamRasterToFeatures(ByRef streamRaster As IRasterDataset2, ByRef flowDirD8Raster As IRasterDataset2,
                                           sOutStream As String, Optional ByVal sOutNode As String = "") _
        As IFeatureClass
        Dim sFxnName As String = "StreamRasterToFeatures"
        Dim outStreamFC As IFeatureClass = Nothing
        Dim sErrorMsg As String = String.Empty

        Try
            ArcGisHelpers.ClearError()

            ' Validate request and inputs
            'Check the FE and the spatial analyst extension.
            If streamRaster Is Nothing Then
                ' Either raster missing ends the call with the same null-object message.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            ElseIf flowDirD8Raster Is Nothing Then
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            End If

            ' Same weighted-sum gate; a refusal here is not logged.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.CALSINIT_SPATIALANALYST)
                Return Nothing
            End If

            ' The Spatial Analyst environment is added before the delegate runs; a False result
            ' ends the call.
            If Not LookupTables2.ET_AddExtensionToMap(LookupTables2.GetSpatialAnalystEnvironment()) Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.SPATIALANALYST_DISABLED)
                Return Nothing
            End If

            ' Validate the input files.
            If FieldConverter.ET_FileExist(sOutStream) Then
                ' Only sOutStream is tested for an existing file; sOutNode is not checked here, so
                ' a clash on that name is left to the delegate.
                sErrorMsg = enumstrings(str.OUPUTGRID_EXISTS)
                ' The label name differs from the method name; it is the target of this jump only.
                GoTo StreamLinkRasterToFeatures_Function_Exit
            End If

            ' Process:
            outStreamFC = ModuleFlags2.AppStreamRasterToFeatures(streamRaster, flowDirD8Raster, sOutStream, sOutNode,
                                                                 sErrorMsg)

' outStreamFC alone selects the branch, as in the other wrappers.
StreamLinkRasterToFeatures_Function_Exit:
            If outStreamFC Is Nothing Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & sErrorMsg, sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SUCCESSFULL) & enumstrings(str.NEWLINE), sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return outStreamFC
            End If

        Catch ex As Exception
            ' A caught exception is logged in full and turned into a Nothing result.
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & ex.ToString(), sFxnName, True)
            Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the points of inFeatureClass, snapRasterDataset, the chosen snap option and dDistance
    ''' to AppSnapPourPoints, which creates the feature class named sOutFeature.
    ''' </summary>
    Public Function SnapPourPoints(ByRef inFeatureClass As IFeatureClass, ByRef snapRasterDataset As IRasterDataset2,
                                   sOutFeature As String, snapOption As String, dDistance As Double) As IFeatureClass
        ' This tag differs from the method name, so log entries from this method appear under
        ' SnapPourPoints_Core.
        Dim sFxnName As String = "SnapPourPoints_Core"
        Dim outFeatureClass As IFeatureClass = Nothing
        Dim sErrorMsg As String = String.Empty

        Try
            ArcGisHelpers.ClearError()

            ' Validate request and inputs
            'Check the FE and the spatial analyst extension.
            If inFeatureClass Is Nothing Then
                ' A null feature class is logged with the same null-object message used for
                ' rasters.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            ElseIf ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Point" Then
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NOTPOINTCOVERAGE), sFxnName, True)
                Return Nothing
            ElseIf snapRasterDataset Is Nothing Then
                ' The snap raster is checked last, so a null raster is reported only after the
                ' point input has passed.
                Call LogFile.ET_WriteLogEntry(enumstrings(str.NULLOBJECT_IRASTERDATASET), sFxnName, True)
                Return Nothing
            End If

            Dim sType As String = String.Empty
            ' snapOption is lowercased before it is compared with the three snap constants, and
            ' that lowercased text, not the caller's original, is what AppSnapPourPoints receives
            ' as sType. Any other value is logged and refused before the gate and extension checks
            ' run.
            Select Case LCase(snapOption)
                Case enumstrings(str.SNAP_BY_ACCUMULATION)
                    sType = LCase(snapOption)
                Case enumstrings(str.SNAP_BY_FLOWDIRECTION)
                    sType = LCase(snapOption)
                Case enumstrings(str.SNAP_BY_SLOPE)
                    sType = LCase(snapOption)
                Case Else
                    Call LogFile.ET_WriteLogEntry(enumstrings(str.SNAPPINGOPTIONOPTIONERROR), sFxnName, True)
                    Return Nothing
            End Select

            ' The gate comes after option validation, so a bad snap option is reported even when
            ' this check would also refuse the run.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.CALSINIT_SPATIALANALYST)
                Return Nothing
            End If

            If Not LookupTables2.ET_AddExtensionToMap(LookupTables2.GetSpatialAnalystEnvironment()) Then
                Dim bSuccess As Boolean = ArcGisHelpers.GetCurrentExtensionState("")
                sErrorMsg = enumstrings(str.SPATIALANALYST_DISABLED)
                Return Nothing
            End If

            ' Validate the input files.
            Dim bIfExists As Boolean = FieldConverter.ET_FileExist(sOutFeature)
            ' Unlike the raster wrappers, bIfExists here comes straight from
            ' FieldConverter.ET_FileExist on sOutFeature rather than from the raster-name parser.
            If bIfExists = True Then
                sErrorMsg = enumstrings(str.OUPUTGRID_EXISTS)
                GoTo SnapPourPoints_Function_Exit
            End If

            ' Process
            outFeatureClass = ModuleFlags2.AppSnapPourPoints(inFeatureClass, snapRasterDataset, sOutFeature, sType,
                                                             dDistance, sErrorMsg)

' A Nothing result from AppSnapPourPoints and the output-exists jump both end in the error branch.
SnapPourPoints_Function_Exit:
            If outFeatureClass Is Nothing Then
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & sErrorMsg, sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return Nothing
            Else
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SUCCESSFULL) & enumstrings(str.NEWLINE), sFxnName, True)
                Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
                Return outFeatureClass
            End If

        Catch ex As Exception
            ' Exceptions from validation or from AppSnapPourPoints are logged and end the call
            ' with Nothing.
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & enumstrings(str.ERRORSTR) & ex.ToString(), sFxnName, True)
            Call LogFile.ET_WriteLogEntry(enumstrings(str.SEPARATORLINE), enumstrings(str.NORMAL), False)
            Return Nothing
        End Try
    End Function

#End Region
End Class
End Namespace
