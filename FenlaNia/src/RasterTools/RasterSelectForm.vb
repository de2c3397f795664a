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

	Private Sub RasterSelectForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
	End Sub

	' The list is filled again on every drop-down, so it shows the map's current surfaces.
	Private Sub RasterComboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs)
		ProfileGenerator.ETS_PopulateHydroCombo(Me)
	End Sub

	' Moves the caret back to the start after every text change; the chosen raster is the one the
	' hydrologic map tools read.
	Private Sub RasterComboBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		RasterComboBox.SelectionStart = 0
		AppGlobals.ProfileCaption = RasterComboBox.Text
	End Sub

	' Enter (character 13) removes any highlighted selection in the box.
	Private Sub RasterComboBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		If e.KeyChar = Chr(13) Then RasterComboBox.SelectionLength = 0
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
