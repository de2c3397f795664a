' An ArcMap tool that lets the user sketch a polygon and turns it into a polygon derived from a
' profile of the surface named by AppGlobals.ProfileName, which can be a raster, TIN or feature
' layer. OnClick must run first, because it caches the display transformation, screen display and
' snap environment that the mouse handlers use. OnMouseMove keeps m_PtMouseActual at the cursor's
' map position, snapped while an edit session is active, and OnMouseDown uses that point to start
' or extend the polygon feedback. OnDblClick stops the sketch, samples the surface along its
' boundary, and then either inserts the result into the editor's current layer or draws it as a
' graphic, depending on m_bProfileFeature. Pressing S opens a dialog that changes the shared
' sample distance setting.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor

Imports RasterTools


Namespace FenlaNia
''' <summary>
''' ComClass exposes the tool to COM under the three GUIDs below, and ArcMap creates it through the
''' ProgId.
''' </summary>
<ComClass(ETS_PolygonOnSurface.ClassId, ETS_PolygonOnSurface.InterfaceId, ETS_PolygonOnSurface.EventsId), ProgId("FenlaNia.ETS_PolygonOnSurface")> _
Public NotInheritable Class ETS_PolygonOnSurface
    Inherits BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs identify the registered class, so changing them breaks any existing registration
    ''' and customisation that refers to the tool.
    ''' </summary>
    Public Const ClassId As String = "24127658-84F3-445b-8485-6E78D7B159E2"
    Public Const InterfaceId As String = "5F498F86-934C-4c9f-8D40-BDDDB7C214C9"
    Public Const EventsId As String = "FBD57484-5FD0-4906-8B86-22B48EDE337F"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM, and adds the class to the ArcMap command
    ''' category.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''' <summary>
    ''' Mirror of RegisterFunction, run on COM unregistration.
    ''' </summary>
    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key is the class GUID formatted into a resource template, and unregistration builds
        ' it the same way so both address the same entry.
        Dim sKey As String = String.Format(EmbeddedResources.aex(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(EmbeddedResources.aex(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

#Region "Class Members"
    ''' <summary>
    ''' Document, map and view references are re-read from ElevationTools.MxApplication in each
    ''' handler instead of being trusted from an earlier call.
    ''' </summary>
    Dim m_pApp As IApplication                          ' Current ArcGIS Application
    Dim m_pMxDoc As IMxDocument                         ' Current Document
    Dim m_pMap As IMap                                  ' Map Object
    ''' <summary>
    ''' Starts True and is recomputed on every read of Enabled.
    ''' </summary>
    Dim m_bEnabled As Boolean = True                    ' boolean if command is enabled
    ''' <summary>
    ''' Set by the edit-session handlers, and decides whether OnDblClick inserts a feature or only
    ''' draws a graphic.
    ''' </summary>
    Dim m_bProfileFeature As Boolean                    ' boolean if a suitable feature layer exists in the map
    Dim m_bEditSession As Boolean                       ' boolean if an edit session is active
    Dim m_pActiveView As IActiveView                    ' The Active View
    Dim m_pEditor As IEditor                            ' Edit Extension
    ''' <summary>
    ''' Holds the same object as m_pEditor, assigned in OnCreate.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor    ' Editor Events
    Dim m_pDisplayTransformation As IDisplayTransformation
    ''' <summary>
    ''' Nothing between sketches: the first mouse-down creates it, and OnDblClick's Finally clears
    ''' it so that the next click starts a new polygon.
    ''' </summary>
    Dim m_pFeedBack As INewPolygonFeedback
    Dim m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last map point under the cursor, snapped while editing, and used as the vertex on mouse-down
    ''' instead of the raw X/Y, so that clicks honour snapping. It starts as an empty point, so it
    ''' isn't Nothing before the first mouse move.
    ''' </summary>
    Dim m_PtMouseActual As IPoint = New ESRI.ArcGIS.Geometry.Point
    ''' <summary>
    ''' Becomes True after the first mouse move, and means a snap agent is on screen that must be
    ''' inverted away before the next one is drawn.
    ''' </summary>
    Dim m_bDisplayActive As Boolean
    Dim m_pSnappingEvents As ISnapEnvironment
#End Region

#Region "Class Constructor"
    Public Sub New()
        MyBase.New()

        ' Caption, message and tooltip all share one resource entry.
        m_category = EmbeddedResources.aex(137)       'Get the Category
        m_caption = EmbeddedResources.aex(74128)
        m_message = EmbeddedResources.aex(74128)
        m_toolTip = EmbeddedResources.aex(74128)
        m_name = EmbeddedResources.aex(74219)
        '
        m_helpID = 1054
        m_helpFile = EmbeddedResources.aex(67616) 'just return a String to avoid Warning MsgBox
        '
        m_bitmap = ImageResources.polylgon_on_surface

        'Get the cursor
        '
        Try
            ' The cursor is built from embedded image bytes; on failure the error is only logged
            ' and the tool keeps the default cursor.
            Dim ms As New IO.MemoryStream(ImageResources.cursorCross)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.aex(74260), False)   'log file entry
        End Try

    End Sub
#End Region

#Region "OnCreate Event"
    Public Overrides Sub OnCreate(ByVal hook As Object)

        ' Any exception here is only logged, so the tool keeps whatever enabled state was set
        ' before the failure.
        Try

            'check that all material is available and that the license is installed
            LookupTables.qr()       'check the license

            'Also, IsEnabled Me.Class
            Dim mCheckString As Integer = 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8)
            ' The weighted sum of four PrimaryIndexes entries must be exactly 28; otherwise the
            ' tool is disabled and the editor is never looked up.
            If (mCheckString <> 28) Then
                Me.m_enabled = False
                Exit Sub 'Exit without Enabling the Me.Class
            End If

            If Not hook Is Nothing Then

                ' Only an ArcMap application hook enables the tool, and it is also stored for
                ' every later handler through ElevationTools.MxApplication.
                If TypeOf hook Is IMxApplication Then
                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    m_enabled = m_bEnabled
                Else
                    m_enabled = False
                End If

                'Get the Editor
                '
                Dim pUID As New UID
                ' Identifies the editor extension, which is looked up once and kept for the tool's
                ' lifetime.
                pUID.Value = EmbeddedResources.aex(72920)
                m_pApp = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
                ' Mouse move, Deactivate, Refresh and the insert path in OnDblClick all use this
                ' editor reference.
                m_pEditor = CType(m_pApp.FindExtensionByCLSID(pUID), IEditor)

                ' Get Editor Events so that we know when Undo/Redo occurs
                '
                m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)

            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.aex(73585), False)   'log file entry
        End Try

    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' ArcMap polls this often, so the state is rebuilt from the current document each time. It is
    ''' False for a non-map view, for an empty ProfileName, or when the surface's layer type matches
    ''' one particular resource value.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            'We initially set this to true and turn it off later on some actions.

            m_pApp = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            m_pMxDoc = CType(m_pApp.Document, IMxDocument)
            m_pActiveView = m_pMxDoc.ActiveView

            Dim pMap As IMap
            ' TryCast gives Nothing when the active view is a page layout rather than a map, which
            ' disables the tool.
            pMap = TryCast(m_pActiveView, IMap)

            If Not pMap Is Nothing Then
                'Enable only if a surface exists
                '
                If (AppGlobals.ProfileName <> String.Empty) Then
                    ' Any layer type other than this one is accepted here; OnDblClick later exits
                    ' quietly for types it does not handle.
                    If (LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileName) = EmbeddedResources.aex(67227)) Then
                        m_bEnabled = False  'return false if the surface is not valid
                    Else
                        m_bEnabled = True
                    End If

                Else
                    m_bEnabled = False  'return false if no surface
                End If
            Else
                m_bEnabled = False      'return false if not a valid map
            End If

            Return m_bEnabled
        End Get
    End Property
