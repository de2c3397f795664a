Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs

Namespace FenlaNia
''' <summary>
''' Command of the hydrology toolbar that opens the ET Fill Sinks wizard.
''' </summary>
<ComClass(ETSFillSinks.ClassId, ETSFillSinks.InterfaceId, ETSFillSinks.EventsId), _
 ProgId("FenlaNia.ETSFillSinks")> _
Public NotInheritable Class ETSFillSinks
	Inherits ETSWizardCommand

	' The class's COM identity; registrations and saved toolbar layouts find it by these.
	Public Const ClassId As String = "a1d89187-c0d5-4cbb-b951-449a8774731a"
	Public Const InterfaceId As String = "ba9f48bf-34be-46fb-ba9b-dd84f98e5a72"
	Public Const EventsId As String = "b956bce3-99ae-45ad-87c1-d1e5f63a4c11"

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
		m_caption = "ET Fill Sinks"
		m_message = "Fills the depressions (sinks) of a DEM"
		m_toolTip = "Fills the depressions (sinks) of a DEM"
		m_name = "ETSFillSinks" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
	End Sub

	Protected Overrides Function CreateWizard() As Form
		Return New frmETG_FillDepressions
	End Function
End Class
End Namespace
