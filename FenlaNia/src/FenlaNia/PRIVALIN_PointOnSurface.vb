' Map tool that reads the surface height under a click on the surface named by
' AppGlobals.ProfileName and then either stores or displays it. When an edit session is running
' and the last suitability check passed, OnMouseDown projects the clicked point into the editor's
' current layer and inserts it as a Z-aware point feature inside one edit operation. Otherwise it
' draws the height as a label and a symbol at the click. The editor's start, stop and
' sketch-modified events keep m_blnSuitable current, Enabled decides on each query whether the
' tool can be used, and document and map references are fetched again on each entry because they
' are released after use.
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Runtime.InteropServices  ' needed so that some special properties like "Guid" can be inherited
Imports RasterTools

Namespace FenlaNia
<ComClass(PRIVALIN_PointOnSurface.ClassId, PRIVALIN_PointOnSurface.InterfaceId, PRIVALIN_PointOnSurface.EventsId), ProgId("FenlaNia.PRIVALIN_PointOnSurface")> _
Public NotInheritable Class PRIVALIN_PointOnSurface
    Inherits BaseTool

#Region "Member Variables"
    Dim m_application As IApplication
    Dim m_mxDocument As IMxDocument
    ''' <summary>
    ''' Released in the Finally blocks of OnClick and OnMouseDown, so its value is only meaningful
    ''' during the click that set it.
    ''' </summary>
    Dim MyMap As IMap
    ''' <summary>
    ''' Starts True so OnCreate enables the tool before Enabled has run; Enabled overwrites it on
    ''' every query.
    ''' </summary>
    Dim enableButton As Boolean = True
    ''' <summary>
    ''' True when the last MapDrawingHelpers.PRIVALIN_IsSuitableAll check passed; it sends clicks to
    ''' feature insertion instead of label drawing.
    ''' </summary>
    Dim m_blnSuitable As Boolean
    ''' <summary>
    ''' True only between the editor's start and stop of editing; sketch changes re-check
    ''' suitability only while it is set.
    ''' </summary>
    Dim m_bSuitableCalcInProgress As Boolean
    Dim m_pActiveView As IActiveView
    Dim m_pEditor As IEditor
    ''' <summary>
    ''' Declared as the Editor coclass so the Handles clauses at the end of the class can bind its
    ''' events; it is assigned the same object as m_pEditor.
    ''' </summary>
    Dim WithEvents m_pEditorEvents As Editor
#End Region

#Region "objects"
    Public Const ClassId As String = "B8CD02EE-80CC-4ef9-ABDC-B64166175C68"
    Public Const InterfaceId As String = "A79A149E-4D6C-4bc4-AA89-B5AAF6136F2C"
    Public Const EventsId As String = "F7E41C86-FB40-4233-AFA7-D3554A81FD5D"
    Public Sub New()
        MyBase.New()

        m_category = "Surface" 'localizable text
        m_caption = "Point on Surface"  'localizable text
        m_message = "Point on Surface"  'localizable text
        m_toolTip = "Point on Surface"  'localizable text
        m_name = "Point on Surface"   'unique id, non-localizable
        m_helpID = 1054
        m_helpFile = "Surface.chm"
        m_bitmap = ImageResources.point_on_surface
        ' The cross cursor is built from embedded resource bytes; if that fails the error is
        ' logged and m_cursor stays unset.
        Try
            Dim mstream As New System.IO.MemoryStream(ImageResources.cursorCross)
            m_cursor = New System.Windows.Forms.Cursor(mstream)

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "Point on Surface", False)
        End Try

    End Sub

