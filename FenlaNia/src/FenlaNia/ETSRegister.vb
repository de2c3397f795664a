' Provides the ET license command, whose text and click action both depend on
' ProductConstants.IsLicenseChecked. When the flag is true, clicking asks the current license
' usage object to release its license and, if that succeeds, tells the user to restart. When the
' flag is false, clicking opens a modal OpenFileForm instead. OnCreate uses the same integrity sum
' as the other commands: CheckSigs, then a weighted sum that must equal 28, then the hook check
' and storing of the shared application.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ETSCommonApp
Imports ESRI.ArcGIS.ADF.CATIDs
Imports RasterTools

Imports VB = Microsoft.VisualBasic
Namespace FenlaNia
<ComClass(ETSRegister.ClassId, ETSRegister.InterfaceId, ETSRegister.EventsId), _
 ProgId("FenlaNia.ETSRegister")> _
Public NotInheritable Class ETSRegister
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Produces "{6fee51ea-7df2-432f-b16b-279de30440c7}", the brace-wrapped CLSID that is added
        ' to the ArcMap commands category.
        Dim MxCommandFlag As String = String.Format("{{{0}}}", registerType.GUID)
        MxCommands.Register(MxCommandFlag)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim MxCommandFlag As String = String.Format("{{{0}}}", registerType.GUID)
        MxCommands.Unregister(MxCommandFlag)
    End Sub

#End Region

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "6fee51ea-7df2-432f-b16b-279de30440c7"
    Public Const InterfaceId As String = "7cf3d939-3853-44a5-92ae-8b6da781b892"
    Public Const EventsId As String = "8c28f93e-af03-4e92-8c0d-568897119e7f"
#End Region

    ''' <summary>
    ''' The caption, message and tooltip are chosen once, from the license flag at construction. If
    ''' the flag changes later, the text stays as it was first set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_category = "ET"
        If ProductConstants.IsLicenseChecked Then
            m_caption = "Duizhao Komen 1212..."
            m_message = "Duizhao Komen 1212..."
            m_toolTip = "Duizhao Komen 1212..."
        Else
            m_caption = "Manage License..."
            m_message = "Manage License..."
            m_toolTip = "Manage License..."
        End If
        m_name = "ETSRegister" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' If the sum 2×[5] + [2] + [9] + 2×[8] is not 28, the command stays disabled and the hook
        ' is never stored.
        Call LookupTables.CheckSigs()
        If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
            m_enabled = False
            Exit Sub
        End If
        ' A null hook skips both branches and leaves m_enabled at the base default.
        If Not hook Is Nothing Then
            ElevationTools.MxApplication = CType(hook, IMxApplication)

            'Disable if it is not ArcMap
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The flag is read again at click time, so the action follows the current flag even if the
    ''' caption was set under a different value.
    ''' </summary>
    Public Overrides Sub OnClick()
        ' Every exception from either branch is caught and dropped, so a failure ends the click
        ' without any message.
        Try
            Dim sInput As String = String.Empty
            Dim sLic As String = String.Empty

            If ProductConstants.IsLicenseChecked Then
                ' The usage object is checked for Nothing first, so a true flag with no usage
                ' object does nothing.
                If Not ProductConstants.LicenseUsage Is Nothing Then
                    ' The message appears only when ReleaseLicense returns True. A False result
                    ' gives the user no feedback.
                    If ProductConstants.LicenseUsage.ReleaseLicense() = True Then
                        MsgBox("Please restart your mapping software to release the current license or set your ET Log to full verbosity to stop using the software.")
                    End If
                End If
            Else
                ' The form is checked for Nothing and for being mid-dispose before it is shown
                ' modally.
                Dim g_frmRegister As New OpenFileForm
                If Not g_frmRegister Is Nothing And Not g_frmRegister.Disposing Then
                    g_frmRegister.ShowDialog()
                End If
            End If
        Catch

        End Try
    End Sub

End Class
End Namespace
