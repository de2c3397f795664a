' Defines the "ET Hydrology" ArcMap toolbar, which holds three commands in a fixed left-to-right
' order: fill sinks, flow direction and flow accumulation. Registration puts the class's
' brace-wrapped CLSID in the ArcMap command-bars category, and unregistration removes it. Each
' AddItem string must equal the ProgId of a registered command, or that slot cannot be filled.
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ETSCommonApp
Imports ESRI.ArcGIS.Catalog

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessor

Imports System.Runtime.InteropServices

Imports VB = Microsoft.VisualBasic

Namespace FenlaNia
<ComClass(ETSHydrologyToolbar.ClassId, ETSHydrologyToolbar.InterfaceId, ETSHydrologyToolbar.EventsId), _
 ProgId("FenlaNia.ETSHydrologyToolbar")> _
Public NotInheritable Class ETSHydrologyToolbar
	Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseToolbar

#Region "COM GUIDs"
	' These  GUIDs provide the COM identity for this class 
	' and its COM interfaces. If you change them, existing 
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "f66d1c90-5843-4d47-a087-59bfc4c56190"
	Public Const InterfaceId As String = "39bb68a2-35c4-499e-9c93-9d186e5c9905"
	Public Const EventsId As String = "6363c0bd-55ef-42b3-a421-d67cf13a4081"
#End Region

	<ComRegisterFunction(), ComVisible(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		ArcGISCategoryRegistration(registerType)
	End Sub

	<ComUnregisterFunction(), ComVisible(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		ArcGISCategoryUnregistration(registerType)
	End Sub

	Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
		' The GUID is wrapped in braces, giving "{f66d1c90-5843-4d47-a087-59bfc4c56190}" for this
		' class.
		Dim regKey As String = String.Format("{{{0}}}", registerType.GUID)
		MxCommandBars.Register(regKey)
	End Sub

	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("{{{0}}}", registerType.GUID)
		MxCommandBars.Unregister(regKey)
	End Sub

	''' <summary>
	''' No BeginGroup calls are made, so the three commands appear without separators, in the order
	''' they are added.
	''' </summary>
	Public Sub New()
		MyBase.AddItem("FenlaNia.ETSFillSinks")
        MyBase.AddItem("FenlaNia.ETSFlowDir")
        MyBase.AddItem("FenlaNia.ETSFlowAccu")

	End Sub

	Public Overrides ReadOnly Property Caption() As String
		Get
			Return "ET Hydrology"
		End Get
	End Property
	''' <summary>
	''' The internal Name is not the same as the class name or the Caption, so any code that looks
	''' the toolbar up by name must use this exact string.
	''' </summary>
	Public Overrides ReadOnly Property Name() As String
		Get
			Return "ETSGEtHydroTB"
		End Get
	End Property
End Class
End Namespace
