#Region "Imports statements"

Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports Hydrology

#End Region

Namespace DormeRia
''' <summary>
''' Public entry points for the hydrology tools. Each one opens its inputs, creates its outputs,
''' runs one routine and closes the datasets. Every function returns -1 on success, 0 when the
''' IndexTableB check fails, 1000099 when output creation or the routine fails, and 1000098 when an
''' exception is caught and logged.
''' </summary>
Public Module gCommon_H

#Region "ETR_NoFlowAreas"
    ''' <summary>
    ''' Writes a GDT_Int16 raster built from sRasterIn. bP shows the progress form; hW is passed
    ''' only to ETR_FormScreenPosition to place that form.
    ''' </summary>
    Public Function giNoFlowAreas(sRasterIn As String, sRasterOut As String, _
                                        bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        ' Exceptions from any step are caught below and logged with a timestamp. They are reported
        ' as 1000098 rather than rethrown, so callers must check the return value.
        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                ' The form exists only when bP is True. Every later progress call tests fRunP for
                ' Nothing, so the work runs the same with or without it.
                fRunP = New frmRun
                ' iLeft and iTop come back from ETR_FormScreenPosition and become the form's Left and
                ' Top.
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_NoFlowAreas"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                ' DoEvents lets the form paint before the long-running work blocks the UI thread.
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                ' Refresh followed by DoEvents is needed for the new stage text to show while the
                ' thread is busy.
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rInP As New clsRaster(sRasterIn)
            Dim rOutP As New clsRaster

            ' The output raster is created before the IndexTableB check and before any work. A
            ' creation failure therefore returns 1000099 without running the routine.
            If (rOutP.createFromRaster(sRasterOut, rInP, DataType.GDT_Int16) = False) Then _
                Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            ' The check passes only when 2 * IndexTableB(5) + IndexTableB(2) + IndexTableB(9)
            ' equals exactly 10. For example, 4, 1 and 1 give 8 + 1 + 1 = 10. Any other total
            ' reports resource string 494 and returns 0, and by then the output file has already
            ' been created.
            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            ' The progress stage only advances after the check has passed.
            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_NoFlowAreas() to do the actual work

            Dim iErr As Integer = RasterFlowTools.ETR_NoFlowAreas(rInP, rOutP, fRunP)

            'Check file list

            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then RasterAlgorithms.ETR_Test(rOutP)

            'Is there an early exit?

            If (iErr < 0) Then
                rInP.CloseDataset()
                rOutP.CloseDataset()
                rOutP.deleteRaster()
                If (fRunP IsNot Nothing) Then
                    fRunP.Close()
                    fRunP.Dispose()
                End If
                Return 1000099
            End If

            'Close the raster layers, ready to display

            rInP.ComputeStatsAndClose()

            ' A positive result from ETR_NoFlowAreas is success only if computing statistics and
            ' closing also succeeds. Zero closes the dataset without statistics and is still
            ' success. A negative result has already returned 1000099.
            If (iErr > 0) Then
                If (rOutP.ComputeStatsAndClose() = True) Then
                    iRet = -1
                Else
                    iRet = 1000099
                End If
            ElseIf (iErr = 0) Then
                ' No statistics are computed on this path; the dataset is only closed.
                rOutP.CloseDataset()
                iRet = -1
            Else
                If (rOutP IsNot Nothing) Then
                    rOutP.ComputeStatsAndClose()
                    rOutP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            ' Forces a collection so the dropped raster and layer wrappers are collected before
            ' the function returns.
            GC.Collect()

            Return iRet

        Catch ex As Exception

            ' The log entry is tagged with the tool name so failures can be traced per tool.
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_NoFlowAreas", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_FillDepressions"
    ''' <summary>
    ''' Fills depressions in sRasterIn and writes the result to sRasterOut. The caller contract and
    ''' return codes are the same as giNoFlowAreas.
    ''' </summary>
    Public Function giFillDepressions(sRasterIn As String, sRasterOut As String, _
                            bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_FillDepressions"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rInP As New clsRaster(sRasterIn)
            Dim rOutP As New clsRaster

            ' The output is GDT_Float32 rather than integer, so filled elevations keep their
            ' fractional values.
            If (rOutP.createFromRaster(sRasterOut, rInP, DataType.GDT_Float32) = False) Then _
                Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_FillDepressions to do the actual work

            Dim bOK As Boolean = RasterFlowTools.ETR_FillDepressions(rInP, rOutP, fRunP)

            ' A False result returns before the file-list check, after the datasets are closed.
            If (bOK = False) Then
                rInP.CloseDataset()
                rOutP.ComputeStatsAndClose()
                rOutP.deleteRaster()
                If (fRunP IsNot Nothing) Then
                    fRunP.Close()
                    fRunP.Dispose()
                End If
                Return 1000099
            End If

            'Check file list

            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then RasterAlgorithms.ETR_Test(rOutP)

            'Close the raster layers, not required to display

            rInP.ComputeStatsAndClose()

            If (bOK = True) Then
                rOutP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rOutP IsNot Nothing) Then
                    rOutP.ComputeStatsAndClose()
                    rOutP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_FillDepressions", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_FlowDirD8"
    ''' <summary>
    ''' Writes D8 flow directions from sRasterIn into a GDT_Int32 raster.
    ''' </summary>
    Public Function giFlowDirD8(sRasterIn As String, sRasterOut As String, _
                            bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_FlowDirD8"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rInP As New clsRaster(sRasterIn)
            Dim rOutP As New clsRaster
            Dim bGeo As Boolean = False
            Dim extExtent As clsExtent = rInP.getExtent

            ' Integer.MinValue is the lowest value a GDT_Int32 band can hold. If
            ' the data type changes, this value must be changed to fit the new type.
            If (rOutP.createFromRaster(sRasterOut, rInP, 1, Integer.MinValue, _
                                        DataType.GDT_Int32) = False) Then Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_FlowDirD8 to do the actual work

            Dim bOK As Boolean = D8FlowTools.ETR_FlowDirD8(rInP, rOutP, fRunP)

            If (bOK = False) Then Return 1000099

            'Check file list

            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then RasterAlgorithms.ETR_Test(rOutP)

            'Free memory and close the raster layers

            rInP.ComputeStatsAndClose()

            If (bOK = True) Then
                rOutP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rOutP IsNot Nothing) Then
                    rOutP.ComputeStatsAndClose()
                    rOutP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_FlowDirD8", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_FlowDirDinf"
    ''' <summary>
    ''' Writes D-infinity flow directions. Unlike the other tools, the output is created through the
    ''' extent overload with no explicit data type.
    ''' </summary>
    Public Function giFlowDirDinf(sRasterIn As String, sRasterOut As String, _
                            bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_FlowDirDinf"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rInP As New clsRaster(sRasterIn)
            Dim rOutP As New clsRaster
            Dim extExtent As clsExtent = rInP.getExtent
            Dim bGeo As Boolean = False

            ' extExtent is the input's own extent and bGeo is False. The output therefore covers
            ' the same area as sRasterIn.
            If (rOutP.createFromRaster(sRasterOut, rInP, extExtent, bGeo) = False) Then _
                Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_FlowDirDinf to do the actual work

            Dim bOK As Boolean = DinfFlow.ETR_FlowDirDinf(rInP, rOutP, fRunP)

            If (bOK = False) Then Return 1000099

            'Check file list

            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then RasterAlgorithms.ETR_Test(rOutP)

            'Close the raster layers, not required to display

            rInP.ComputeStatsAndClose()

            If (bOK = True) Then
                rOutP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rOutP IsNot Nothing) Then
                    rOutP.ComputeStatsAndClose()
                    rOutP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_FlowDirDinf", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_FlowAccD8"
    ''' <summary>
    ''' Writes D8 flow accumulation from sRasterIn into a GDT_Float32 raster.
    ''' </summary>
    Public Function giFlowAccD8(sRasterIn As String, sRasterOut As String, _
                            bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_FlowAccD8"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rInP As New clsRaster(sRasterIn)
            Dim rOutP As New clsRaster
            Dim bGeo As Boolean = False
            Dim extExtent As clsExtent = rInP.getExtent

            ' Single.MinValue is the lowest finite Single, which matches the GDT_Float32
            ' band type.
            If (rOutP.createFromRaster(sRasterOut, rInP, 1, Single.MinValue, _
                    DataType.GDT_Float32) = False) Then Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_FlowAccD8 to do the actual work

            Dim bOK As Boolean = D8FlowTools.ETR_FlowAccD8(rInP, rOutP, fRunP)

            If (bOK = False) Then Return 1000099

            'Check file list

            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then RasterAlgorithms.ETR_Test(rOutP)

            'Close the raster layers, not required to display

            rInP.ComputeStatsAndClose()

            If (bOK = True) Then
                rOutP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rOutP IsNot Nothing) Then
                    rOutP.ComputeStatsAndClose()
                    rOutP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_FlowAccD8", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_FlowAccDinf"
    ''' <summary>
    ''' Writes D-infinity flow accumulation. sRasterD8 is optional, and iThreshhold is used only
    ''' when a D8 raster is given.
    ''' </summary>
    Public Function giFlowAccDinf(sRasterIn As String, sRasterOut As String, _
                            iThreshhold As Integer, sRasterD8 As String, _
                            bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_FlowAccDinf"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim bOK As Boolean
            Dim rInP As New clsRaster(sRasterIn)
            Dim rInD8 As clsRaster

            ' An empty sRasterD8 leaves rInD8 as Nothing. That selects the plain ETR_FlowAccDinf
            ' call below instead of ETR_FlowAccDinfM.
            If (sRasterD8 = String.Empty) Then
                rInD8 = Nothing
            Else
                rInD8 = New clsRaster(sRasterD8)
            End If

            Dim rOutP As New clsRaster
            Dim bGeo As Boolean = False
            Dim extExtent As clsExtent = rInP.getExtent

            ' The value is the lowest finite Single, matching GDT_Float32, as in giFlowAccD8.
            If (rOutP.createFromRaster(sRasterOut, rInP, 1, Single.MinValue, _
                    DataType.GDT_Float32) = False) Then Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_FlowAccDinf() to do the actual work

            If (rInD8 Is Nothing) Then
                ' This is the only branch that runs without the D8 raster, and iThreshhold is
                ' ignored here.
                bOK = DinfFlow.ETR_FlowAccDinf(rInP, rOutP, fRunP)
            Else
                bOK = DinfFlow.ETR_FlowAccDinfM(rInP, rOutP, iThreshhold, rInD8, fRunP)
            End If

            If (bOK = False) Then Return 1000099

            'Check file list

            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then RasterAlgorithms.ETR_Test(rOutP)

            'Close the raster layers, not required to display

            rInP.ComputeStatsAndClose()
            If (rInD8 IsNot Nothing) Then rInD8.CloseDataset()

            If (bOK = True) Then
                rOutP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rOutP IsNot Nothing) Then
                    rOutP.ComputeStatsAndClose()
                    rOutP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_FlowAccDinf", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_ExtractOutlets"
    ''' <summary>
    ''' Writes outlet points from sRasterIn to the vector layer sLayerOut. Any temporary raster made
    ''' here is deleted in the Finally block, even after an exception.
    ''' </summary>
    Public Function giExtractOutlets(sRasterIn As String, sLayerOut As String, bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunPsg As frmRun = Nothing
        Dim rTemp As clsRaster = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunPsg = New frmRun
                fRunPsg.Left = iLeft : fRunPsg.Top = iTop
                fRunPsg.titleText = "ETR_ExtractOutlets"
                fRunPsg.initStep("Program Start", "", 0, 2, 1)
                fRunPsg.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunPsg) Is Nothing) Then
                fRunPsg.updateProgress("Program Start", "Command requested", 1)
                fRunPsg.Refresh() : Application.DoEvents()
            End If

            'Open raster layer and create output layer

            Dim rInP As New clsRaster(sRasterIn)
            Dim vOutP As New clsLayer(sLayerOut, String.Empty, String.Empty)

            ' When ETR_CheckList fails, the input is copied to a temporary raster and processed
            ' through ETR_Test. rInP is then reopened on that copy, so everything after this point
            ' reads the copy and not sRasterIn.
            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then

                'See if we are creating a temporary raster - workaround for using format other
                'than GTiff etc. (e.g. .img) which we are using for output

                Dim sTempPath As String = LogWriter.ETR_InstallPath
                ' The temporary name is placed under the install path's Temp folder, so that
                ' folder must exist and be writable.
                Dim sTempRaster As String = RasterFileTools.ETR_GetTempRasterName("tRas", String.Empty)
                Dim sTempName As String = sTempPath + "\Temp\" + sTempRaster

                'Copy input to GTiff

                rTemp = New clsRaster
                ' rTemp is assigned before the copy so that the Finally block can delete the file
                ' even if the copy or a later step throws.
                rTemp.copyFromRaster(sTempName, rInP)
                RasterAlgorithms.ETR_Test(rTemp)
                rTemp.ComputeStatsAndClose()

                'Now use temporary raster in place of input raster

                rInP.CloseDataset()
                rInP = New clsRaster(sTempName)
            End If

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunPsg)
                Return 0
            End If

            If (fRunPsg IsNot Nothing) Then _
                fRunPsg.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_ExtractOutlets() to do the actual work

            Dim bOK As Boolean = RasterHydrologyTools.ETR_ExtractOutlets(rInP, vOutP, fRunPsg)

            If (bOK = False) Then
                rInP.CloseDataset()
                vOutP.finalise()
                Return 1000099
            End If

            ' The input, which may be the temporary copy, is closed here. That happens before the
            ' Finally block deletes the temporary file.
            rInP.ComputeStatsAndClose()

            'Finish off by opening the output layer and setting up the default GIS environment
            'for an output point shapefile

            Dim oOutlet As Object = vOutP.finalise()

            If (bOK = True) Then
                giExtractOutlets = -1
            Else
                LogWriter.ETR_WriteLogEntry("Unable to create outlets layer", "ETR_ExtractOutlets", False)
                giExtractOutlets = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunPsg.Close()
                fRunPsg.Dispose()
            End If

            GC.Collect()

            Return giExtractOutlets

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_ExtractOutlets", False)
            Return 1000098

        Finally

            ' rTemp is set only on the temporary-copy path. When the file list passes, nothing is
            ' deleted.
            If (Not (rTemp Is Nothing)) Then
                rTemp.deleteRaster()
            End If

        End Try

    End Function
