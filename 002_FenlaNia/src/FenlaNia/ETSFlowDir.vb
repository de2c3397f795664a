Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Windows.Forms
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Command of the hydrology toolbar that opens the ET Flow Direction (D8) wizard.
''' </summary>
<ComClass(ETSFlowDir.ClassId, ETSFlowDir.InterfaceId, ETSFlowDir.EventsId), _
 ProgId("FenlaNia.ETSFlowDir")> _
Public NotInheritable Class ETSFlowDir
	Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM Registration Function(s)"
	<ComRegisterFunction(), ComVisible(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		' Required for ArcGIS Component Category Registrar support
		ArcGISCategoryRegistration(registerType)
	End Sub

	<ComUnregisterFunction(), ComVisible(False)> _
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
	Public Const ClassId As String = "f93495b8-4a31-4b10-9d57-0eceba5bcaf3"
	Public Const InterfaceId As String = "cdde5ee1-d4db-4c0a-9e31-2266b79a71aa"
	Public Const EventsId As String = "121d0a3c-879a-49c5-abca-6cce2f7af613"
#End Region

	Public Sub New()
		MyBase.New()
		m_category = "ET"
		m_caption = "ET Flow Direction (D8)"
		m_message = "Creates the D8 flow direction raster of a DEM"
		m_toolTip = "Creates the D8 flow direction raster of a DEM"
		m_name = "ETSFlowDir" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
	End Sub

	Public Overrides Sub OnCreate(ByVal hook As Object)
		' The gate of the other ET commands: if the weighted sum is not 28, the command is disabled.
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
		' A fresh wizard on each click; it runs the step itself.
		Dim frmWizard As New frmETG_FlowDirD8
		Dim dr As DialogResult = frmWizard.ShowDialog()
	End Sub
End Class
End Namespace
