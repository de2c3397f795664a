' Progress dialog helpers: create, set up and release the ArcObjects progress objects of a run.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

Namespace RasterTools

    Partial Module ArcGisHelpers

        ' Creates what is still Nothing (cancel tracker, dialog) and sets the step progressor up for
        ' lMax steps of lStep. Callers then use pStepPro.Message/Step and pTrackCancel.Continue.
        Public Function ET_SetupProgressor(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                           ByRef pTrackCancel As ITrackCancel, ByVal lMax As Long, ByVal lStep As Long,
                                           ByVal sTitle As String, ByVal sMsg As String, ByVal bCancel As Boolean) As Boolean
            Try
                If pTrackCancel Is Nothing Then pTrackCancel = New CancelTracker
                If pProgDlg Is Nothing Then
                    Dim pFact As IProgressDialogFactory = New ProgressDialogFactory
                    pProgDlg = pFact.Create(pTrackCancel, 0)
                End If
                With pProgDlg
                    .CancelEnabled = bCancel
                    .Title = sTitle
                    .Description = sMsg
                    .Animation = esriProgressAnimationTypes.esriProgressSpiral
                End With
                pStepPro = CType(pProgDlg, IStepProgressor)
                With pStepPro
                    .MinRange = 0
                    .MaxRange = CInt(lMax)
                    .StepValue = CInt(Math.Max(1, lStep))
                    .Position = 0
                    .Message = sMsg
                End With
                Return True
            Catch ex As Exception
                LogFile.ET_WriteLogEntry(ex.Message & ET_GetVerString(), conClassName & ".ET_SetupProgressor", False)
                Return False
            End Try
        End Function

        Public Function ET_InitStepProgressor(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                              ByRef pTrackCancel As ITrackCancel, ByVal lMax As Long, ByVal lStep As Long,
                                              ByVal sTitle As String, ByVal sMsg As String, ByVal bCancel As Boolean) As Boolean
            Return ET_SetupProgressor(pProgDlg, pStepPro, pTrackCancel, lMax, lStep, sTitle, sMsg, bCancel)
        End Function

        Public Function ET_setProgDlg(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                      ByRef pTrackCancel As ITrackCancel, ByVal lMax As Long, ByVal lStep As Long,
                                      ByVal sTitle As String, ByVal sMsg As String, ByVal bCancel As Boolean) As Boolean
            Return ET_SetupProgressor(pProgDlg, pStepPro, pTrackCancel, lMax, lStep, sTitle, sMsg, bCancel)
        End Function

        Public Function ET_SetProgressorLabelPos(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                                 ByRef pTrackCancel As ITrackCancel, ByVal lMax As Long, ByVal lStep As Long,
                                                 ByVal sTitle As String, ByVal sMsg As String, ByVal bCancel As Boolean) As Boolean
            Return ET_SetupProgressor(pProgDlg, pStepPro, pTrackCancel, lMax, lStep, sTitle, sMsg, bCancel)
        End Function

        Public Function ET_InitProgressor(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                 ByRef pTrackCancel As ITrackCancel, ByVal lMax As Long, ByVal lStep As Long,
                                 ByVal sTitle As String, ByVal sMsg As String, ByVal bCancel As Boolean) As Boolean
            Return ET_SetupProgressor(pProgDlg, pStepPro, pTrackCancel, lMax, lStep, sTitle, sMsg, bCancel)
        End Function

        Public Function ETG_SetProgressor(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                 ByRef pTrackCancel As ITrackCancel, ByVal lMax As Long, ByVal lStep As Long,
                                 ByVal sTitle As String, ByVal sMsg As String, ByVal bCancel As Boolean) As Boolean
            Return ET_SetupProgressor(pProgDlg, pStepPro, pTrackCancel, lMax, lStep, sTitle, sMsg, bCancel)
        End Function

        ' "NonCan": the dialog offers no cancel button, whatever the last argument says.
        Public Function ET_InitProgDialogNonCan2(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                                 ByRef pTrackCancel As ITrackCancel, ByVal lMax As Long, ByVal lStep As Long,
                                                 ByVal sTitle As String, ByVal sMsg As String, ByVal bCancel As Boolean) As Boolean
            Return ET_SetupProgressor(pProgDlg, pStepPro, pTrackCancel, lMax, lStep, sTitle, sMsg, False)
        End Function

        ' Sets the position back to 0, hides the dialog and drops the three objects.
        Public Function ET_ReleaseProgressor(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                             ByRef pTrackCancel As ITrackCancel) As Boolean
            Try
                If pStepPro IsNot Nothing Then pStepPro.Position = 0
                If pProgDlg IsNot Nothing Then pProgDlg.HideDialog()
                Return True
            Catch ex As Exception
                LogFile.ET_WriteLogEntry(ex.Message & ET_GetVerString(), conClassName & ".ET_ReleaseProgressor", False)
                Return False
            Finally
                pProgDlg = Nothing
                pStepPro = Nothing
                pTrackCancel = Nothing
            End Try
        End Function

        Public Function ET_Progressor_OFF(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                          ByRef pTrackCancel As ITrackCancel) As Boolean
            Return ET_ReleaseProgressor(pProgDlg, pStepPro, pTrackCancel)
        End Function

        Public Function ET_ReleaseProgDialog(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                             ByRef pTrackCancel As ITrackCancel) As Boolean
            Return ET_ReleaseProgressor(pProgDlg, pStepPro, pTrackCancel)
        End Function

        Public Function ET_clrProgDlg(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                      ByRef pTrackCancel As ITrackCancel) As Boolean
            Return ET_ReleaseProgressor(pProgDlg, pStepPro, pTrackCancel)
        End Function

        Public Function ETG_ReleaseProgressor(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                 ByRef pTrackCancel As ITrackCancel) As Boolean
            Return ET_ReleaseProgressor(pProgDlg, pStepPro, pTrackCancel)
        End Function

        Public Function ET_EndProgressDialog(ByRef pProgDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor,
                                 ByRef pTrackCancel As ITrackCancel) As Boolean
            Return ET_ReleaseProgressor(pProgDlg, pStepPro, pTrackCancel)
        End Function

    End Module

End Namespace
