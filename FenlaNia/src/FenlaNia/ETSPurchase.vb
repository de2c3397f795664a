Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Security
Imports RasterTools


Namespace FenlaNia
''' <summary>
''' Command that opens the purchase page in the default browser.
''' </summary>
<ComClass(ETSPurchase.ClassId, ETSPurchase.InterfaceId, ETSPurchase.EventsId), _
 ProgId("FenlaNia.ETSPurchase")> _
Public NotInheritable Class ETSPurchase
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
	Public Const ClassId As String = "06d5d7cb-222d-420a-a1c0-a911661445b1"
	Public Const InterfaceId As String = "1fe1accd-2be9-4b72-8cdb-ed3892bda3db"
	Public Const EventsId As String = "70972679-c3ab-40f3-a084-69b005050a1f"
#End Region

	Public Sub New()
		MyBase.New()
		m_category = "ET"
		m_caption = "Purchase a License..."
		m_message = "Purchase a License..."
		m_toolTip = "Purchase a License..."
		m_name = "ETSPurchase" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
	End Sub

	Public Overrides Sub OnCreate(ByVal hook As Object)
		' Same gate as the other commands: if the weighted sum is not 28, the command stays
		' disabled and no hook is stored.
		Call LookupTables.CheckSigs()
		If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
			m_enabled = False
			Exit Sub
		End If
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

        ' The browser executable is started with the page as its argument. An empty FileName makes
        ' Start throw InvalidOperationException, which is not caught here.
        Dim p_objProcess As New Process

        p_objProcess.StartInfo.FileName = ArcGisHelpers.GetDefaultBrowser()
        p_objProcess.StartInfo.Arguments = "http://www.et-support.com"

        p_objProcess.Start()
    End Sub

End Class
End Namespace