#End Region
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        PRIVALIN_BaseToolCommand_Register(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        PRIVALIN_BaseToolCommand_Unregister(registerType)
    End Sub

    ''' <summary>
    ''' Registers the tool's CLSID key, with the GUID inside literal braces from the doubled braces
    ''' in the format, under the ArcMap commands category.
    ''' </summary>
    Private Shared Sub PRIVALIN_BaseToolCommand_Register(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub PRIVALIN_BaseToolCommand_Unregister(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' The registry lookup fills PrimaryIndexes before it is read; if 2*[5] + [2] + [9] +
            ' 2*[8] is not 28 the tool is disabled and the editor is never looked up.
            Call LookupTables.PRIVALIN_CheckRegistry()
            If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            If hook Is Nothing Then Exit Sub

            Dim pMxApp As IMxApplication
            pMxApp = TryCast(hook, IMxApplication)
            ' Only an ArcMap application enables the tool; the application is shared through
            ' ElevationTools.MxApplication, which every other member reads.
            If pMxApp IsNot Nothing Then
                ElevationTools.MxApplication = CType(hook, IMxApplication)
                Me.m_enabled = enableButton

            Else
                Me.m_enabled = False
            End If
            'Editor
            Dim pUID As UID
            ' The editor extension is found by its ProgID; assigning it to the WithEvents field
            ' connects the edit-session handlers.
            pUID = New UID
            pUID.Value = "esriEditor.Editor"
            m_application = CType(ElevationTools.MxApplication, IApplication)
            m_pEditor = CType(m_application.FindExtensionByCLSID(pUID), IEditor)
            m_pEditorEvents = CType(m_pEditor, Editor)

        Catch ex As Exception
            Dim el As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "Surface Point OnCreate Bowel Error", False)
        End Try

    End Sub

    ''' <summary>Enables the tool only when the active view is a map and a surface is selected</summary>
    ''' <value>Returns TRUE/FALSE</value>
    ''' <returns>The TRUE/FALSE value</returns>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Recomputed on every query from the current document, so switching to a layout view,
            ' clearing the profile name or choosing a raster surface turns the tool off at once.
            m_application = CType(ElevationTools.MxApplication, IApplication)
            m_mxDocument = CType(m_application.Document, IMxDocument)
            m_pActiveView = m_mxDocument.ActiveView
            Dim pMap As IMap = TryCast(m_pActiveView, IMap)
            If pMap Is Nothing Then '
                enableButton = False
                Return enableButton
            End If
            ' Once the active view is a map: an empty ProfileName gives False, a name whose layer
            ' type comes back as "Raster" gives False, and any other type gives True.
            If AppGlobals.ProfileName <> String.Empty Then
                Select Case LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileName)

                    Case "Raster"
                        enableButton = False
                    Case Else
                        enableButton = True

                End Select
            Else : enableButton = False
            End If  '

            Return enableButton
        End Get
    End Property
    ''' <summary>The OnClick event of the command</summary>
    Public Overrides Sub OnClick()
        Try

            ' Only refreshes the document and active-view references; the real work happens on
            ' mouse down.
            m_application = CType(ElevationTools.MxApplication, IApplication)
            m_mxDocument = CType(m_application.Document, IMxDocument)
            m_pActiveView = CType(m_mxDocument.FocusMap, IActiveView)
            Return
        Catch ex As Exception

            Dim dmsg As MsgBoxResult = MsgBox("Point On Surface Bowel Fault" & ex.Message)
            Dim el As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "Surface Point OnCreate", False)
        Finally
            ' Both references are released here, which is why each member fetches them again from
            ' the application instead of reusing the fields.
            ArcGisHelpers.ET_ReleaseObject(CObj(m_mxDocument))
            ArcGisHelpers.ET_ReleaseObject(CObj(MyMap))
        End Try
    End Sub
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            ' Without a chosen surface name a click does nothing.
            If AppGlobals.ProfileName = String.Empty Then Return
            Dim p_ActiveView As IActiveView
            Dim pfeaturelayer As IFeatureLayer
            Dim pGeoDataset As IGeoDataset
            Dim pSpatialRef As ISpatialReference
            Dim p_Point As IPoint
            Dim pInvalidArea As IInvalidArea
            Dim sType As String = LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileName)
            Dim pSurfaceLayer As ILayer
            ' Confirms that the named surface's layer exists and is a raster, TIN or shapefile
            ' surface; any other kind, or a missing layer, ends the click silently. The spatial
            ' reference read here is replaced in the insert branch by the target class's.
            Select Case sType
                Case EtsSurfaceKinds.RasterSurface
                    pSurfaceLayer = LayerQueries.ET_GetRasterLayer(AppGlobals.ProfileName)
                    If pSurfaceLayer Is Nothing Then Exit Sub
                    pGeoDataset = CType(pSurfaceLayer, IGeoDataset)
                    pSpatialRef = pGeoDataset.SpatialReference
                Case EtsSurfaceKinds.TINSurface
                    pSurfaceLayer = CType(LayerQueries.ET_GetTinLayer(AppGlobals.ProfileName), ILayer)
                    If pSurfaceLayer Is Nothing Then Exit Sub
                    pGeoDataset = CType(pSurfaceLayer, IGeoDataset)
                    pSpatialRef = pGeoDataset.SpatialReference
                Case EtsSurfaceKinds.ShapeFileSurface
                    pfeaturelayer = LayerQueries.ET_getLayer(AppGlobals.ProfileName)
                    If pfeaturelayer Is Nothing Then Exit Sub
                    pGeoDataset = CType(pfeaturelayer, IGeoDataset)
                    pSpatialRef = pGeoDataset.SpatialReference
                Case Else : Exit Sub
            End Select

            m_application = CType(ElevationTools.MxApplication, IApplication)
            m_mxDocument = CType(m_application.Document, IMxDocument)
            MyMap = m_mxDocument.FocusMap
            p_ActiveView = CType(MyMap, IActiveView)

            '************************************************************************************************
            Dim p_Point2 As IPoint
            ' Screen pixels become focus-map coordinates; p_Point2 keeps them for the height
            ' query, the redraw envelope and the label, while p_Point is a separate copy that gets
            ' the height and may be projected.
            p_Point2 = p_ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            p_Point2.SpatialReference = MyMap.SpatialReference
            p_Point = New ESRI.ArcGIS.Geometry.PointClass
            p_Point.PutCoords(p_Point2.X, p_Point2.Y)
            p_Point.SpatialReference = MyMap.SpatialReference

            ' Change cursor
            Dim pMouseCursor As IMouseCursor
            pMouseCursor = New MouseCursorClass
            pMouseCursor.SetCursor(2)
            '
            ' Get z value for pnt (use Query_Point_Z function from main module)
            Dim dblZ As Double
            ' The height is queried at the unprojected click point, in the map's spatial
            ' reference.
            dblZ = ProfileGenerator.PRIVALIN_Query_Point_Z(AppGlobals.ProfileName, p_Point2)

            ' -1000000000 is the NoData result of PRIVALIN_Query_Point_Z. Such a click shows a
            ' message and neither draws nor inserts anything.
            If dblZ = -1000000000 Then
                Dim svar As MsgBoxResult = MsgBox("Z = NoData > Cannot intersect! Returning...", vbCritical)
                Exit Sub
            End If
            p_Point.Z = dblZ

            If m_blnSuitable = True Then
                Dim pfeaturClass As IFeatureClass
                ' The target is whatever layer the editor currently edits; the suitability flag is
                ' what admits this branch.
                Dim pEditLayers As IEditLayers = CType(m_pEditor, IEditLayers)
                ' the suitable checks to see if target layer is work layer....
                Dim pEnvelope As IEnvelope = p_Point2.Envelope
                '
                pfeaturelayer = pEditLayers.CurrentLayer
                pfeaturClass = pfeaturelayer.FeatureClass
                pGeoDataset = pfeaturClass
                pSpatialRef = pGeoDataset.SpatialReference
                ' The point is projected into the target class's spatial reference before it
                ' becomes the buffer's shape, and ZAware is set so the height assigned above is
                ' stored with the geometry.
                p_Point.Project(pSpatialRef)
                Dim p As IZAware = CType(p_Point, IZAware)
                p.ZAware = True

                Dim pFeatureBuff As IFeatureBuffer
                Dim pFeatureCursor As IFeatureCursor
                ' Covers the click's envelope on the editor's display; it is invalidated after the
                ' edit so the new point is redrawn.
                pInvalidArea = New InvalidAreaClass
                pInvalidArea.Display = m_pEditor.Display
                pInvalidArea.Add(pEnvelope)
                ' The insert is one edit operation, a single undo step named Point On Surface; any
                ' error aborts it and is rethrown to the outer handler, which shows and logs it.
                m_pEditor.StartOperation()
                pFeatureCursor = Nothing
                Try
                    ' A buffered insert cursor is used, so Flush writes the feature before the
                    ' operation stops; the cursor is released in the Finally whether or not the
                    ' insert succeeded.
                    pFeatureCursor = pfeaturClass.Insert(True)
                    pFeatureBuff = pfeaturClass.CreateFeatureBuffer
                    pFeatureBuff.Shape = p_Point
                    Dim vInserted As Object = pFeatureCursor.InsertFeature(pFeatureBuff)
                    pFeatureCursor.Flush()
                    '' Stop Editing
                    m_pEditor.StopOperation("Point On Surface")
                Catch
                    m_pEditor.AbortOperation()
                    Throw
                Finally
                    ArcGisHelpers.ET_ReleaseObject(CObj(pFeatureCursor))
                End Try


                'sketch draw
                pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
                Return
            End If ' else returns here for label and symbol
            pInvalidArea = New InvalidAreaClass
            pInvalidArea.Display = p_ActiveView.ScreenDisplay
            '' Draw text & point
            '   IPoint, string, Boolean, string, short,
            '           'string, short, Boolean, Boolean, Boolean
            MapDrawingHelpers.PRIVALIN_DrawText(p_Point2, FormatNumber(dblZ, 2), True, "|", 0, "Points. 1", 10, True, False, False)
            MapDrawingHelpers.PRIVALIN_DrawSymbol(p_Point, "Poly. 3")

        Catch ex As Exception
            Dim dmsg As MsgBoxResult = MsgBox("Point On Surface Bowel Fault" & ex.Message)
            Dim el As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "Surface Point Mouse Down", False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(CObj(m_mxDocument))
            ArcGisHelpers.ET_ReleaseObject(CObj(MyMap))
        End Try
    End Sub
    ''' <summary>
    ''' While editing, every sketch change re-runs the suitability check; errors are swallowed and
    ''' m_blnSuitable keeps its previous value.
    ''' </summary>
    Private Sub m_pEditorEvents_OnSketchModified_2() Handles m_pEditorEvents.OnSketchModified
        Try
            If m_bSuitableCalcInProgress = True Then
                m_blnSuitable = MapDrawingHelpers.PRIVALIN_IsSuitableAll("Point on Surface")
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starting an edit session turns tracking on and evaluates suitability once at once, so the
    ''' first click can already insert.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        '
        Try
            m_bSuitableCalcInProgress = True
            m_blnSuitable = MapDrawingHelpers.PRIVALIN_IsSuitableAll("Point on Surface")
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Stopping editing, saved or not, clears both flags, so later clicks go back to drawing
    ''' labels.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStopEditing(ByVal save As Boolean) Handles m_pEditorEvents.OnStopEditing
        Try
            m_bSuitableCalcInProgress = False
            m_blnSuitable = False
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
