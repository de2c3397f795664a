' Builds the "ET Surface" ArcMap menu, which lists the add-in's commands by ProgId with a
' separator between each group. The shared register and unregister hooks add or remove the class's
' CLSID in the ArcMap command-bars component category, which is how ArcMap finds the menu. Every
' string passed to AddItem must match the ProgId of a registered command class. One entry depends
' on ProductConstants.IsLicenseChecked, and that flag is read only once, when the menu object is
' built.
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports RasterTools


Namespace FenlaNia
''' <summary>
''' Menu that collects the add-in's commands. Each item string is the ProgId of its command class.
''' </summary>
<ComClass(ETSHelpMenu.ClassId, ETSHelpMenu.InterfaceId, ETSHelpMenu.EventsId), _
 ProgId("FenlaNia.ETSHelpMenu")> _
Public NotInheritable Class ETSHelpMenu
	Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseMenu

#Region "COM GUIDs"
	' These  GUIDs provide the COM identity for this class 
	' and its COM interfaces. If you change them, existing 
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "6bb4de29-2fc4-47c2-b596-34efab6219e3"
	Public Const InterfaceId As String = "a5359828-9339-4243-aefa-187f8a448aed"
	Public Const EventsId As String = "50d4d95e-57c2-434d-91d8-e2a4ccbe3ee0"
#End Region

	''' <summary>
	''' Runs during COM registration of the assembly, for example through regasm or the installer's
	''' RegisterAssembly call.
	''' </summary>
	<ComRegisterFunction(), ComVisible(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		ArcGISCategoryRegistration(registerType)
	End Sub

	<ComUnregisterFunction(), ComVisible(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		ArcGISCategoryUnregistration(registerType)
	End Sub

	Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
		' The "{{{0}}}" format wraps the GUID in braces, so this class becomes
		' "{6bb4de29-2fc4-47c2-b596-34efab6219e3}", the form the category registrar expects.
		Dim regKey As String = String.Format("{{{0}}}", registerType.GUID)
		MxCommandBars.Register(regKey)
	End Sub

	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim regKey As String = String.Format("{{{0}}}", registerType.GUID)
		MxCommandBars.Unregister(regKey)
	End Sub

	''' <summary>
	''' The order of the AddItem calls is the order of the menu. Each BeginGroup marks the next item
	''' added as the start of a new group.
	''' </summary>
	Public Sub New()
		' Some entries carry the "FenlaNia." prefix and some do not. Each string is used as it
		' stands, so each must match a ProgId exactly.
		MyBase.AddItem("ETSSetVerbosity")
        MyBase.BeginGroup()
        MyBase.AddItem("FenlaNia.ETSPurchase")
        MyBase.BeginGroup()
        MyBase.AddItem("FenlaNia.ETSLog")
        MyBase.BeginGroup()
        MyBase.AddItem("FenlaNia.ETSRasterCalc")
        MyBase.BeginGroup()
        MyBase.AddItem("ETSReclassifyBm")
        MyBase.BeginGroup()
        MyBase.AddItem("FenlaNia.ETSRegister")
        MyBase.BeginGroup()
        ' This item is added only while the license flag is false. Because the constructor runs
        ' once, changing the flag later does not change the menu.
        If Not ProductConstants.IsLicenseChecked Then
            MyBase.AddItem("ETSInstallChina")
        End If
        ' This call runs whether or not the conditional item was added, so ETSRequest always
        ' starts its own group.
        MyBase.BeginGroup()
        MyBase.AddItem("FenlaNia.ETSRequest")
	End Sub

	Public Overrides ReadOnly Property Caption() As String
		Get
			Return "ET Surface"
		End Get
	End Property
	''' <summary>
	''' Name is the menu's identifier, while Caption is the text the user sees.
	''' </summary>
	Public Overrides ReadOnly Property Name() As String
		Get
			Return "ETSHelpMenu"
		End Get
	End Property
End Class
End Namespace
