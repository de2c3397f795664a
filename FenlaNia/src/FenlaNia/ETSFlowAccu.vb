Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs

Namespace FenlaNia
''' <summary>
''' Command of the hydrology toolbar that opens the ET Flow Accumulation (D8) wizard.
''' </summary>
<ComClass(ETSFlowAccu.ClassId, ETSFlowAccu.InterfaceId, ETSFlowAccu.EventsId), _
 ProgId("FenlaNia.ETSFlowAccu")> _
Public NotInheritable Class ETSFlowAccu
	Inherits ETSWizardCommand

	' The class's COM identity; registrations and saved toolbar layouts find it by these.
	Public Const ClassId As String = "547cb258-1ced-46c7-a7c4-8d56d53a9b30"
	Public Const InterfaceId As String = "c86ad96a-b3c8-401d-8f37-38cf066aed73"
	Public Const EventsId As String = "0c027a34-edaa-406f-b4b9-64c66ed1dc17"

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
		m_caption = "ET Flow Accumulation (D8)"
		m_message = "Creates the D8 flow accumulation raster of a flow direction raster"
		m_toolTip = "Creates the D8 flow accumulation raster of a flow direction raster"
		m_name = "ETSFlowAccu" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
	End Sub

	Protected Overrides Function CreateWizard() As Form
		Return New frmETG_FlowAccD8
	End Function
End Class
End Namespace
