' Run state of the geoprocessing tools: start hooks, licence and extension checks (they refuse:
' no licence key exists), background flags and the host's version text.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools

    Partial Module ArcGisHelpers

#Region "Workers"
        ' A run starts from a clean error state.
        Private Sub ET_ToolStart()
            Err.Clear()
        End Sub

        ' Starts the run and writes its time-stamped start entry to the log.
        Private Sub ET_ToolStartLogged()
            ET_ToolStart()
            ET_LogMessage(cToolStarted)
        End Sub

        ' Licence and extension checks of the tools. No licence key exists, so they refuse.
        Private Function ET_LicenceGranted() As Boolean
            Return False
        End Function

        ' Background runs are offered only to a licensed session; the licence check refuses, so the
        ' tools run in the foreground.
        Private Function ET_BackgroundAllowed() As Boolean
            Return ET_LicenceGranted()
        End Function

        ' Version of the installed ArcGIS ("10.8.1", ...) as the host's setup records it; empty
        ' without an installation.
        Public Function ET_GetArcGisVersion() As String
            Return ET_GetEsriRegistryValue("RealVersion")
        End Function

        Private Function ET_GetEsriRegistryValue(ByVal sName As String) As String
            Try
                Dim oValue As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ESRI\ArcGIS", sName, Nothing)
                If oValue Is Nothing Then oValue = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\ESRI\ArcGIS", sName, Nothing)
                If oValue Is Nothing Then
                    Return String.Empty
                Else
                    Return CStr(oValue)
                End If
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function
#End Region

#Region "Installation"
        ' Install folder of ArcGIS.
        Public Function AppLoc() As String
            Return ET_GetEsriRegistryValue("InstallDir")
        End Function

        ' Folder this extension is installed in; its registration helper lies below it.
        Public Function GetCommMgr() As String
            Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        End Function

        ' Moves iX/iY so that an iWidth x iHeight window lies inside the primary screen's working area;
        ' False when the window is larger than that area.
        Public Function CheckBounds(ByRef iX As Integer, ByRef iY As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer) As Boolean
            Dim pArea As System.Drawing.Rectangle = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
            If iWidth > pArea.Width OrElse iHeight > pArea.Height Then Return False
            iX = Math.Min(Math.Max(iX, pArea.Left), pArea.Right - iWidth)
            iY = Math.Min(Math.Max(iY, pArea.Top), pArea.Bottom - iHeight)
            Return True
        End Function
#End Region

#Region "Map"
        ' True when pSRef equals the focus map's spatial reference (ET_CompareSrefs).
        Private Function ET_CompareSrefWithMapSref(ByVal pSRef As ISpatialReference) As Boolean
            Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
            Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
            Return ET_CompareSrefs(pSRef, pMxDoc.FocusMap.SpatialReference)
        End Function
#End Region

