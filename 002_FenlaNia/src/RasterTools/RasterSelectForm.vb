Imports VB = Microsoft.VisualBasic
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Namespace RasterTools
Friend Class RasterSelectForm
	Inherits System.Windows.Forms.Form
	
	Private g_appThisApplication As IApplication
	Private g_docThisDocument As IMxDocument
	
	''' <summary>
	''' Event handlers are attached in code after the designer builds the controls.
	''' </summary>
	Public Sub New()
		InitializeComponent()
		AddHandler FormClosed, AddressOf RasterSelectForm_FormClosed
		AddHandler RasterComboBox.DropDown, AddressOf RasterComboBox_DropDown
		AddHandler RasterComboBox.TextChanged, AddressOf RasterComboBox_TextChanged
		AddHandler RasterComboBox.KeyPress, AddressOf RasterComboBox_KeyPress
	End Sub
	
	''' <summary>
	''' The document and application are only stored here, supplied by the caller.
	''' </summary>
	Public WriteOnly Property MxDocument() As IMxDocument
		Set(ByVal value As IMxDocument)
			g_docThisDocument = value
		End Set
	End Property
	
	Public WriteOnly Property ArcApplication() As IApplication
		Set(ByVal value As IApplication)
			g_appThisApplication = value
		End Set
	End Property
	
End Class
End Namespace
