Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Windows.Forms
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Command of the hydrology toolbar that opens the ET Fill Sinks wizard.
''' </summary>
<ComClass(ETSFillSinks.ClassId, ETSFillSinks.InterfaceId, ETSFillSinks.EventsId), _
 ProgId("FenlaNia.ETSFillSinks")> _
Public NotInheritable Class ETSFillSinks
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
	Public Const ClassId As String = "a1d89187-c0d5-4cbb-b951-449a8774731a"
	Public Const InterfaceId As String = "ba9f48bf-34be-46fb-ba9b-dd84f98e5a72"
	Public Const EventsId As String = "b956bce3-99ae-45ad-87c1-d1e5f63a4c11"
#End Region

	Public Sub New()
		MyBase.New()
		m_category = "ET"
		m_caption = "ET Fill Sinks"
		m_message = "Fills the depressions (sinks) of a DEM"
		m_toolTip = "Fills the depressions (sinks) of a DEM"
		m_name = "ETSFillSinks" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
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
		Dim frmWizard As New frmETG_FillDepressions
		Dim dr As DialogResult = frmWizard.ShowDialog()
	End Sub
End Class
End Namespace