#Region "Start of a run"
        Public Sub BeginSubOperation()
            ET_ToolStart()
        End Sub

        Public Sub bLogMsg()
            ET_ToolStart()
        End Sub

        Public Sub BypassArcGISGeoprocessing()
            ET_ToolStart()
        End Sub

        Public Sub CallerBeginProgress()
            ET_ToolStart()
        End Sub

        Public Sub CheckBackgroundTool()
            ET_ToolStart()
        End Sub

        Public Sub CheckFirst()
            ET_ToolStart()
        End Sub

        Public Sub CheckForAvailableMemory()
            ET_ToolStart()
        End Sub

        Public Sub ClearETBackground()
            ET_ToolStart()
        End Sub

        Public Sub DisablePointandClick()
            ET_ToolStart()
        End Sub

        Public Sub EnableBackground()
            ET_ToolStart()
        End Sub

        Public Sub ET_AllowBackGroundProcess()
            ET_ToolStart()
        End Sub

        Public Sub ET_GeoSurface_ResetProcessBarValues()
            ET_ToolStart()
        End Sub

        Public Sub ET_InitGPExecution()
            ET_ToolStart()
        End Sub

        Public Sub ET_InitializeTool()
            ET_ToolStart()
        End Sub

        Public Sub ET_ResetToolStatus()
            ET_ToolStart()
        End Sub

        Public Sub ET_RunAsBackGround()
            ET_ToolStart()
        End Sub

        Public Sub ET_SetUO_Params_Envirner()
            ET_ToolStart()
        End Sub

        Public Sub ET_SingleThreadExecute()
            ET_ToolStart()
        End Sub

        Public Sub ET_VerifySupportedOS()
            ET_ToolStart()
        End Sub

        Public Sub ETA_Ping()
            ET_ToolStart()
        End Sub

        Public Sub ETG_Initialize()
            ET_ToolStart()
        End Sub

        Public Sub ETG_InitializeTool()
            ET_ToolStart()
        End Sub

        Public Sub ETG_SetZfactor()
            ET_ToolStart()
        End Sub

        Public Sub ETS_EnableBackgroundGPExtension()
            ET_ToolStart()
        End Sub

        Public Sub ETS_PrepareExecute()
            ET_ToolStart()
        End Sub

        Public Sub ETS_SetToolStart()
            ET_ToolStart()
        End Sub

        Public Sub ETT_IncrementCount()
            ET_ToolStart()
        End Sub

        Public Sub ETWSetAnswerStatus()
            ET_ToolStart()
        End Sub

        Public Sub Initialize()
            ET_ToolStart()
        End Sub

        Public Sub InitializeEnvironment()
            ET_ToolStart()
        End Sub

        Public Sub InitializeFunction()
            ET_ToolStart()
        End Sub

        Public Sub InitializeTool()
            ET_ToolStart()
        End Sub

        Public Sub InitializeToolBack()
            ET_ToolStart()
        End Sub

        Public Sub InitTool()
            ET_ToolStart()
        End Sub

        Public Sub InvokeET()
            ET_ToolStart()
        End Sub

        Public Sub IXLABEXInitialize()
            ET_ToolStart()
        End Sub

        Public Sub PrepareExecution()
            ET_ToolStart()
        End Sub

        Public Sub PrepareTool()
            ET_ToolStart()
        End Sub

        Public Sub RefreshRunInBackground()
            ET_ToolStart()
        End Sub

        Public Sub SetTool62PassFlags()
            ET_ToolStart()
        End Sub

        Public Sub SetupBackground()
            ET_ToolStart()
        End Sub

        Public Sub SetupWorkSpace()
            ET_ToolStart()
        End Sub

        Public Sub ShowTraceInfo()
            ET_ToolStart()
        End Sub

        Public Sub StartTool()
            ET_ToolStart()
        End Sub

        Public Sub UnloadAllSurfaceTools()
            ET_ToolStart()
        End Sub

        Public Sub UpdateGPVariables()
            ET_ToolStart()
        End Sub

        Public Sub ValidateAppState()
            ET_ToolStart()
        End Sub

        Public Sub ValidGisTools()
            ET_ToolStart()
        End Sub

        Public Sub VerifyRequiredFilesExist()
            ET_ToolStart()
        End Sub

        Public Sub ClearError()
            ET_ToolStart()
        End Sub

        Public Sub ClearErrorStack()
            ET_ToolStart()
        End Sub

        Public Sub ResetErrorCount()
            ET_ToolStart()
        End Sub

        Public Sub ET_SetGPError()
            ET_ToolStart()
        End Sub

        Public Sub ET_SetupErrorHandler()
            ET_ToolStart()
        End Sub

        Public Sub SetLocalErrorHandler()
            ET_ToolStart()
        End Sub

        ' Runs that start with a log entry (with date and time).
        Public Sub LogFuncEntry()
            ET_ToolStartLogged()
        End Sub

        Public Sub StampLog()
            ET_ToolStartLogged()
        End Sub

        Public Sub GP_Log_Tool_Info()
            ET_ToolStartLogged()
        End Sub

        Public Sub ETW_WriteDebugData()
            ET_ToolStartLogged()
        End Sub

        Public Sub Is3dSafeRuntimeStartTimer()
            ET_ToolStartLogged()
        End Sub

        Public Sub Operation_Time_Text()
            ET_ToolStartLogged()
        End Sub

        Public Sub StartBackgroundRun()
            ET_ToolStartLogged()
        End Sub

        ' Clears ETLog.txt.
        Public Sub ET_ResetErrLog()
            LogFile.ET_ClearLog()
        End Sub

        Public Sub DoEvents()
            System.Windows.Forms.Application.DoEvents()
        End Sub

        Public Sub ReleaseObjects()
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
        End Sub