#End Region

#Region "ETR_CreateStreamRaster"
    ''' <summary>
    ''' Writes a GDT_Int32 stream raster from sRasterIn. dThreshhold is passed unchanged to
    ''' ETR_CreateStreamRaster.
    ''' </summary>
    Public Function giCreateStreamRaster(sRasterIn As String, sRasterOut As String, _
                                            dThreshhold As Double, bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_CreateStreamRaster"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (fRunP IsNot Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rInP As New clsRaster(sRasterIn)
            Dim rStream As New clsRaster
            Dim bGeo As Boolean = False
            Dim extExtent As clsExtent = rInP.getExtent

            ' Integer.MinValue fits the GDT_Int32 output type.
            If (rStream.createFromRaster(sRasterOut, rInP, 1, Integer.MinValue, _
                        DataType.GDT_Int32) = False) Then Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_CreateStreamRaster() to do the actual work

            Dim bOK As Boolean = RasterHydrologyTools.ETR_CreateStreamRaster(rInP, rStream, dThreshhold, fRunP)

            If (bOK = False) Then Return 1000099

            'Check file list

            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then RasterAlgorithms.ETR_Test(rStream)

            'Close the raster layers, not required to display

            rInP.ComputeStatsAndClose()

            If (bOK = True) Then
                rStream.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rStream IsNot Nothing) Then
                    rStream.ComputeStatsAndClose()
                    rStream.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_CreateStreamRaster", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_StrahlerStreamOrder"
    ''' <summary>
    ''' Writes Strahler stream order from a stream raster and a direction raster into a GDT_Int32
    ''' raster.
    ''' </summary>
    Public Function giStrahlerStreamOrder(streamRasterIn As String, dirRasterIn As String, _
                    sRasterOut As String, bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_StrahlerStreamOrder"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rStreamP As New clsRaster(streamRasterIn)
            Dim rDirP As New clsRaster(dirRasterIn)
            Dim rOutP As New clsRaster
            Dim bGeo As Boolean = False
            Dim extExtent As clsExtent = rStreamP.getExtent

            ' The output is modelled on the stream raster, not the direction raster. Both inputs
            ' are passed to the routine as they are.
            If (rOutP.createFromRaster(sRasterOut, rStreamP, 1, Integer.MinValue, _
                                    DataType.GDT_Int32) = False) Then Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_StrahlerStreamOrder to do the actual work

            Dim bOK As Boolean = RasterHydrologyTools.ETR_StrahlerStreamOrder(rStreamP, rDirP, rOutP, fRunP)

            If (bOK = False) Then Return 1000099

            'Check file list

            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then RasterAlgorithms.ETR_Test(rOutP)

            'Close the raster layers, not required to display

            rStreamP.ComputeStatsAndClose() : rDirP.ComputeStatsAndClose()

            If (bOK = True) Then
                rOutP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rOutP IsNot Nothing) Then
                    rOutP.ComputeStatsAndClose()
                    rOutP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_StrahlerStreamOrder", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_StreamLink"
    ''' <summary>
    ''' Writes stream links from a stream raster and a direction raster into a GDT_Int32 raster.
    ''' </summary>
    Public Function giStreamLink(streamRasterIn As String, dirRasterIn As String, _
                    sRasterOut As String, bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_StreamLink"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rStreamP As New clsRaster(streamRasterIn)
            Dim rDirP As New clsRaster(dirRasterIn)
            Dim rOutP As New clsRaster
            Dim bGeo As Boolean = False
            Dim extExtent As clsExtent = rStreamP.getExtent

            ' bOK here holds the result of creating the output. The routine's own result is kept
            ' separately in iErr.
            Dim bOK As Boolean = rOutP.createFromRaster(sRasterOut, rStreamP, 1, Integer.MinValue, _
                        DataType.GDT_Int32)

            If (bOK = False) Then Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_StreamLink to do the actual work

            Dim iErr As Integer = RasterHydrologyTools.ETR_StreamLink(rStreamP, rDirP, rOutP, fRunP)

            ' ETR_StreamLink reports success only with a positive value. Zero or a negative value
            ' returns 1000099.
            If (iErr <= 0) Then
                rStreamP.CloseDataset()
                rDirP.CloseDataset()
                rOutP.CloseDataset()
                rOutP.deleteRaster()
                If (fRunP IsNot Nothing) Then
                    fRunP.Close()
                    fRunP.Dispose()
                End If
                Return 1000099
            End If

            'Check file list

            If (AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList()) = False) Then RasterAlgorithms.ETR_Test(rOutP)

            'Close the raster layers, not required to display

            rStreamP.ComputeStatsAndClose() : rDirP.ComputeStatsAndClose()

            ' bOK is still the creation result, which was True to get this far.
            If (bOK = True) Then
                rOutP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rOutP IsNot Nothing) Then
                    rOutP.ComputeStatsAndClose()
                    rOutP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_StreamLink", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_StreamRasterToFeatures"
    ''' <summary>
    ''' Converts a stream raster to line features. The node point layer is written only when
    ''' sNodeOut is not empty.
    ''' </summary>
    Public Function giStreamRasterToFeatures(streamRasterIn As String, dirRasterIn As String, _
                        sStreamOut As String, sNodeOut As String, bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_StreamRasterToFeatures"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rStreamP As New clsRaster(streamRasterIn)
            Dim rDirP As New clsRaster(dirRasterIn)
            Dim vStreamOutP As New clsLayer(sStreamOut, String.Empty, String.Empty)
            Dim vNodeOutP As clsLayer = Nothing

            ' An empty sNodeOut leaves vNodeOutP as Nothing. It is passed to the routine that way
            ' and is not finalised below.
            If (sNodeOut <> String.Empty) Then
                vNodeOutP = New clsLayer(sNodeOut, String.Empty, String.Empty)
            End If

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_StreamRasterToFeatures to do the actual work

            Dim bOK As Boolean = RasterHydrologyTools.ETR_StreamRasterToFeatures(rStreamP, rDirP, vStreamOutP, vNodeOutP, fRunP)

            If (bOK = False) Then Return 1000099

            'Close the raster layers, not required to display

            rStreamP.ComputeStatsAndClose() : rDirP.ComputeStatsAndClose()

            'Finish off by opening the output layers and setting up the default GIS environment
            'for output line and point shapefiles

            Dim oLine As Object = vStreamOutP.finalise()

            ' Only a node layer that was opened gets finalised.
            If (vNodeOutP IsNot Nothing) Then
                Dim oPoint As Object = vNodeOutP.finalise()
            End If

            If (bOK = True) Then
                iRet = -1
            Else
                LogWriter.ETR_WriteLogEntry("Unable to create outlets layer", "ETR_StreamRasterToFeatures", False)
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            Dim sMsg As String = ex.Message + LogWriter.ETR_TimeStamp
            LogWriter.ETR_WriteLogEntry(sMsg, "ETR_StreamRasterToFeatures", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_SnapPourPoints"
    ''' <summary>
    ''' Copies the point layer sLayerIn to sLayerOut and snaps the copy against sRasterIn. sOption
    ''' and dDistance are passed unchanged to ETR_SnapPourPoints.
    ''' </summary>
    Public Function giSnapPourPoints(sLayerIn As String, sRasterIn As String, _
                                        sLayerOut As String, sOption As String, _
                                        dDistance As Double, _
                                        bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_SnapPourPoints"
                fRunP.initStep("Program Initialise", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Initialise", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and shapefile layers

            Dim iRet As Integer
            Dim lInP As New clsLayer(sLayerIn, String.Empty, String.Empty)
            Dim rInP As New clsRaster(sRasterIn)
            Dim lOutP As New clsLayer

            ' The input layer is never modified; all edits go to the copy.
            If (lOutP.createFromLayerCopy(sLayerOut, lInP) = False) Then _
                          Return 1000099

            ' Reading of the copied layer is reset so that feature iteration starts at the first
            ' feature.
            lOutP.hLayer.ResetReading()

            'Add field to shapefile to indicate whether snapped or not

            lOutP.addField("Failed", FieldType.OFTReal)

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_SnapPourPoints() to do the actual work to create the new shapefile

            Dim bOK As Boolean = RasterHydrologyTools.ETR_SnapPourPoints(rInP, lOutP, sOption, dDistance, fRunP)

            If (bOK = False) Then
                rInP.CloseDataset()
                lInP.finalise()
                lOutP.finalise()
                If (fRunP IsNot Nothing) Then
                    fRunP.Close()
                    fRunP.Dispose()
                End If
                Return 1000099
            End If

            'Close the raster layers, not required to display

            rInP.CloseDataset() : lInP.finalise() : Dim oOut As Object = lOutP.finalise()

            If (bOK = True) Then
                iRet = -1
            Else
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            Dim sMsg As String = ex.Message + LogWriter.ETR_TimeStamp
            ' Log entries from this tool are written under the name ETR_SnapPoints, not
            ' ETR_SnapPourPoints.
            LogWriter.ETR_WriteLogEntry(sMsg, "ETR_SnapPoints", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_Watershed"
    ''' <summary>
    ''' Writes a GDT_Int32 watershed raster from sRasterIn. The outlet layer and its field name are
    ''' optional.
    ''' </summary>
    Public Function giWatershed(sRasterIn As String, sRasterOut As String, _
                                        sOutletFeature As String, sOutletFieldName As String, _
                                        bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing
        Dim iRet As Integer
        Dim vInletsP As clsLayer = Nothing

        Try
            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)

                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_Watershed"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            Dim rPointerP As New clsRaster(sRasterIn)

            'Open vector layer if supplied

            If (sOutletFeature <> String.Empty) Then vInletsP = New clsLayer(sOutletFeature, sOutletFieldName, String.Empty)

            Dim rCatchmentP As New clsRaster
            Dim extExtent As clsExtent = rPointerP.getExtent
            Dim bGeo As Boolean = False

            ' The catchment raster uses Integer.MinValue, which fits the GDT_Int32 output type.
            If (rCatchmentP.createFromRaster(sRasterOut, rPointerP, 1, Integer.MinValue, _
                    DataType.GDT_Int32) = False) Then Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_Watershed() to do the actual work

            Dim bOK As Boolean = RasterHydrologyTools.ETR_Watershed(rPointerP, rCatchmentP, vInletsP, fRunP)

            If (bOK = False) Then Return 1000099

            'Check file list

            Dim bWrite As Boolean = AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList())

            'Can we go? If so, close the raster layers, not required to display

            If (bWrite = False) Then RasterAlgorithms.ETR_Test(rCatchmentP)
            rPointerP.ComputeStatsAndClose()

            If (bOK = True) Then
                rCatchmentP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rCatchmentP IsNot Nothing) Then
                    rCatchmentP.ComputeStatsAndClose()
                    rCatchmentP.deleteRaster()
                End If
                iRet = 1000099
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_Watershed", False)
            Return 1000098

        Finally

            ' The form is closed in Finally, so it is also closed on early returns and after
            ' exceptions.
            If (fRunP IsNot Nothing) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

        End Try

    End Function
#End Region

#Region "ETR_StreamsAndWatershed"
    ''' <summary>
    ''' Runs streams and watershed from a DEM in one pass. The stream layer, node layer and
    ''' watershed raster are each created only when their path is not empty, and any of them can be
    ''' Nothing when passed to the routine.
    ''' </summary>
    Public Function giStreamsAndWatershed(sRasterIn As String, _
                                      sOutStream As String, sOption As String, dThreshhold As Double, _
                                      sOutNode As String, sWatershedRaster As String, _
                                      bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing
        Dim iRet As Integer
        Dim vOutNodesP As clsLayer
        Dim vOutStrmP As clsLayer = Nothing
        vOutNodesP = Nothing

        Try
            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)

                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_StreamsAndWatershed"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            Dim bOK As Boolean
            Dim bWrite As Boolean
            Dim rTemp As clsRaster = Nothing

            'Open input DEM raster layer

            Dim rInP As New clsRaster(sRasterIn)

            'Open vector layers if supplied

            If (sOutStream <> String.Empty) Then vOutStrmP = New clsLayer(sOutStream, String.Empty, String.Empty)
            If (sOutNode <> String.Empty) Then vOutNodesP = New clsLayer(sOutNode, String.Empty, String.Empty)

            'Create any output rasters

            Dim rCatchmentP As clsRaster = Nothing

            ' The watershed raster is created only when a path is given. A failure to create it
            ' returns 1000099 before the IndexTableB check.
            If (sWatershedRaster <> String.Empty) Then

                rCatchmentP = New clsRaster
                Dim bGeo As Boolean = False

                bOK = rCatchmentP.createFromRaster(sWatershedRaster, rInP, 1, Integer.MinValue, _
                        DataType.GDT_Int32)

                If (bOK = False) Then Return 1000099

            End If

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'Check file list

            bWrite = AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList())

            ' When the file list fails, rInP is replaced by a processed temporary copy under the
            ' install path's Temp folder. The routine below then reads that copy.
            If (bWrite = False) Then

                Dim sTempPath As String = LogWriter.ETR_InstallPath
                Dim sTempRaster As String = RasterFileTools.ETR_GetTempRasterName("tRas", String.Empty)
                Dim sTempName As String = sTempPath + "\Temp\" + sTempRaster

                rTemp = New clsRaster
                rTemp.copyFromRaster(sTempName, rInP)
                RasterAlgorithms.ETR_Test(rTemp)

                'Only need GRID in future. Used intermediary .img to work out memory leak.
                'This has been fixed now. Keep code in case needed again in the future

                rTemp.ComputeStatsAndClose()
                rInP.CloseDataset()
                ' From here on, rInP refers to the temporary copy and no longer to sRasterIn.
                rInP = New clsRaster(sTempName)

            End If

            'Read networks, basins, interior and exterior watersheds of a digital elevation model

            bOK = RasterHydrologyTools.ETR_StreamsAndWatershed(rInP, vOutStrmP, sOption, dThreshhold, _
                                             vOutNodesP, rCatchmentP, fRunP)

            If (bOK = False) Then
                rInP.ComputeStatsAndClose()
                If (bWrite = False) Then rTemp.deleteRaster()
                Return 1000099
            End If

            'Close the raster layers, not required to display

            rInP.ComputeStatsAndClose()
            ' rInP was opened by name, which leaves it no file name to delete, so the temporary
            ' copy is deleted through rTemp, which made it.
            If (bWrite = False) Then rTemp.deleteRaster()

            'Finish off by opening the output layers and setting up the default GIS environment
            'for the output line and node point shapefiles

            If (bOK = True) Then
                ' Each vector output is finalised only if it was opened.
                If (vOutStrmP IsNot Nothing) Then vOutStrmP.finalise()
                If (vOutNodesP IsNot Nothing) Then vOutNodesP.finalise()

                If (rCatchmentP IsNot Nothing) Then rCatchmentP.ComputeStatsAndClose()

                iRet = -1
            Else
                If (bWrite = False) Then
                    rInP.ComputeStatsAndClose() : rInP.deleteRaster()
                End If

                iRet = 1000099
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_StreamsAndWatershed", False)
            Return 1000098

        Finally

            ' The form is closed in Finally, so this also covers early returns and caught
            ' exceptions.
            If (fRunP IsNot Nothing) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

        End Try

    End Function