#End Region

#Region "OnClick Event"
    ''' <summary>
    ''' Runs when the tool is selected, and caches the display objects and the snap environment that
    ''' the mouse handlers read on every event.
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            'Set the current application
            '
            m_pApp = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            '
            'Set the current document
            '
            m_pMxDoc = CType(m_pApp.Document, IMxDocument)
            '
            'Set the variables
            '
            m_pActiveView = CType(m_pMxDoc.FocusMap, IActiveView)
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
            ' The editor is used as the snap environment, so snapping follows the editor's
            ' snapping settings.
            m_pSnappingEvents = CType(m_pEditor, ISnapEnvironment)

        Catch ex As Exception
            MsgBox(EmbeddedResources.aex(73644) & ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.aex(73717), False)   'log file entry

        Finally
            ' Releases the document and map references whether or not the setup succeeded; the
            ' display objects cached above stay in use.
            ArcGisHelpers.ET_ReleaseObject(CObj(m_pMxDoc))
            ArcGisHelpers.ET_ReleaseObject(CObj(m_pMap))
        End Try
    End Sub
#End Region

#Region "OnKeyDown Event"
    ''' <summary>
    ''' Only the S key acts; other keys fall through the Select without effect.
    ''' </summary>
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal Shift As Integer)
        ' Change the Sample Distance for the Profiles
        '
        Dim dSampleDistance As Double = AppSettingsModule.Settings.SampleDistance

        Try
            ' The constant is the selector and keyCode is the case, so the branch runs only when
            ' keyCode equals Keys.S.
            Select Case CInt(System.Windows.Forms.Keys.S)

                Case keyCode
                    Dim frmSD As frmETS_SampleDistance = New frmETS_SampleDistance
                    frmSD.ProfileLabel.Visible = False
                    frmSD.LengthLabel.Text = EmbeddedResources.aex(7540)
                    frmSD.LengthLabel.Visible = False
                    '
                    'Set the dialogBox with the current settings
                    '
                    frmSD.ValueTextBox.Text = AppSettingsModule.Settings.SampleDistance.ToString

                    If frmSD.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                        ' CDbl throws on non-numeric text; the Catch below logs it and leaves the
                        ' setting unchanged.
                        dSampleDistance = CDbl(frmSD.ValueTextBox.Text)
                        ' The shared setting is written only when the value actually changed.
                        If dSampleDistance <> AppSettingsModule.Settings.SampleDistance Then
                            AppSettingsModule.Settings.SampleDistance = dSampleDistance
                        End If
                    End If
            End Select
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.aex(73774), False)   'log file entry
        End Try
    End Sub
