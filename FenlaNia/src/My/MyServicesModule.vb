' The My services under the names the RasterTools and FenlaNia callers use (classes, so that
' Settings and Application are not promoted into the RasterTools namespace).
Namespace RasterTools
    Friend NotInheritable Class AppSettingsModule
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend Shared ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Class

    Friend NotInheritable Class MyServicesModule
        Friend Shared ReadOnly Property Application() As Global.Microsoft.VisualBasic.ApplicationServices.ApplicationBase
            Get
                Return My.Application
            End Get
        End Property
    End Class
End Namespace
