Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports VB = Microsoft.VisualBasic
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Command that opens the log viewer as a modal dialog.
''' </summary>
<ComClass(ETSLog.ClassId, ETSLog.InterfaceId, ETSLog.EventsId), _
 ProgId("FenlaNia.ETSLog")> _
Public NotInheritable Class ETSLog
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
		Dim regKey As String = String.Format("{{{0}}}", registerType.GUID)
		MxCommands.Register(regKey)
	End Sub

	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("{{{0}}}", registerType.GUID)
		MxCommands.Unregister(regKey)
	End Sub

#End Region

#Region "COM GUIDs"
	' These  GUIDs provide the COM identity for this class 
	' and its COM interfaces. If you change them, existing 
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "c0968067-2b91-4e45-a604-ef8c03eee848"
	Public Const InterfaceId As String = "adea9939-7dc6-4339-a9b8-9f5d6102f94f"
	Public Const EventsId As String = "335f22dd-dc14-4c71-9763-6f32537b07e1"
#End Region

	Public Sub New()
		MyBase.New()
		m_category = "ET"
		m_caption = "Custom Panel"
		m_message = "Custom Panel"
		m_toolTip = "Custom Panel"
		m_name = "ETSLog" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
	End Sub

	Public Overrides Sub OnCreate(ByVal hook As Object)
		' CheckSigs runs before PrimaryIndexes is read. If the weighted sum is not 28, the command
		' stays disabled and the hook is not stored.
		Call LookupTables.CheckSigs()
		If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
			m_enabled = False
			Exit Sub
		End If
		' With a null hook, m_enabled keeps the value set by the base class.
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
        ' A new form is created on each click. ShowDialog blocks the host until the form is
        ' closed.
        Dim frmLog As New LogViewerForm
        If Not frmLog Is Nothing And Not frmLog.Disposing Then
            Dim dr As DialogResult
            dr = frmLog.ShowDialog()
            frmLog.Dispose()
        End If
    End Sub

End Class
End Namespace
