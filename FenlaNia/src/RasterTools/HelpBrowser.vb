Namespace RasterTools
Module HelpBrowser
#Region "Help"
    '
    Private pm_pr As String
    Private pm_id As Integer
    '
#End Region
    '
#Region "ETHelp API "
    ''' <summary>
    ''' HtmlHelpA is the ANSI entry point, so the path and the topic are passed as ANSI text.
    ''' </summary>
    Private Declare Function ET_HH Lib "hhctrl.ocx" Alias "HtmlHelpA" _
        (ByVal p0 As Integer, ByRef p1 As String, ByVal p2 As Integer, _
        ByRef p3 As String) As Integer
    '
    Private Const HH_DISPLAY_TOPIC As Integer = 0
    Private Const p_FONTSIZELARGE As Integer = 4
    Private Const p_FONTSIZEMEDIUM As Integer = 5
    Private Const p_FONTSIZESMALL As Integer = 6
    '
    Private Const p_TOPICS As Integer = 14
    Private Const p_INDEX As Integer = 15
    Private Const p_SEARCH As Integer = 16
    Private Const p_UNKNOWN As Integer = 17

    '
    Public Function ET_ShowHelp(
                            ByVal hwndCaller As Integer,
                            ByRef sTopic As String) As Integer
        'Content Topics:
        pm_pr = My.Application.Info.DirectoryPath & aex(12139)
        ' The help file path is the application folder joined with aex(12139). The return value is
        ' kept in pm_id and returned to the caller.
        pm_id = ET_HH(hwndCaller, pm_pr, HH_DISPLAY_TOPIC, sTopic)
        Return pm_id
    End Function
#End Region
End Module
End Namespace