#End Region

#Region "ETR_PointWatershed"
    ''' <summary>
    ''' Writes a GDT_Int32 watershed raster for the single point (xCoor, yCoor). The coordinates are
    ''' passed unchanged to ETR_PointWatershed.
    ''' </summary>
    Public Function giPointWatershed(sRasterIn As String, sRasterOut As String, _
                                          xCoor As Double, yCoor As Double, _
                                        bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_PointWatershed"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rLinkP As New clsRaster(sRasterIn)
            Dim rCatchmentP As New clsRaster
            Dim bGeo As Boolean = False
            Dim extExtent As clsExtent = rLinkP.getExtent

            ' The output is modelled on sRasterIn and uses Integer.MinValue to fit GDT_Int32.
            If (rCatchmentP.createFromRaster(sRasterOut, rLinkP, 1, Integer.MinValue, _
                DataType.GDT_Int32) = False) Then Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_PointWatershed() to do the actual work

            Dim bOK As Boolean = RasterHydrologyTools.ETR_PointWatershed(rLinkP, rCatchmentP, xCoor, yCoor, fRunP)

            If (bOK = False) Then Return 1000099

            'Check file list

            Dim bWrite As Boolean = AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList())

            'Can we go? Sort out output grids if yes

            If (bWrite = False) Then RasterAlgorithms.ETR_Test(rCatchmentP)

            rLinkP.ComputeStatsAndClose()

            If (bOK = True) Then
                rCatchmentP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rCatchmentP IsNot Nothing) Then
                    rCatchmentP.ComputeStatsAndClose()
                    rCatchmentP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_PointWatershed", False)
            Return 1000098

        End Try

    End Function