#End Region

#Region "Licence and extension checks (refuse)"
        Public Function CheckExtensionEnabled() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function CheckExtensionLicensing() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function CheckForRequiredExtensions() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function CheckForTerrainOrTinLic() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function CheckGPExtensionLicense() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function CheckInitEXTDA_License() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function CheckInstallation() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function CheckOutExtension() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function CheckUserLicensed() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function CheckInExtensions() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ET_CheckExtension() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ET_CheckInitializeLicenses() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ET_CheckLicense() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ET_CheckOutExtension() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ET_CheckOutSpatialAnalystExt() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ET_CheckSpatialAnalyst() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ET_GP_ValidateLicenses() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ET_GPExtInit() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ETG_LicenseSpatialAnalyst() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ETS_IsLicensed() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ETS_LicenseCheck() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ETSExtensionCheckOut() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function InitializeLicense() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function setETSLicense() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function UpdateBackgroundLicense() As Boolean
            Return ET_LicenceGranted()
        End Function

        Public Function ETS_WakeUpExtension() As Boolean
            Return ET_LicenceGranted()
        End Function
#End Region

#Region "Background flags of the tools (IGPToolBackground.CanRunInBackground)"
        Public Function ajo() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function AllowBackGroundProcess() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function BackgroundGPSupported() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function BackgroundProcessing() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function BackgroundProcessingEnabled() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function bCanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function CanContinue() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function CanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function CanRunInBackgroundInternal() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function CanRunInBG() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function CanSupportBackgroundProcessing() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function EngineFirstCheck() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_Background() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_CanExecuteToolInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_CanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_CheckBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_CheckBackgroundCapability() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_CheckCoreLicense() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_GetCanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_GPGetExtensionPermission() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_HaveSysOp() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_IsBackgroundable() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ET_SetCanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ETG_CanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ETS_CanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ETS_IsBackgroundAllowed() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ETS_ToolBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ETSBackgroundGP() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ETWYesNo() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function Get_CanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function GetBackgroundFlag() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function GetCanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function GetETBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function GetRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function GPT_CanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsBackgroundAllowed() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsBackgroundEnabled() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsBackgroundProcessing() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsBackgroundProcessingAllowed() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsBackgroundProcessingEnabled() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsGPBackgroundOn() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsInCatalogMode() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsManagedLibraryLicensed() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsSurfaceLicensed() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IsUsingBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function IXLABEXCanRunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function LicenseToRunOnBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function RasterCutFillBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function RunInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function RunsInBackground() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function SupportsBackgroundProcessing() As Boolean
            Return ET_BackgroundAllowed()
        End Function

        Public Function ETS_IsGEPInstalled() As Boolean
            Return ET_BackgroundAllowed()
        End Function
#End Region

#Region "Version text (the tools pick the pyramid interface from its first two characters)"
        Public Function ET_GetIniValue() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ET_GetProductCode() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ETG_GetArcGISVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ETG_GetConfig() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ETG_GetGeoProcessingType() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ETG_GetVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ETG_GetVersionString() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ETG_GetVerString() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ETS_GetArcGISVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ETS_GetPyramidState() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ETS_GetPyramidsVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function ExtensionLevelString() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function FenlaNia_GetVerString() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function FenlaNia_strGPDriverShortName() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetAppVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetArcGisVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetArcVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetCompressionLevel() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetCurrentCompressionType() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetDriverName() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetFileHistoryName() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetLocalVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function getMDVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetOSVersion() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetPref() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetProductName() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetProjectExtType() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetRasterFormat() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function GetSaRasterResolution() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function IXLABEXGetOutputPyramidType() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function LayerExtension() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function Version() As String
            Return ET_GetArcGisVersion()
        End Function

        Public Function XT_GetApplicationName() As String
            Return ET_GetArcGisVersion()
        End Function
#End Region

    End Module

End Namespace
