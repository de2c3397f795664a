' Provides the "ET Raster Calculator" ArcMap command, which opens a modal calculator form when
' clicked. OnCreate enables the command only if LookupTables.CheckSigs has run and a weighted sum
' of four PrimaryIndexes entries equals 28. It also needs the hook to be the ArcMap application.
' When both hold, the hook is stored in the shared ElevationTools.MxApplication, where other code
' reads the application. The command is registered in the ArcMap commands category, so it can be
' placed on menus such as ET Surface.
Imports System.Runtime.InteropServices
Imports ETSCommonApp
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework


Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI

Imports ESRI.ArcGIS.Geodatabase
Imports FenlaNia.ETSTools
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports RasterTools

Namespace FenlaNia
<ComClass(ETSRasterCalc.ClassId, ETSRasterCalc.InterfaceId, ETSRasterCalc.EventsId), _
 ProgId("FenlaNia.ETSRasterCalc")> _
Public NotInheritable Class ETSRasterCalc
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
		' For this class the brace-wrapped key is "{22fd84f5-afa1-45e5-8865-f324542b0515}".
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
	Public Const ClassId As String = "22fd84f5-afa1-45e5-8865-f324542b0515"
	Public Const InterfaceId As String = "11a465f3-ae99-4ef9-883b-7cf46dba254a"
	Public Const EventsId As String = "5cef6fc7-a9cd-4344-856c-d177f441236f"
#End Region

	Public Sub New()
		MyBase.New()
		m_category = "ET"
		m_caption = "ET Raster Calculator"
		m_message = "Creates Raster Nodes based upon other Nodes"
		m_toolTip = "Creates Raster Nodes based upon other Nodes"
		m_name = "ETSRasterCalc" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
        ' This sets the toolbar icon. The caption, message and tooltip above are what ArcMap shows
        ' for the button, its status bar text and its hover text.
        m_bitmap = ImageResources.calc4

	End Sub

	''' <summary>
	''' CheckSigs must run before the sum is read. The sum is 2×[5] + [2] + [9] + 2×[8], and any
	''' result other than 28 disables the command and returns before the hook is looked at.
	''' </summary>
	Public Overrides Sub OnCreate(ByVal hook As Object)
		Call LookupTables.CheckSigs()
		If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
			m_enabled = False
			Exit Sub
		End If

		' With a null hook, neither branch runs, so m_enabled keeps whatever value the base class
		' gave it.
		If Not hook Is Nothing Then
			' The application is stored in shared state before enabling, so it is set before any
			' command click can need it.
			ElevationTools.MxApplication = CType(hook, IMxApplication)

			'Disable if it is not ArcMap
			If TypeOf hook Is IMxApplication Then
				m_enabled = True
			Else
				m_enabled = False
			End If
		End If
	End Sub

	''' <summary>
	''' The form is shown modally, so ArcMap waits until it closes. It is then disposed explicitly,
	''' because ShowDialog does not dispose it.
	''' </summary>
	Public Overrides Sub OnClick()
		Dim frmRasterCalc As New frmETG_RasterCalc

		Dim dr As DialogResult
		dr = frmRasterCalc.ShowDialog()
		frmRasterCalc.Dispose()
	End Sub
End Class
End Namespace