#End Region

#Region "ETR_FlowTrace"
    ''' <summary>
    ''' Traces flow from the point (xCoor, yCoor) across the direction raster sRasterIn and writes
    ''' the trace to a GDT_Int32 raster.
    ''' </summary>
    Public Function giFlowTrace(sRasterIn As String, sRasterOut As String, xCoor As Double, yCoor As Double, _
                                            bP As Boolean, hW As Integer) As Integer
        Dim iLeft As Integer, iTop As Integer
        Dim fRunP As frmRun = Nothing

        Try

            'Display frmRun form if required

            If (bP = True) Then
                'set the position of the form
                LogWriter.ETR_FormScreenPosition(hW, iLeft, iTop)
                fRunP = New frmRun
                fRunP.Left = iLeft : fRunP.Top = iTop
                fRunP.titleText = "ETR_FlowTrace"
                fRunP.initStep("Program Start", "", 0, 2, 1)
                fRunP.Show()
                Application.DoEvents()
            End If

            'Tell the progress form what stage we are up to

            If (Not (fRunP) Is Nothing) Then
                fRunP.updateProgress("Program Start", "Command requested", 1)
                fRunP.Refresh() : Application.DoEvents()
            End If

            'Open raster and create output rasters

            Dim iRet As Integer
            Dim rDirP As New clsRaster(sRasterIn)
            Dim rTraceP As New clsRaster
            Dim bGeo As Boolean = False
            Dim extExtent As clsExtent = rDirP.getExtent

            ' The trace raster is modelled on the direction raster and uses Integer.MinValue to
            ' fit GDT_Int32.
            If (rTraceP.createFromRaster(sRasterOut, rDirP, 1, Integer.MinValue, _
                    DataType.GDT_Int32) = False) Then Return 1000099

            '*********************************
            '*** ROUTINE SPECIFIC CODE START
            '*********************************

            'If the user does not OK the raster overwrite option, exit this
            'routine if any of the output layers already exist

            Call AppConstants.ETR_FileListSetup()

            If (2 * AppConstants.IndexTableB(5) + AppConstants.IndexTableB(2) + AppConstants.IndexTableB(9) <> 10) Then
                RasterFileTools.ETR_ReportCheckFailure(EmbeddedResources.GetString(494), fRunP)
                Return 0
            End If

            If (fRunP IsNot Nothing) Then _
                fRunP.updateProgress(EmbeddedResources.GetString(515), "Command requested", 1)

            'Call ETR_FlowTrace() to do the actual work

            Dim bOK As Boolean = RasterHydrologyTools.ETR_FlowTrace(rDirP, rTraceP, xCoor, yCoor, fRunP)

            If (bOK = False) Then Return 1000099

            'Check file list

            Dim bWrite As Boolean = AppConstants.ETR_CheckList(AppConstants.ETR_GetFileList())

            'Can we go? If so, sort out files

            If (bWrite = False) Then RasterAlgorithms.ETR_Test(rTraceP)
            rDirP.ComputeStatsAndClose()

            If (bOK = True) Then
                rTraceP.ComputeStatsAndClose()
                iRet = -1
            Else
                If (rTraceP IsNot Nothing) Then
                    rTraceP.ComputeStatsAndClose()
                    rTraceP.deleteRaster()
                End If
                iRet = 1000099
            End If

            'Closedown

            If (bP = True) Then
                fRunP.Close()
                fRunP.Dispose()
            End If

            GC.Collect()

            Return iRet

        Catch ex As Exception

            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.ETR_TimeStamp, "ETR_FlowTrace", False)
            Return 1000098

        End Try

    End Function
#End Region

End Module
End Namespace
