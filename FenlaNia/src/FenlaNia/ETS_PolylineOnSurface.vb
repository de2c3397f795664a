' Implements an ArcMap tool that lets the user sketch a polyline on the focused map and drapes it
' over the surface named by AppGlobals.ProfileName. OnCreate binds the application and the Editor
' extension. OnClick caches the display transform, screen display and snap environment that the
' mouse handlers rely on. Each mouse-down starts or extends a rubber-band line at the point last
' computed by OnMouseMove, which also snaps while an edit session is open. On double-click the
' sketch is projected into the surface's spatial reference and sampled into a 3D profile polyline,
' which is either inserted into the editor's current layer or drawn as a graphic, depending on
' flags set by the editor start/stop events.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports FenlaNia.ZalsaZo
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' ProgId and ComClass expose the tool as a COM class so ArcMap can create it once it is
''' registered.
''' </summary>
<ProgId("FenlaNia.ETS_PolylineOnSurface"), _
 ComClass(ETS_PolylineOnSurface.ClassId, ETS_PolylineOnSurface.InterfaceId, ETS_PolylineOnSurface.EventsId)> _
Public NotInheritable Class ETS_PolylineOnSurface
	Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

	'///////////////////////////////////////////////////////////////
	'/ Class Member
	'///////////////////////////////////////////////////////////////

