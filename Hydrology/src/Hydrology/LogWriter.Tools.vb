Imports System.IO
Imports System.Windows.Forms

Namespace Hydrology
''' <summary>
''' Log texts, folders, window placement and progress steps shared by the engine's modules. Many
''' callers ask the same job under different names; those names are one-line forms of the first.
''' </summary>
Partial Module LogWriter

    Public Const ETR_ERROR_FILE As String = "SelvaTro.log"

#Region "Log texts"
    ''' <summary>
    ''' A new line and the stack of the caller, appended to exception messages in log entries.
    ''' </summary>
    Public Function GetStringFromStackTrace() As String
        Return vbNewLine & New StackTrace(2, False).ToString()
    End Function
    Public Function GetStackTrace() As String
        Return GetStringFromStackTrace()
    End Function
    Public Function GetStackTraceInfo() As String
        Return GetStringFromStackTrace()
    End Function
    Public Function ErrorDetails() As String
        Return GetStringFromStackTrace()
    End Function
    Public Function NewLineText() As String
        Return GetStringFromStackTrace()
    End Function
    Public Function GetErrorStackText() As String
        Return GetStringFromStackTrace()
    End Function
    Public Function GetCallerStackTrace() As String
        Return GetStringFromStackTrace()
    End Function
    Public Function getGenericErrorMessage() As String
        Return GetStringFromStackTrace()
    End Function
    Public Function GetErrorLocation() As String
        Return GetStringFromStackTrace()
    End Function

    ''' <summary>
    ''' The name of the procedure that calls this one.
    ''' </summary>
    Public Function ETR_GetProcedureName() As String
        Return " " & New StackFrame(1).GetMethod().Name
    End Function

    Public Function ETR_TimeStamp() As String
        Return " " & Now.ToString()
    End Function

    Public Function ETR_VersionString() As String
        Return " " & AppConstants.ProductName & " " & AppConstants.VersionNumber
    End Function
#End Region

#Region "Folders"
    ''' <summary>
    ''' The folder of this assembly, ending with a separator.
    ''' </summary>
    Public Function ETR_GetAppPath() As String
        Return ETR_InstallPath() & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' The folder of this assembly, without a closing separator.
    ''' </summary>
    Public Function ETR_InstallPath() As String
        Return Path.GetDirectoryName(GetType(LogWriter).Assembly.Location)
    End Function

    ''' <summary>
    ''' The user's temporary folder, without a closing separator.
    ''' </summary>
    Public Function GetTempFolder() As String
        Return Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar)
    End Function
    Public Function GetTempDirectory() As String
        Return GetTempFolder()
    End Function
    Public Function TempDirectory() As String
        Return GetTempFolder()
    End Function
    Public Function giGetTmpDir() As String
        Return GetTempFolder()
    End Function
    Public Function ETR_GetTemp() As String
        Return GetTempFolder()
    End Function
    Public Function ETR_GetWorkDir() As String
        Return GetTempFolder()
    End Function

    ''' <summary>
    ''' The user's temporary folder, ending with a separator.
    ''' </summary>
    Public Function ETR_TempFolderPath() As String
        Return GetTempFolder() & Path.DirectorySeparatorChar
    End Function
#End Region

#Region "Window placement"
    ''' <summary>
    ''' The top-left corner for a progress window centred on window hW (0 for the desktop). Where
    ''' the window rectangle cannot be read, the primary screen's working area is used.
    ''' </summary>
    Public Sub GetCentredFormPosition(ByVal hW As Integer, ByRef iX As Integer, ByRef iY As Integer)
        Dim pRect As RECT
        Try
            If hW = 0 Then hW = GetDesktopWindow()
            GetWindowRect(hW, pRect)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException Or TypeOf ex Is EntryPointNotFoundException
            Dim pArea As System.Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea
            pRect.Left = pArea.Left
            pRect.Top = pArea.Top
            pRect.Right = pArea.Right
            pRect.Bottom = pArea.Bottom
        End Try
        iX = (pRect.Left + pRect.Right) \ 2 - 180
        iY = (pRect.Top + pRect.Bottom) \ 2 - 50
    End Sub
    Public Sub ETR_FormScreenPosition(ByVal hW As Integer, ByRef iX As Integer, ByRef iY As Integer)
        GetCentredFormPosition(hW, iX, iY)
    End Sub

    ''' <summary>
    ''' Whether new rasters made from point layers get half a cell added at their low edges, so
    ''' points on the layer's extent fall on cell centres.
    ''' </summary>
    Public Function AddHalfCellAtLowEdges() As Boolean
        Return True
    End Function
#End Region

#Region "Progress steps"
    ''' <summary>
    ''' For a progress of iUnits units: the bar maximum iMax (iUnits) and the step iStep between
    ''' updates, one hundredth of iUnits and at least 1. For iUnits = 100 that is 100 and 1.
    ''' </summary>
    Public Sub GetProgressSteps(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        iMax = iUnits
        iStep = Math.Max(1, iUnits \ 100)
    End Sub
    Public Sub ETR_GetProgressSteps(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub ETR_GetProgInfo(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub ETR_GetStep(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub ETR_PercentCalc(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub ETR_GetReportingSteps(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub ETR_SetStep(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub GetStepLen(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub SetMaxMinProgBar(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub setProgMultiplier(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub setProgressStep(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
    Public Sub GetProgressBarSteps(ByVal iUnits As Integer, ByRef iMax As Integer, ByRef iStep As Integer)
        GetProgressSteps(iUnits, iMax, iStep)
    End Sub
#End Region
End Module
End Namespace