#End Region

#Region "OnMouseDown Event"
    ''' <summary>
    ''' X and Y are ignored; the vertex is the point prepared by the last OnMouseMove.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' The first click starts the polygon at the current point, and each later click adds a
            ' vertex until OnDblClick stops it.
            If m_pFeedBack Is Nothing Then
                m_pFeedBack = New NewPolygonFeedbackClass
                m_pFeedBack.Display = m_pScreenDisplay
                m_pFeedBack.Start(m_PtMouseActual)
            Else
                m_pFeedBack.AddPoint(m_PtMouseActual)
            End If
        Catch ex As Exception
            Select Case MsgBox(EmbeddedResources.aex(73644) & ex.Message)
            End Select
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.aex(73837), False)   'log file entry
        End Try
    End Sub
#End Region

#Region "OnMouseMove Event"
    ''' <summary>
    ''' Snapping applies only while the editor is in an editing state, and the snap agent is redrawn
    ''' at each new position.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            Dim bSnapping As Boolean

            Select Case m_pEditor.EditState
                Case esriEditState.esriStateEditing
                    bSnapping = True
                Case Else
                    bSnapping = False
            End Select

            'check if the toggle has been set
            If (bSnapping) Then
                ' Drawing the agent again at the previous point inverts it back, which erases the
                ' old marker before the point moves.
                If (m_bDisplayActive) Then
                    If Not m_PtMouseActual Is Nothing Then
                        m_pEditor.InvertAgent(m_PtMouseActual, 0)
                    End If
                End If
            End If

            m_bDisplayActive = True

            ' Converts screen pixels to map coordinates; for example, a move to pixel (120, 80)
            ' yields the map point shown there.
            m_PtMouseActual = m_pDisplayTransformation.ToMapPoint(X, Y)  'Set the current mouse location
            If bSnapping Then
                ' SnapPoint moves the point in place onto the snap target, so everything after
                ' this uses the snapped location.
                m_pSnappingEvents.SnapPoint(m_PtMouseActual)
                m_pEditor.InvertAgent(m_PtMouseActual, 0)
                'No need to redraw once more, done within Snap function
            End If

            If Not m_pFeedBack Is Nothing Then
                ' Stretches the rubber-band edge from the last vertex to the cursor.
                m_pFeedBack.MoveTo(m_PtMouseActual)
            End If
        Catch ex As Exception
            Select Case MsgBox(EmbeddedResources.aex(73644) & ex.Message)
            End Select
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.aex(73902), False) 'log file entry
        End Try
    End Sub
#End Region

#Region "OnDblClick Event"
    ''' <summary>
    ''' Finishes the sketch and produces the profile polygon. The surface's spatial reference is
    ''' taken first, so the sketch can be projected into it and the result projected back to the
    ''' map.
    ''' </summary>
    Public Overrides Sub OnDblClick()

        MyBase.OnDblClick()                                                 'first process the Parent OnDblClick Event

        ' Set the current application
        m_pApp = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        ' Set the current document
        m_pMxDoc = CType(m_pApp.Document, IMxDocument)
        ' Set map
        m_pMap = m_pMxDoc.FocusMap

        Dim pLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim tempUID As New UID

        Try

            'stop calculating when no surface is available
            If AppGlobals.ProfileName = String.Empty Then
                Exit Sub
            End If

            ' Set the spatial reference
            '
            Dim pSpatialRef As ISpatialReference

            ' Each branch fetches the surface layer and its spatial reference. A missing layer or
            ' an unknown type exits silently, and Finally still discards the sketch.
            Select Case LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileName)

                Case EmbeddedResources.aex(67279)            'for Raster
                    Dim pLayerRaster As ILayer
                    pLayerRaster = LayerQueries.ET_GetRasterLayer(AppGlobals.ProfileName)

                    If pLayerRaster Is Nothing Then
                        Exit Sub
                    End If

                    pGeoDataset = CType(pLayerRaster, IGeoDataset)
                    pSpatialRef = pGeoDataset.SpatialReference

                Case EmbeddedResources.aex(73132)     'for TIN
                    Dim pLayerTin As ILayer
                    pLayerTin = LayerQueries.ET_GetTinLayer(AppGlobals.ProfileName)

                    If pLayerTin Is Nothing Then
                        Exit Sub
                    End If

                    pGeoDataset = CType(pLayerTin, IGeoDataset)
                    pSpatialRef = pGeoDataset.SpatialReference

                Case EmbeddedResources.aex(73139)     'for Feature Layer

                    pLayer = LayerQueries.ET_getLayer(AppGlobals.ProfileName)

                    If pLayer Is Nothing Then
                        Exit Sub
                    End If

                    pGeoDataset = CType(pLayer, IGeoDataset)
                    pSpatialRef = pGeoDataset.SpatialReference

                Case Else 'other case shall never happened and should be treated before reaching this stage
                    Exit Sub

            End Select


            'reinitialize the active View and Map object
            m_pActiveView = CType(m_pMap, IActiveView)

            Dim pPolygon As IPolygon
            Dim pPolyline As IPolyline
            Dim pSurfaceProfile As ZalsaZo.Profile

            'Get the geometry of the area
            Dim pGeometry As IGeometry = m_pFeedBack.Stop

            ' Stop returns the sketched polygon in map coordinates, or Nothing, in which case
            ' nothing is generated.
            If pGeometry IsNot Nothing Then
                pPolygon = CType(pGeometry, IPolygon)

                ' The map's spatial reference is assigned first so that Project knows the source
                ' system.
                pPolygon.SpatialReference = m_pMap.SpatialReference

                ' Projects into the surface's system so that sampling happens in the surface's own
                ' coordinates.
                pPolygon.Project(pSpatialRef)  'this line will project the spatial reference on the fly to match it to the surfaces Spatial Reference
                ' The polygon's boundary, as a polyline, is the path along which the surface is
                ' profiled.
                pPolyline = CType(CType(pPolygon, ITopologicalOperator2).Boundary, IPolyline)

                Dim pMouseCursor As IMouseCursor
                pMouseCursor = New MouseCursor

                'argument options are: 0 = arrow, 1 = hourglass, 2 = Appstarting (arrow + watch/hourglass), 4 = Cross hair, 5 = I beam, and 8 = Custom Cursor
                pMouseCursor.SetCursor(2)

                'pick The Surface & generate the profile for the specified area
                '
                pSurfaceProfile = ProfileGenerator.getSurfaceProfile(AppGlobals.ProfileName, pPolyline)
            Else
                Exit Sub
            End If

            ' The profile and its path are turned back into a polygon in the surface's spatial
            ' reference.
            Dim pPolygonContour As IPolygon = MapDrawingHelpers.ETS_ProfileAsPolygon(pSurfaceProfile, pPolyline)

            pPolygonContour.SpatialReference = pSpatialRef   'polygon generated from Profile function is in the surface's spatial reference

            ' Projected back to the map so that both the redraw region and the graphic line up
            ' with the display.
            pPolygonContour.Project(m_pMap.SpatialReference)

            Dim pInvalidAreaColor As IInvalidArea

            ' When a suitable layer is being edited the result becomes a new feature; otherwise
            ' the code below draws a graphic.
            If m_bProfileFeature Then                          'if a suitable layer is being edited
                '
                Dim pEditLayer As IEditLayers = CType(m_pEditor, IEditLayers)
                ' The target is the editor's current layer, and its feature class supplies the
                ' spatial reference for storage.
                pLayer = pEditLayer.CurrentLayer
                Dim pFeatureClass As IFeatureClass = pLayer.FeatureClass
                pGeoDataset = CType(pFeatureClass, IGeoDataset)
                pSpatialRef = pGeoDataset.SpatialReference
                ' The redraw region is added while the polygon is still in map coordinates, before
                ' it is projected to the feature class's system.
                pInvalidAreaColor = New InvalidAreaClass
                pInvalidAreaColor.Display = m_pEditor.Display
                pInvalidAreaColor.Add(pPolygonContour)
                pPolygonContour.Project(pSpatialRef)

                ' Wraps the insert in one edit operation so it forms a single undo step; on
                ' failure it is aborted and the error is rethrown to the outer handler.
                m_pEditor.StartOperation()
                Dim pFeatureCursor As IFeatureCursor = Nothing
                Try
                    ' Buffered insert cursor; Flush writes the buffered feature before the
                    ' operation is closed.
                    pFeatureCursor = pFeatureClass.Insert(True)
                    Dim pFeatureBuffer As IFeatureBuffer = pFeatureClass.CreateFeatureBuffer()
                    pFeatureBuffer.Shape = pPolygonContour
                    Dim meFeatureOID As Object = pFeatureCursor.InsertFeature(pFeatureBuffer)
                    pFeatureCursor.Flush()
                    m_pEditor.StopOperation(EmbeddedResources.aex(73967))
                Catch
                    m_pEditor.AbortOperation()
                    Throw
                Finally
                    ' The cursor is released on both success and failure.
                    ArcGisHelpers.ET_ReleaseObject(CObj(pFeatureCursor))
                End Try
                pInvalidAreaColor.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

                ' Returns so that the same result isn't also drawn as a graphic.
                Exit Sub
            End If
            '
            pInvalidAreaColor = New InvalidAreaClass
            ' The graphic path redraws on the active view's screen display rather than the
            ' editor's display.
            pInvalidAreaColor.Display = m_pActiveView.ScreenDisplay
            pInvalidAreaColor.Add(pPolygonContour)
            '
            MapDrawingHelpers.ETS_DrawPolygonGraphic(pPolygonContour, EmbeddedResources.aex(73323))
            pInvalidAreaColor.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

        Catch ex As Exception
            Select Case MsgBox(EmbeddedResources.aex(73644) & ex.Message)
            End Select
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.aex(74058), False)   'log file entry
        Finally
            ' Always clears the feedback, even after an error or an early exit, so the next
            ' mouse-down starts a fresh polygon.
            m_pFeedBack = Nothing
            ArcGisHelpers.ET_ReleaseObject(CObj(m_pMxDoc))
            ArcGisHelpers.ET_ReleaseObject(CObj(m_pMap))
        End Try
    End Sub
