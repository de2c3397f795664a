' Messages of the tools: log entries (ETLog.txt through LogFile) and message boxes. The texts come
' from the callers; a run that stops at a licence gate reports through one of these.
Namespace RasterTools

    Partial Module ArcGisHelpers

        Private Const cLicenceRefused As String = "No valid licence"
        Private Const cToolStarted As String = "Tool started"

#Region "Workers"
        Private Function ET_LogMessage(ByVal sMsg As String) As Boolean
            Return LogFile.ET_WriteLogEntry(sMsg, conClassName, True)
        End Function

        ' Logs the message and shows it in a message box.
        Private Function ET_ShowUserMessage(ByVal sMsg As String) As Boolean
            ET_LogMessage(sMsg)
            MsgBox(sMsg, MsgBoxStyle.Exclamation)
            Return True
        End Function

        ' Reports a refused check (when it has a message) and gives its answer: False.
        Private Function ET_Refuse(ByVal sMsg As String) As Boolean
            If Not String.IsNullOrEmpty(sMsg) Then ET_LogMessage(sMsg)
            Return False
        End Function

        ' Writes a time-stamped entry under a task or form title.
        Private Function ET_LogTask(ByVal sTask As String) As Boolean
            Return LogFile.ET_WriteLogEntry(String.Empty, sTask, True)
        End Function
#End Region

#Region "Log entries"
        Public Function ajl(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function AppendToLogFile(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function WriteLogMessage(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_UseLogFile(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function LogLicenceMessage(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function LogOperationFailed(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function WriteVerLevError(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(ET_GetVerString() & sMsg)
        End Function

        Public Function ETErrorMessageEnt(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_ErrorHandler(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_SendMsg(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_GPMessages(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ETG_WriteRuntimeMessage(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ETG_CmdTarget(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function SetStatusMessage(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function setReturnMessage(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function SendErrWarningMsg(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_SetToolStatus(ByVal sStatus As String) As Boolean
            Return ET_LogMessage(sStatus)
        End Function

        Public Function SetLicensedStatus(ByVal sStatus As String) As Boolean
            Return ET_LogMessage(sStatus)
        End Function

        Public Function ETT_DoProcessing(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function FindCalledCancelTracker(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function GPBackgroundSet(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function GetPtandClick(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ETS_DisableBackgroundGPExtension(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function
#End Region

#Region "Licence refusals and tool ends"
        Public Function ET_ReportLicense(ByVal bShow As Boolean) As Boolean
            If bShow Then Return ET_ShowUserMessage(cLicenceRefused)
            Return ET_LogMessage(cLicenceRefused)
        End Function

        Public Function ET_ReportLicenseFailure(ByVal sCaption As String) As Boolean
            Return LogFile.ET_WriteLogEntry(cLicenceRefused, sCaption, True)
        End Function

        Public Function ReportLicenseFailure(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ReportLicenseUnavailable(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ReportNoSAorBasic(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ETS_LicenseError(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ETS_ReportLicenseError(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function GetNoLicense(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_ReportInsufficientInputs(ByVal oWhat As Object) As Boolean
            Return ET_LogMessage(CStr(oWhat))
        End Function

        Public Function ET_LicenseCheckin(ByVal oLicence As Object) As Boolean
            Return ET_LogMessage(cLicenceRefused & cSPACE & CStr(oLicence))
        End Function

        Public Function CheckInETLicense(ByVal sTool As String) As Boolean
            Return ET_LogMessage(sTool)
        End Function

        Public Function CheckInExtension(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_CheckInExtension(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function LicenseAndExtensionCheckinSub(ByVal oExtension As Object) As Boolean
            Return ET_LogMessage(CStr(oExtension))
        End Function

        Public Function ETS_clearextensions(ByVal oExtension As Object) As Boolean
            Return ET_LogMessage(CStr(oExtension))
        End Function

        Public Function ReleaseExtension(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_GPExtRelease(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ReleaseTool(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_GPExit(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function DoneErrorExit(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function EndBackgroundRun(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function EndSubOperation(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ET_TaskEnded(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ETProgressor_End(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        Public Function ETS_SetToolFinished(ByVal sMsg As String) As Boolean
            Return ET_LogMessage(sMsg)
        End Function

        ' Checks asked with a message: the message is logged and the answer is a refusal.
        Public Function CheckExtension(Optional ByVal sMsg As String = "") As Boolean
            Return ET_Refuse(sMsg)
        End Function

        Public Function CheckLicense(ByVal sMsg As String) As Boolean
            Return ET_Refuse(sMsg)
        End Function

        Public Function CheckValidity(Optional ByVal sMsg As String = "") As Boolean
            Return ET_Refuse(sMsg)
        End Function

        Public Function ConfirmLicenseLevel(ByVal sMsg As String) As Boolean
            Return ET_Refuse(sMsg)
        End Function

        Public Function UnlockCode(ByVal sMsg As String) As Boolean
            Return ET_Refuse(sMsg)
        End Function

        Public Function GetCurrentExtensionState(ByVal sMsg As String) As Boolean
            Return ET_Refuse(sMsg)
        End Function

        Public Function SaveAsExtensionAvailable(ByVal sMsg As String) As Boolean
            Return ET_Refuse(sMsg)
        End Function

        Public Function ET_GeoSurface_IsRasterStorageSupported(ByVal sMsg As String) As Boolean
            Return ET_Refuse(sMsg)
        End Function
#End Region

#Region "Message boxes"
        Public Function disp_message_box(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ShowMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ShowWarningMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ShowExitMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ShowExtensionMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ShowAccessFailedMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ShowLicenseMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ShowLicenseAlert(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ShowLicenseError(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ET_ShowMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ET_ShowLicenseMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ETS_ShowMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ETS_ShowLicenseMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ETSShowLicenseMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ETSUserMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function NotifyLicenseFailure(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function SSTools(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ET_Error_Dialog(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function

        Public Function ET_Display_And_Save_ErrorMessage(ByVal sMsg As String) As Boolean
            Return ET_ShowUserMessage(sMsg)
        End Function
#End Region

#Region "Task log of the forms"
        Public Function ET_InitTaskLog(ByVal sTask As String) As Boolean
            Return ET_LogTask(sTask)
        End Function

        Public Function ET_ReportCancelled(ByVal sTask As String) As Boolean
            Return ET_LogTask(sTask)
        End Function

        Public Function ET_ShowCancelled(ByVal sTask As String) As Boolean
            Return ET_LogTask(sTask)
        End Function

        Public Function ETG_SubTitle(ByVal sTask As String) As Boolean
            Return ET_LogTask(sTask)
        End Function

        Public Function Check_Bildpolygon(ByVal sTask As String) As Boolean
            Return ET_LogTask(sTask)
        End Function

        Public Function ET_GP_EscapeKeyPress(ByVal sTask As String) As Boolean
            Return ET_LogTask(sTask)
        End Function
#End Region

    End Module

End Namespace
