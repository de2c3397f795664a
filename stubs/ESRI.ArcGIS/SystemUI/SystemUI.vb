' Part of the ArcObjects stand-in: ESRI.ArcGIS.SystemUI (tool controls hosted on command bars).
Namespace ESRI.ArcGIS.SystemUI
    Public Interface ICompletionNotify
        Sub SetComplete()
    End Interface
    Public Interface IToolControl
        ReadOnly Property hWnd As Integer
        Function OnDrop(barType As esriCmdBarType) As Boolean
        Sub OnFocus(complete As ICompletionNotify)
    End Interface
    Public Enum esriCmdBarType
        esriCmdBarTypeToolbar = 0
        esriCmdBarTypeMenu = 1
        esriCmdBarTypeShortcutMenu = 2
    End Enum
End Namespace
