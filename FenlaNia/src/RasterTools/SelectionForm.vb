Namespace RasterTools
''' <summary>
''' A dialog that selects graphics in the focus map by name and geometry type, then groups or
''' deletes the current selection through MapDrawingHelpers. After each of these actions it rewrites
''' SelectedLabel from ET_CountSelectedGraphics, so the label follows the map's selection.
''' </summary>
Friend Class SelectionForm
	Inherits System.Windows.Forms.Form

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		InitializeComponent()
		' Handlers are attached only after InitializeComponent, which creates the buttons they
		' reference.
		AddHandler SelectButton.Click, AddressOf SelectButton_Click
		AddHandler CloseButton.Click, AddressOf CloseButton_Click
		AddHandler GroupElementsButton.Click, AddressOf GroupElementsButton_Click
		AddHandler DeleteButton.Click, AddressOf DeleteButton_Click
	End Sub

	' Selects the focus map's graphics of the chosen name (and geometry type), either as a new
	' selection or added to the current one.
	Private Sub SelectButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
		Dim pMxd As ESRI.ArcGIS.ArcMapUI.IMxDocument = pApp.Document
		Dim pGC As ESRI.ArcGIS.Carto.IGraphicsContainer = pMxd.FocusMap
		Dim pSel As ESRI.ArcGIS.Carto.IGraphicsContainerSelect = pMxd.FocusMap
		' HowComboBox index 1 adds to the current selection; any other index, including -1, clears
		' it first.
		If HowComboBox.SelectedIndex <> 1 Then pSel.UnselectAllElements()
		pGC.Reset()
		Dim pElement As ESRI.ArcGIS.Carto.IElement = pGC.Next
		Do Until pElement Is Nothing
			' The name must equal NamesComboBox.Text exactly, and TypeMatches must also accept the
			' geometry.
			If CType(pElement, ESRI.ArcGIS.Carto.IElementProperties).Name = NamesComboBox.Text AndAlso TypeMatches(pElement.Geometry) Then pSel.SelectElement(pElement)
			pElement = pGC.Next
		Loop
		' Refreshing the map's active view redraws it so the changed selection shows.
		CType(pMxd.FocusMap, ESRI.ArcGIS.Carto.IActiveView).Refresh()
		SelectedLabel.Text = MapDrawingHelpers.ET_CountSelectedGraphics().ToString
	End Sub

	Private Function TypeMatches(ByVal pGeometry As ESRI.ArcGIS.Geometry.IGeometry) As Boolean
		' An element without geometry matches only when the type box has index 0 or -1.
		If pGeometry Is Nothing Then Return TypesComboBox.SelectedIndex <= 0
		' Indexes 1 to 3 require point, polyline or polygon; index 2 with a point geometry returns
		' False.
		Select Case TypesComboBox.SelectedIndex
			Case 1
				Return pGeometry.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
			Case 2
				Return pGeometry.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
			Case 3
				Return pGeometry.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
		End Select
		' Index 0, -1 or any index above 3 accepts every geometry type.
		Return True
	End Function

	Private Sub GroupElementsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		MapDrawingHelpers.ET_GroupSelectedGraphics()
		SelectedLabel.Text = MapDrawingHelpers.ET_CountSelectedGraphics().ToString
	End Sub

	Private Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		MapDrawingHelpers.ET_DeleteSelectedGraphics()
		SelectedLabel.Text = MapDrawingHelpers.ET_CountSelectedGraphics().ToString
	End Sub

	Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.Close()
	End Sub
End Class
End Namespace
