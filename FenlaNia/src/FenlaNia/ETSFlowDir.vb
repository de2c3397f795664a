Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs

Namespace FenlaNia
''' <summary>
''' Command of the hydrology toolbar that opens the ET Flow Direction (D8) wizard.
''' </summary>
<ComClass(ETSFlowDir.ClassId, ETSFlowDir.InterfaceId, ETSFlowDir.EventsId), _
 ProgId("FenlaNia.ETSFlowDir")> _
Public NotInheritable Class ETSFlowDir
	Inherits ETSWizardCommand

	' The class's COM identity; registrations and saved toolbar layouts find it by these.
	Public Const ClassId As String = "f93495b8-4a31-4b10-9d57-0eceba5bcaf3"
	Public Const InterfaceId As String = "cdde5ee1-d4db-4c0a-9e31-2266b79a71aa"
	Public Const EventsId As String = "121d0a3c-879a-49c5-abca-6cce2f7af613"

	<ComRegisterFunction(), ComVisible(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		MxCommands.Register(String.Format("{{{0}}}", registerType.GUID))
	End Sub

	<ComUnregisterFunction(), ComVisible(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		MxCommands.Unregister(String.Format("{{{0}}}", registerType.GUID))
	End Sub

	Public Sub New()
		MyBase.New()
		m_category = "ET"
		m_caption = "ET Flow Direction (D8)"
		m_message = "Creates the D8 flow direction raster of a DEM"
		m_toolTip = "Creates the D8 flow direction raster of a DEM"
		m_name = "ETSFlowDir" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
	End Sub

	Protected Overrides Function CreateWizard() As Form
		Return New frmETG_FlowDirD8
	End Function
End Class
End Namespace
