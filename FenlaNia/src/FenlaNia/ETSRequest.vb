' Provides the ET support command, whose text and click action depend on
' ProductConstants.IsLicenseChecked. When the flag is true, clicking shows a ConnectionForm; when
' it is false, clicking shows a SaveExportForm. Both are modal and are disposed after they close.
' OnCreate runs CheckSigs and disables the command unless the weighted PrimaryIndexes sum is 28.
' Otherwise it stores the hook in the shared ElevationTools.MxApplication and enables the command
' only for the ArcMap application. The class registers in the ArcMap commands category under its
' brace-wrapped CLSID.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ETSCommonApp
Imports ESRI.ArcGIS.ADF.CATIDs
Imports RasterTools

Imports VB = Microsoft.VisualBasic
Namespace FenlaNia
<ComClass(ETSRequest.ClassId, ETSRequest.InterfaceId, ETSRequest.EventsId), _
 ProgId("FenlaNia.ETSRequest")> _
Public NotInheritable Class ETSRequest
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
        ' The resulting key is "{8ffeaf71-72c8-4fa3-88c3-6745f661fee7}".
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
    Public Const ClassId As String = "8ffeaf71-72c8-4fa3-88c3-6745f661fee7"
    Public Const InterfaceId As String = "a46e4d5e-785f-4409-b572-f3f47ed73a45"
    Public Const EventsId As String = "45622fd8-16dc-47bb-b426-b3ed5bc67a07"
#End Region

    Public Sub New()
        MyBase.New()
        m_category = "ET"
        ' The caption, message and tooltip are fixed when the command is built. After that they do
        ' not follow changes to the license flag.
        If ProductConstants.IsLicenseChecked Then
            m_caption = "Xunqing Komen 1212..."
            m_message = "Xunqing Komen 1212..."
            m_toolTip = "Xunqing Komen 1212..."
        Else
            m_caption = "Request Support Report"
            m_message = "Request Support Report"
            m_toolTip = "Request Support Report"
        End If
        m_name = "ETSRequest" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' CheckSigs runs first. Then 2×[5] + [2] + [9] + 2×[8] must equal 28, or the command is
        ' disabled before the hook is examined.
        Call LookupTables.CheckSigs()
        If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
            m_enabled = False
            Exit Sub
        End If
        ' When the hook is Nothing, m_enabled is left at the base class's value.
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

    Public Overrides Sub OnClick()
        Dim sInput As String = String.Empty
        Dim sLic As String = String.Empty

        ' The flag is read at click time, so the form chosen follows the current flag rather than
        ' the one used for the caption.
        If ProductConstants.IsLicenseChecked Then
            Dim g_frmSupport As New ConnectionForm
            ' With Manual start position, the form opens at its own Location setting instead of
            ' being centered on ArcMap.
            g_frmSupport.StartPosition = FormStartPosition.Manual
            g_frmSupport.ShowDialog()
            g_frmSupport.Dispose()
        Else
            ' The export form is modal, and it is disposed once it closes, whatever result it
            ' returns.
            Dim g_frmRequest As New SaveExportForm
            Dim dr As DialogResult
            dr = g_frmRequest.ShowDialog()
            g_frmRequest.Dispose()
        End If
    End Sub

End Class
End Namespace