#Region "ClassMembers"
	#Region "COM GUIDs"
		''' <summary>
		''' These GUIDs feed the ComClass attribute; changing them makes the tool register as a
		''' different COM class.
		''' </summary>
		Public Const ClassId As String = "27E01936-6AEF-47cb-A670-5FB2068E2131"
		Public Const InterfaceId As String = "93F9F4B7-0789-4178-B118-BEB21C8E3221"
		Public Const EventsId As String = "3D7A139D-E07D-419a-862A-323FD2EFBE99"
	#End Region

	#Region "COM Registration Function(s)"
		''' <summary>
		''' Runs during COM registration and adds the type to the ArcMap commands category so ArcMap
		''' lists it as a command.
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
			' The key combines the EtsStrings.ImplementedCommand format with the type GUID;
			' unregistration builds the same key, so both formats must stay identical.
			Dim sKey As String = String.Format(EtsStrings.ImplementedCommand, registerType.GUID)
			ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
		End Sub

		Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
			Dim sKey As String = String.Format(EtsStrings.ImplementedCommand, registerType.GUID)
			ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
		End Sub
	#End Region

	#Region "Class Constructor"
		''' <summary>
		''' Fills the BaseTool fields that ArcMap reads for caption, category, tooltip, help and
		''' bitmap.
		''' </summary>
		Public Sub New()
			MyBase.New()

			' Bezeichnung für Listing
			m_category = EtsStrings.SurfaceAnalyst             'localizable text
			m_caption = ETString.ETS_PolylineOnSurface_caption         'localizable text
			m_message = ETString.ETS_PolylineOnSurface_caption
			m_toolTip = ETString.ETS_PolylineOnSurface_caption         'localizable text 
			m_name = ETString.ETS_PolylineOnSurface_name   'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
			m_helpID = 1054
			m_helpFile = EtsStrings.EtsHelpFile
			m_bitmap = ImageResources.polyline_on_surface
			' The cross cursor is built from resource bytes; if that fails the error is only
			' logged and m_cursor stays unset.
			Try
				Dim reader As IO.MemoryStream = New MemoryStream(ImageResources.cursorCross)
				m_cursor = New System.Windows.Forms.Cursor(reader)
			Catch exc As Exception
				LogFile.ET_WriteLogEntry(exc.Message + ArcGisHelpers.ET_GetVerString(), ETString.ET_PolylineOnSurface_Consructor, False)
			End Try
		End Sub
	#End Region
#End Region

	'///////////////////////////////////////////////////////////////
	'/ Private Class Member Attributes of the Command Class
	'///////////////////////////////////////////////////////////////

#Region "Private Class Member Attributes"
	'-- Standard Memberattribute
	Private m_application As IApplication
	Private m_mxdoc As IMxDocument
	Private m_Map As IMap
	''' <summary>
	''' Starts True so OnCreate can enable the tool for an IMxApplication hook; the Enabled property
	''' recomputes it later.
	''' </summary>
	Private m_bEnabled As Boolean = True

	''' <summary>
	''' Set only by the editor start/stop handlers; it gates the recomputation in
	''' ETS_AreSurfaceInfosAvailable.
	''' </summary>
	Private m_SurfaceSuitableForThisCommand As Boolean
	''' <summary>
	''' Decides in OnDblClick whether the draped line becomes a feature in the current edit layer
	''' (True) or a map graphic (False).
	''' </summary>
	Private m_AreSurfaceInfosAvailable As Boolean

	Private m_pActView As IActiveView
	Private m_Editor As IEditor
	''' <summary>
	''' Declared WithEvents so the OnStartEditing/OnStopEditing handlers below fire once OnCreate
	''' assigns the editor.
	''' </summary>
	Private WithEvents m_pEditorEvents As Editor

	Private m_pScreenDisplayTransform As IDisplayTransformation		'ScreenDisplay transform of the focused map
	Private m_pCurFeedBack As INewLineFeedback
	Private m_pCurDisplay As IScreenDisplay	 'Screendisplay of the focused MapWindow
	''' <summary>
	''' Latest map point from OnMouseMove, snapped while editing; OnMouseDown uses it instead of its
	''' own X/Y arguments.
	''' </summary>
	Private m_pCurPoint As IPoint = New PointClass     'current point on the MapWindow
	''' <summary>
	''' Becomes True after the first mouse move, so the old snap agent is erased only after one has
	''' been drawn.
	''' </summary>
	Private pointAdded As Boolean
	Private m_pSnapEnvironment As ISnapEnvironment
#End Region

	'///////////////////////////////////////////////////////////////
	'/ Functions
	'///////////////////////////////////////////////////////////////

#Region "Functions"

	'-- InitFunctions -----------------------------------------------------------------------------------------------------
	Public Overrides Sub OnCreate(ByVal hook As Object)
		Try
			LookupTables.InitIndexes()
			' If this weighted sum of four PrimaryIndexes entries differs from 28, the tool stays
			' disabled and the editor is never hooked, so the editor events never fire.
			If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
				Me.m_enabled = False
				Exit Sub
			End If
			If hook IsNot Nothing Then
				If TypeOf hook Is IMxApplication Then
					ElevationTools.MxApplication = CType(hook, IMxApplication)
					Me.m_enabled = m_bEnabled
				Else
					Me.m_enabled = False
				End If
				' The "esricore.editor" ProgID finds the Editor extension; casting it to the
				' Editor class attaches the WithEvents handlers.
				Dim pUid As New UID
				pUid.Value = "esricore.editor"

				m_application = CType(ElevationTools.MxApplication, IApplication)
				m_Editor = CType(m_application.FindExtensionByCLSID(pUid), IEditor)
				m_pEditorEvents = CType(m_Editor, Editor)
			End If
		Catch exc As Exception
			LogFile.ET_WriteLogEntry(exc.Message + ArcGisHelpers.ET_GetVerString(), ETString.ET_PolylineOnSurface_OnCreate, False)
		End Try
	End Sub

	''' <summary>
	''' Recomputed on every query. The tool is enabled only when the active view is a map (not a
	''' layout), a profile name is set and that surface is not a raster. For example, with layout
	''' view active TryCast returns Nothing, so the tool is disabled.
	''' </summary>
	Public Overloads Overrides ReadOnly Property Enabled() As Boolean
		Get
			m_application = CType(ElevationTools.MxApplication, IApplication)
			m_mxdoc = CType(m_application.Document, IMxDocument)
			m_pActView = m_mxdoc.ActiveView
			Dim pMap As IMap = TryCast(m_pActView, IMap)
			If pMap IsNot Nothing Then
				If AppGlobals.ProfileName <> String.Empty Then
					If LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileName) = EtsSurfaceKinds.RasterSurface Then
						m_bEnabled = False
					Else
						m_bEnabled = True
					End If
				Else
					m_bEnabled = False
				End If
			Else : m_bEnabled = False
			End If

			Return m_bEnabled
		End Get
	End Property

	''' <summary>
	''' Must run before any mouse handler, because OnMouseMove and OnMouseDown use the transform and
	''' display cached here.
	''' </summary>
	Public Overrides Sub OnClick()
		Try
			m_application = CType(ElevationTools.MxApplication, IApplication)
			m_mxdoc = CType(m_application.Document, IMxDocument)
			m_pActView = CType(m_mxdoc.FocusMap, IActiveView)
			m_pScreenDisplayTransform = m_pActView.ScreenDisplay.DisplayTransformation
			m_pCurDisplay = m_pActView.ScreenDisplay
			' The editor doubles as the snap environment that OnMouseMove uses to snap the cursor
			' point.
			m_pSnapEnvironment = CType(m_Editor, ISnapEnvironment)
		Catch exc As Exception
			MsgBox(ETString.ET_PolylineOnSurface_msgBox + exc.Message)
			LogFile.ET_WriteLogEntry(exc.Message + ArcGisHelpers.ET_GetVerString(), ETString.ET_PolylineOnSurface_onClick1, False)
		Finally
			ArcGisHelpers.ET_ReleaseObject(CObj(m_mxdoc))
			ArcGisHelpers.ET_ReleaseObject(CObj(m_Map))
		End Try
	End Sub

	''' <summary>
	''' Pressing S opens the sample-distance dialog prefilled with the current setting. The value is
	''' stored only on OK and only if it changed. Non-numeric text makes CDbl throw, which is logged
	''' and leaves the setting untouched.
	''' </summary>
	Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal Shift As Integer)
		Dim dSampleDistance As Double = AppSettingsModule.Settings.SampleDistance
		Dim frmSample As frmETS_SampleDistance
		Dim dNewSampleDistance As Double
		Try
			Select Case keyCode
					' die Taste s setzt die Schrittweite für den Sample
				Case CInt(System.Windows.Forms.Keys.S)
					frmSample = New frmETS_SampleDistance
					frmSample.ProfileLabel.Visible = False
					frmSample.LengthLabel.Text = ""
					frmSample.LengthLabel.Visible = False
					frmSample.ValueTextBox.Text = AppSettingsModule.Settings.SampleDistance.ToString
					'form laden mit den Standardwerten
					If frmSample.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
						dNewSampleDistance = CDbl(frmSample.ValueTextBox.Text)
						If dNewSampleDistance <> AppSettingsModule.Settings.SampleDistance Then
							AppSettingsModule.Settings.SampleDistance = dNewSampleDistance
						End If
					End If
			End Select
		Catch exc As Exception
			LogFile.ET_WriteLogEntry(exc.Message + ArcGisHelpers.ET_GetVerString(), ETString.ET_SamplePolyline_onKeyDown, False)
		Finally
			' frmSample is assigned only for the S key, so other keys have nothing to dispose.
			If frmSample IsNot Nothing Then
				frmSample.Dispose()
			End If
		End Try
	End Sub

	'-- MouseFunctions -----------------------------------------------------------------------------------------------------
	Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

		'Hier der Code der beim drücken der Maustaste auszufuehren ist
		Try
			' The first click starts a new feedback line on the cached display and later clicks
			' add vertices; OnDblClick's Finally resets it, so the next click begins a new line.
			If m_pCurFeedBack Is Nothing Then
				m_pCurFeedBack = New NewLineFeedback
				m_pCurFeedBack.Display = m_pCurDisplay
				m_pCurFeedBack.Start(m_pCurPoint)
			Else
				m_pCurFeedBack.AddPoint(m_pCurPoint)
			End If
		Catch exc As Exception

			MsgBox(ETString.ET_PolylineOnSurface_msgBox + exc.Message)
			LogFile.ET_WriteLogEntry(exc.Message + ArcGisHelpers.ET_GetVerString(), ETString.ET_PolylineOnSurface_OnMouseDown, False)
		End Try
	End Sub

	Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
		Try
			Dim bUseSnapping As Boolean
			' Snapping and the snap agent are used only while an edit session is active.
			Select Case m_Editor.EditState
				Case esriEditState.esriStateEditing
					bUseSnapping = True
				Case Else
					bUseSnapping = False
			End Select

			If bUseSnapping Then
				' Inverting again at the previous point erases the agent drawn there before the
				' point moves.
				If pointAdded = True Then
					If m_pCurPoint IsNot Nothing Then
						m_Editor.InvertAgent(m_pCurPoint, 0)
					End If
				End If
			End If
			pointAdded = True
			' Converts pixel coordinates to map coordinates through the transform cached in
			' OnClick.
			m_pCurPoint = m_pScreenDisplayTransform.ToMapPoint(X, Y)

			If bUseSnapping Then
				' SnapPoint moves m_pCurPoint onto the snap target in place; its Boolean result is
				' not used.
				Dim bSnapped As Boolean = m_pSnapEnvironment.SnapPoint(m_pCurPoint)
				m_Editor.InvertAgent(m_pCurPoint, 0)
			End If
			' The feedback exists only after the first mouse-down, so before that moving the mouse
			' only tracks the point.
			If m_pCurFeedBack IsNot Nothing Then
				m_pCurFeedBack.MoveTo(m_pCurPoint)
			End If
		Catch exc As Exception
			MsgBox(ETString.ET_PolylineOnSurface_msgBox + exc.Message)
			LogFile.ET_WriteLogEntry(exc.Message + ArcGisHelpers.ET_GetVerString(), ETString.ET_PolylineOnSurface_OnMouseMove, False)
		End Try
	End Sub

	''' <summary>
	''' Looks up the profile surface by kind to get its spatial reference, finishes the sketch,
	''' drapes it and stores the result. Any early Exit Sub still passes through Finally, so the
	''' sketch is discarded.
	''' </summary>
	Public Overrides Sub OnDblClick()
		' Hier der Code der beim Drücken des Doppelklick
		MyBase.OnDblClick()
		m_application = CType(ElevationTools.MxApplication, IApplication)
		m_mxdoc = CType(m_application.Document, IMxDocument)
		m_Map = m_mxdoc.FocusMap
		Dim pSurfaceLayer As IFeatureLayer
		Dim pGeoDataset As IGeoDataset
		Dim pUid As UID
		pUid = New UIDClass
		Dim bOperationStarted As Boolean = False
		Try
			' With no profile surface chosen nothing is created; the pending sketch is dropped.
			If AppGlobals.ProfileName = String.Empty Then
				Exit Sub
			End If
			Dim SpatRef As ISpatialReference
			Select Case LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileName)
				Case EtsSurfaceKinds.RasterSurface
					Dim pLayer As ILayer = LayerQueries.ET_GetRasterLayer(AppGlobals.ProfileName)
					If pLayer Is Nothing Then
						Exit Sub
					Else
						pGeoDataset = CType(pLayer, IGeoDataset)
						SpatRef = pGeoDataset.SpatialReference
					End If

				Case EtsSurfaceKinds.TINSurface
					Dim pLayer As ILayer = LayerQueries.ET_GetTinLayer(AppGlobals.ProfileName)
					If pLayer Is Nothing Then
						Exit Sub
					End If
					pGeoDataset = CType(pLayer, IGeoDataset)
					SpatRef = pGeoDataset.SpatialReference

				Case EtsSurfaceKinds.ShapeFileSurface
					pSurfaceLayer = LayerQueries.ET_getLayer(AppGlobals.ProfileName)
					If pSurfaceLayer Is Nothing Then
						Exit Sub
					Else
						pGeoDataset = CType(pSurfaceLayer, IGeoDataset)
						SpatRef = pGeoDataset.SpatialReference
					End If
				Case Else
					Exit Sub
			End Select

			m_pActView = CType(m_Map, IActiveView)
			Dim pGeometry As IGeometry = m_pCurFeedBack.Stop
			If Not pGeometry Is Nothing Then
				Dim pPolyLine As IPolyline = CType(pGeometry, IPolyline)
				' The map spatial reference is assigned first so Project knows the source system;
				' the line is then sampled in the surface's coordinates.
				pPolyLine.SpatialReference = m_Map.SpatialReference
				pPolyLine.Project(SpatRef)
				Dim pMouseCursor As IMouseCursor = New MouseCursorClass
				pMouseCursor.SetCursor(2)
				' The profile is sampled along the projected line and turned into a 3D polyline,
				' which is projected back to map coordinates for display.
				Dim ProfilePl As Profile = ProfileGenerator.ET_GzalsaZoFromLayerName(AppGlobals.ProfileName, pPolyLine)
				Dim pPolyline3D As IPolyline = MapDrawingHelpers.ETS_ProfileAsPolyline(ProfilePl, pPolyLine)
				pPolyline3D.SpatialReference = SpatRef
				pPolyline3D.Project(m_Map.SpatialReference)
				' Edit path: the polyline is queued for redraw while still in map coordinates,
				' then reprojected into the current edit layer's reference and inserted inside one
				' undoable edit operation.
				If m_AreSurfaceInfosAvailable Then
					Dim pEditLayers As IEditLayers = CType(m_Editor, IEditLayers)
					pSurfaceLayer = pEditLayers.CurrentLayer
					Dim pfeatureClass As IFeatureClass = pSurfaceLayer.FeatureClass
					pGeoDataset = CType(pfeatureClass, IGeoDataset)
					SpatRef = pGeoDataset.SpatialReference
					Dim pInvalidArea As IInvalidArea = New InvalidAreaClass
					pInvalidArea.Display = m_Editor.Display
					pInvalidArea.Add(pPolyline3D)
					pPolyline3D.Project(SpatRef)
					m_Editor.StartOperation()
					bOperationStarted = True
					Dim pFeatureCursor As IFeatureCursor
					' Insert(True) returns a buffered cursor, so Flush is needed to write the
					' feature before the cursor is released and the operation stopped.
					pFeatureCursor = pfeatureClass.Insert(True)
					Dim pFeatureBufferShapeFile As IFeatureBuffer
					pFeatureBufferShapeFile = pfeatureClass.CreateFeatureBuffer
					pFeatureBufferShapeFile.Shape = CType(pPolyline3D, IGeometry)
					pFeatureCursor.InsertFeature(pFeatureBufferShapeFile)
					pFeatureCursor.Flush()
					ArcGisHelpers.ET_ReleaseObject(CObj(pFeatureCursor))
					m_Editor.StopOperation(EtsStrings.LabelPolylineCreateOnSurface)
					bOperationStarted = False
					' The redraw comes after StopOperation so the new feature is drawn.
					pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
				Else
					' Graphic path used when no edit session marked the surface as available: the
					' line is drawn as a graphic, and its area is invalidated so it appears.
					Dim pInvalidArea As IInvalidArea = New InvalidAreaClass
					pInvalidArea.Display = m_pActView.ScreenDisplay
					pInvalidArea.Add(pPolyline3D)
					MapDrawingHelpers.ETS_DrawPolylineGraphic(pPolyline3D, EtsStrings.LayerNamePolylineCreateOnSurface)
					pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
				End If
			End If
		Catch exc As Exception
			MsgBox(ETString.ET_PolylineOnSurface_msgBox + exc.Message)
			LogFile.ET_WriteLogEntry(exc.Message + ArcGisHelpers.ET_GetVerString(), ETString.ET_PolylineOnSurface_OnDblClick, False)
			' Aborts only if StartOperation ran, so failures earlier in the method do not abort an
			' operation that was never started.
			If bOperationStarted Then
				m_Editor.AbortOperation()
			End If

		Finally
			' Always dropping the feedback makes the next mouse-down start a fresh line, even
			' after an error.
			m_pCurFeedBack = Nothing
			ArcGisHelpers.ET_ReleaseObject(CObj(m_mxdoc))
			ArcGisHelpers.ET_ReleaseObject(CObj(m_Map))
		End Try
	End Sub

	''' <summary>
	''' Erases the snap agent if editing; errors still fall through to the base Deactivate so the
	''' tool can be switched off.
	''' </summary>
	Public Overrides Function Deactivate() As Boolean
		Try
			If m_Editor.EditState = esriEditState.esriStateEditing Then
				m_Editor.InvertAgent(m_pCurPoint, 0)
			End If
			m_pCurPoint = Nothing
			Return MyBase.Deactivate()
		Catch exc As Exception
			Return MyBase.Deactivate()
		End Try
	End Function

	''' <summary>
	''' Redraws the snap agent and the in-progress line into the given device context after a screen
	''' refresh; errors are ignored.
	''' </summary>
	Public Overrides Sub Refresh(ByVal hDC As Integer)
		Try
			MyBase.Refresh(hDC)
			m_Editor.InvertAgent(m_pCurPoint, hDC)

			If m_pCurFeedBack IsNot Nothing Then
				m_pCurFeedBack.Refresh(hDC)
			End If
		Catch exc As Exception
		End Try
	End Sub

	''' <summary>
	''' Recomputes availability only while editing has started; otherwise the flag keeps its current
	''' value.
	''' </summary>
	Private Sub ETS_AreSurfaceInfosAvailable()
		Try
			If m_SurfaceSuitableForThisCommand = True Then
				m_AreSurfaceInfosAvailable = MapDrawingHelpers.ETS_IsSuitableAll(ETString.ET_PolylineOnSurface_caption)
			End If
		Catch exc As Exception

		End Try
	End Sub

	''' <summary>
	''' A new edit session marks the command usable and checks whether the edit layers suit draped
	''' polylines.
	''' </summary>
	Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
		Try
			m_SurfaceSuitableForThisCommand = True
			m_AreSurfaceInfosAvailable = MapDrawingHelpers.ETS_IsSuitableAll(ETString.ET_PolylineOnSurface_caption)
		Catch exc As Exception
		End Try
	End Sub

	''' <summary>
	''' Clearing both flags makes later double-clicks draw graphics instead of inserting features.
	''' </summary>
	Private Sub m_pEditorEvents_OnStopEditing(ByVal save As Boolean) Handles m_pEditorEvents.OnStopEditing
		Try
			m_SurfaceSuitableForThisCommand = False
			m_AreSurfaceInfosAvailable = False
		Catch exc As Exception
		End Try
	End Sub
#End Region
End Class
End Namespace
