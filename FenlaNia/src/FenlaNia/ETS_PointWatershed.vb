' An ArcMap tool that delineates the watershed draining to a clicked point. OnCreate stores the
' hook application in the shared ElevationTools.MxApplication, and Enabled, OnClick and
' OnMouseDown all read it back, so OnCreate must run first. Enabled turns the tool on only in data
' view, with a layer named by AppGlobals.ProfileCaption whose type differs from one resource
' value. OnMouseDown then requires a hydro-type D8 flow-direction raster and a click inside its
' extent. It writes the watershed raster to a recreated temporary workspace, adds it to the focus
' map and logs the outcome.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports RasterTools

Namespace FenlaNia
<ComClass(ETS_PointWatershed.ClassId, ETS_PointWatershed.InterfaceId, ETS_PointWatershed.EventsId), _
 ProgId("FenlaNia.ETS_PointWatershed")> _
Public NotInheritable Class ETS_PointWatershed
    Inherits BaseTool

    ' Class ID, Interface ID and Event Handler ID for COM registration
    Public Const ClassId As String = "0614583d-e0f7-4160-99e4-9fe2c29aa860"
    Public Const InterfaceId As String = "96cb14de-4dcc-4e7f-8415-fd0a77d3bab9"
    Public Const EventsId As String = "518d67c6-091b-4ec3-9826-1cc0f903f4e3"

    ''' <summary>
    ''' Cached application objects, refreshed on each Enabled, OnClick or OnMouseDown call rather
    ''' than held from OnCreate.
    ''' </summary>
    Private m_application As IApplication
    Private m_Document As IMxDocument
    Private m_pMap As IMap
    Private m_pActiveView As IActiveView
    ''' <summary>
    ''' Starts True so the first OnCreate can enable the tool, and Enabled overwrites it on every
    ''' read.
    ''' </summary>
    Private m_isEnabled As Boolean = True

    Public Sub New()

        ' Caption, message and tooltip share one resource string, and every text comes from the
        ' resource table by index.
        m_category = EmbeddedResources.ET_Language_String(137)
        m_caption = EmbeddedResources.ET_Language_String(68604)
        m_message = EmbeddedResources.ET_Language_String(68604)
        m_toolTip = EmbeddedResources.ET_Language_String(68604)
        m_name = EmbeddedResources.ET_Language_String(68567)
        m_helpID = 1054
        m_helpFile = EmbeddedResources.ET_Language_String(67616)
        m_bitmap = ImageResources.watershed2

        Try

            ' The cursor is built from embedded image bytes; if that fails, the error is logged
            ' and construction goes on with m_cursor unset.
            Dim ms As New System.IO.MemoryStream(ImageResources.cursorCross)
            m_cursor = New System.Windows.Forms.Cursor(ms)

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.ET_Language_String(68657), False)
        End Try

    End Sub

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs during COM registration to add the class GUID under the command category key built from
    ''' resource string 1.
    ''' </summary>
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        RegisterCOMFunction(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        UnregisterCOMFunction(registerType)
    End Sub

    Private Shared Sub RegisterCOMFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        Dim bstrKey As String = String.Format(EmbeddedResources.ET_Language_String(1), registerType.GUID)
        MxCommands.Register(bstrKey)

    End Sub

    Private Shared Sub UnregisterCOMFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        Dim bstrKey As String = String.Format(EmbeddedResources.ET_Language_String(1), registerType.GUID)
        MxCommands.Unregister(bstrKey)

    End Sub
#End Region

#Region "Overridden Class Methods"
    ''' <summary>
    ''' Occurs when this command is created to set the enable state
    ''' </summary>
    ''' <param name="hook">Instance of the application hook object</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try

            ' Globals must be loaded before the check below reads PrimaryIndexes.
            Call LookupTables.ET_Globals_Initialize()

            ' The weighted sum 2×[5] + [2] + [9] + 2×[8] must equal 28, or the tool is disabled
            ' and the hook is never stored. For example, values 5, 6, 4 and 4 give 10 + 6 + 4 + 8
            ' = 28 and pass.
            If (2 * LookupTables.PrimaryIndexes(5) + _
            LookupTables.PrimaryIndexes(2) + _
            LookupTables.PrimaryIndexes(9) + _
            2 * LookupTables.PrimaryIndexes(8) _
            <> 28) Then

                m_enabled = False
                Exit Sub
            End If

            ' When hook is Nothing, m_enabled keeps whatever value it already has.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ' Shared store through which every other member of this tool reaches the
                    ' application.
                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    m_enabled = m_isEnabled
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.ET_Language_String(68414), False)
        End Try

    End Sub

    ''' <summary>
    ''' The framework polls this often, and it assumes OnCreate has set
    ''' ElevationTools.MxApplication, since a Nothing application would throw here.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            m_application = CType(ElevationTools.MxApplication, IApplication)
            m_Document = CType(m_application.Document, IMxDocument)
            m_pActiveView = m_Document.ActiveView

            ' In layout view ActiveView is the page layout, not an IMap, so the tool is disabled
            ' there.
            If TypeOf m_pActiveView Is IMap Then

                If AppGlobals.ProfileCaption <> String.Empty Then
                    ' Only the type matching resource 67227 disables the tool; any other type
                    ' enables it, and OnMouseDown applies the stricter hydro-type test.
                    If LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileCaption) = EmbeddedResources.ET_Language_String(67227) Then
                        m_isEnabled = False
                    Else
                        m_isEnabled = True
                    End If
                Else
                    m_isEnabled = False    'not a surface
                End If

            Else
                m_isEnabled = False
            End If

            Return m_isEnabled
        End Get
    End Property

    ''' <summary>
    ''' Only refreshes the cached references, because the watershed work happens in OnMouseDown.
    ''' </summary>
    Public Overrides Sub OnClick()

        Try

            m_application = CType(ElevationTools.MxApplication, IApplication)
            m_Document = CType(m_application.Document, IMxDocument)
            m_pActiveView = CType(m_Document.FocusMap, IActiveView)

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.ET_Language_String(68469), False)
        Finally
            ' Releases the COM references in Finally so they are freed even after a logged error.
            ArcGisHelpers.ET_ReleaseObject(CObj(m_Document))
            ArcGisHelpers.ET_ReleaseObject(CObj(m_pMap))
        End Try

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try

            Dim pHydroRasterLayer As IRasterLayer
            Dim envelope As IEnvelope
            Dim pRasterDS As IRasterDataset2
            Dim pGeoDS As IGeoDataset
            Dim pSpatialReference As ISpatialReference

            If AppGlobals.ProfileCaption = String.Empty Then
                Exit Sub
            Else
                'Validate that it is a Hydro-Surface
                Dim st_LayerSurfaceType As String = LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileCaption)

                ' Only layers whose type equals resource 67279 go on; any other type ends the
                ' click silently.
                If st_LayerSurfaceType = EmbeddedResources.ET_Language_String(67279) Then

                    pHydroRasterLayer = LayerQueries.ET_GetRasterLayer(AppGlobals.ProfileCaption)

                    If pHydroRasterLayer Is Nothing Then
                        Return
                    End If

                    ' The layer's area of interest is kept for the containment test after the
                    ' click point is converted.
                    envelope = pHydroRasterLayer.AreaOfInterest
                    pGeoDS = CType(pHydroRasterLayer, IGeoDataset)
                    pSpatialReference = pGeoDS.SpatialReference

                    pRasterDS = RasterOperations.ETG_RasterDatasetFromLayer(pHydroRasterLayer)

                    If pRasterDS Is Nothing Then
                        Return
                    End If

                    ' A raster that fails the D8 flow-direction test gets a message box with its
                    ' dataset name, and the click ends there.
                    If GridHelpers.ETG_IsFlowDirD8(pRasterDS) = False Then

                        Dim msg As MsgBoxResult = MsgBox(pRasterDS.CompleteName & EmbeddedResources.ET_Language_String(67292))

                        Exit Sub

                    End If

                Else
                    Exit Sub
                End If

            End If

            m_application = CType(ElevationTools.MxApplication, IApplication)
            m_Document = CType(m_application.Document, IMxDocument)
            m_pMap = m_Document.FocusMap
            Dim pActiveView As IActiveView = CType(m_pMap, IActiveView)

            ' Converts the pixel position to map units through the view's display transformation.
            Dim clickPoint As IPoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            ' set the clickpoint spatial reference to same as map
            clickPoint.SpatialReference = m_pMap.SpatialReference

            ' A fresh point carrying only the coordinates and the map's spatial reference is what
            ' the watershed routine receives.
            Dim testPt As IPoint = New PointClass
            testPt.PutCoords(clickPoint.X, clickPoint.Y)
            testPt.SpatialReference = m_pMap.SpatialReference

            ' see if the point is in the raster
            If (testPt.X <= envelope.XMin Or testPt.X >= envelope.XMax) Then Exit Sub
            If (testPt.Y <= envelope.YMin Or testPt.Y >= envelope.YMax) Then Exit Sub

            Dim Cursor As IMouseCursor = New MouseCursor
            ' Changes the mouse cursor while the watershed is computed.
            Cursor.SetCursor(2)
            Dim msg_body As String
            Dim msg_header As String
            Dim ShowFlash As Boolean
            msg_header = EmbeddedResources.ET_Language_String(50647)
            msg_body = EmbeddedResources.ET_Language_String(68522)
            ShowFlash = True
            LogFile.ET_WriteLogEntry(msg_header, msg_body, ShowFlash)

            Dim fileName As String = String.Empty 'complete layer name when saving
            ' The temporary workspace is recreated on every click, and the output path is the
            ' workspace, a separator from resource 3202 and a generated raster name.
            Dim PathName As String = TempPathTools.ET_Recreate_TempWorkspace()
            Dim OutRasterName As String = TempRasterManager.ETG_GetHydroRasterName(EmbeddedResources.ET_Language_String(67400), "")
            Dim OutRasterComplete As String = PathName & EmbeddedResources.ET_Language_String(3202) & OutRasterName

            Dim pWatershedDS As IRasterDataset2 = Nothing
            ' Returns Nothing on failure, which selects the failure branch below instead of adding
            ' a layer.
            pWatershedDS = ModuleFlags2.Raster_WatershedByPoint(pRasterDS, testPt, OutRasterComplete, fileName)

            If Not pWatershedDS Is Nothing Then

                ' The result is added to the focus map under the generated name, not the full
                ' path.
                TempRasterManager.ET_AddRasterLayerToMap(OutRasterName, pWatershedDS, m_pMap)

                msg_body = EmbeddedResources.ET_Language_String(67427)
                msg_header = EmbeddedResources.ET_Language_String(68522)
                ShowFlash = True
                ' Success flashes a message and then logs resource 67444 without flashing, the
                ' same closing entry the failure branch writes.
                LogFile.ET_WriteLogEntry(msg_body, msg_header, ShowFlash)

                msg_body = EmbeddedResources.ET_Language_String(67444)
                ShowFlash = False
                LogFile.ET_WriteLogEntry(msg_body, "", ShowFlash)

                Exit Sub
            Else
                msg_body = EmbeddedResources.ET_Language_String(67533)
                msg_header = EmbeddedResources.ET_Language_String(68522)
                ShowFlash = True
                ' Failure flashes its own message; no layer is added and no exception is raised.
                LogFile.ET_WriteLogEntry(msg_body, msg_header, ShowFlash)

                msg_body = EmbeddedResources.ET_Language_String(67444)
                ShowFlash = False
                LogFile.ET_WriteLogEntry(msg_body, "", ShowFlash)

                Exit Sub

            End If

        Catch ex As Exception
            ' Any exception during the click is logged with the version string appended instead of
            ' reaching ArcMap.
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.ET_Language_String(68567), False)
        Finally
            ' Runs after every click, including the early exits, releasing the document and map
            ' references taken above.
            ArcGisHelpers.ET_ReleaseObject(CObj(m_Document))
            ArcGisHelpers.ET_ReleaseObject(CObj(m_pMap))

        End Try

    End Sub

#End Region
End Class
End Namespace