#End Region

#Region "Deactivate Event"
    ''' <summary>
    ''' Erases any visible snap agent and forgets the cursor point; errors are ignored so that
    ''' deactivation always reaches the base class.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        Try
            If m_pEditor.EditState = esriEditState.esriStateEditing Then
                m_pEditor.InvertAgent(m_PtMouseActual, 0)
            End If
            m_PtMouseActual = Nothing
        Catch ex As Exception
        End Try
        Return MyBase.Deactivate()                                          ' virtual method
    End Function
#End Region

#Region "Refresh Event"
    ''' <summary>
    ''' After a repaint, redraws the snap agent and the in-progress sketch on the new device
    ''' context; errors are swallowed.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Try
            MyBase.Refresh(hDC)
            m_pEditor.InvertAgent(m_PtMouseActual, 0)
            If Not m_pFeedBack Is Nothing Then
                m_pFeedBack.Refresh(hDC)
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Class functions & subs"
    ''' <summary>
    ''' Rechecks layer suitability only while an edit session is active, and leaves
    ''' m_bProfileFeature unchanged otherwise.
    ''' </summary>
    Private Sub ET_Get_OverlapPolys()
        'look after free polygon that overlap
        Try
            If (m_bEditSession = True) Then

                m_bProfileFeature = MapDrawingHelpers.ETS_IsSuitableAll(EmbeddedResources.aex(74121))

            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Marks the session active and decides up front whether double-click results go into a feature
    ''' layer.
    ''' </summary>
    Private Sub ET_On_SessionStart()
        Try
            m_bEditSession = True
            m_bProfileFeature = MapDrawingHelpers.ETS_IsSuitableAll(EmbeddedResources.aex(74121))

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clears both flags, so after a session ends OnDblClick falls back to drawing a graphic.
    ''' </summary>
    Private Sub ET_On_SessionStop(ByVal bSave As Boolean)
        Try
            m_bEditSession = False
            m_bProfileFeature = False
        Catch ex As Exception
        End Try
    End Sub
#End Region


End Class
End Namespace
