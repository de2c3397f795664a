' An ArcMap map tool that turns a clicked feature into a profile line. A click picks the first
' feature under the cursor in the layer named by AppGlobals.ProfileName, reduces it to a
' single-part polyline, clears earlier graphic elements and passes the line to
' ProfileGenerator.ET_AddProfileElement. OnCreate stores the hook in ElevationTools.MxApplication,
' and Enabled, OnClick and OnMouseDown all read the application back from there, so OnCreate must
' run before the others. Enabled is re-evaluated each time ArcMap polls the tool, and it can write
' a layer count into AppGlobals.ProfileIndex. Failures are shown in a message box or written
' through LogFile.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ADF.CATIDs
Imports RasterTools

Namespace FenlaNia
<ComClass(ETS_ProfileFeature.ClassId, ETS_ProfileFeature.InterfaceId, ETS_ProfileFeature.EventsId), ProgId("FenlaNia.ETS_ProfileFeature")> _
Public NotInheritable Class ETS_ProfileFeature
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs identify the class to COM and to ArcMap's command registry, so changing any of
    ''' them makes ArcMap treat the tool as a different component.
    ''' </summary>
    Public Const ClassId As String = "F679F0BD-349B-463c-84EA-490A4129490F"
    Public Const InterfaceId As String = "1B1D288A-36D4-4946-8704-69970894441B"
    Public Const EventsId As String = "16FA1C06-7D69-4b2f-ADEE-CB1CA0C0BB8D"
#End Region

    Private m_pApplication As IApplication
    Private m_pMxDocument As IMxDocument
    Private m_pMap As IMap
    ''' <summary>
    ''' OnCreate copies this into m_enabled, and the Enabled property overwrites it on every poll.
    ''' </summary>
    Private m_isEnabled As Boolean = True
    Private m_pActiveView As IActiveView
    ''' <summary>
    ''' Because the field is declared WithEvents, assigning a view to it in OnCreate and OnClick
    ''' subscribes to that view's events.
    ''' </summary>
    Private WithEvents m_pViewEvents As IActiveViewEvents_Event
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private m_layerNames As New List(Of String)

#Region "Class Code"

    ''' <summary>
    ''' Required method for ArcGIS Component Category registration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    <ComRegisterFunction()> <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        '
        'Add any COM registration code after the ArcGISCategoryRegistration() call

        ArcGISCategoryRegistration(registerType)

    End Sub

    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    <ComUnregisterFunction()> <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        '
        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

        ArcGISCategoryUnregistration(registerType)

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces in the format string produce literal braces, so a GUID of
        ' F679F0BD-... gives HKEY_CLASSES_ROOT\CLSID\{F679F0BD-...}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' This adds the class to the ArcMap commands component category, which lets ArcMap list
        ' the tool.
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    Public Sub New()
        MyBase.New()

        m_category = "FenlaNiaTools"
        m_caption = ET_GetString(1217)
        m_message = ET_GetString(1217)
        m_toolTip = ET_GetString(1217)
        m_name = ET_GetString(1268)

        ' The help ID is paired with the help file path that is read from the string resources on
        ' the next line.
        m_helpID = 1054

        m_helpFile = ET_GetString(256441)

        m_bitmap = ImageResources.profile_feature

        ' If the embedded cursor cannot be loaded, the error is only logged and m_cursor is left
        ' as the base class set it, so construction still succeeds.
        Try
            Dim mStream As New IO.MemoryStream(ImageResources.cursorSelect)
            m_cursor = New System.Windows.Forms.Cursor(mStream)
        Catch ex As Exception
            Dim success As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), ET_GetString(1412), False)
        End Try

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            LookupTables.ET_OperatingModus()

            ' Unless this weighted sum of four PrimaryIndexes entries equals 28, OnCreate returns
            ' early and the application is never stored or hooked.
            If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then

                m_enabled = False
                Exit Sub

            End If

            If Not hook Is Nothing Then

                ' Only an ArcMap hook is accepted, and any other host leaves the tool disabled.
                If TypeOf hook Is IMxApplication Then

                    ElevationTools.MxApplication = hook
                    m_enabled = m_isEnabled
                    m_pApplication = ElevationTools.MxApplication
                    m_pMxDocument = TryCast(m_pApplication.Document, IMxDocument)

                    m_pActiveView = m_pMxDocument.ActiveView
                    ' Assigning the active view to the WithEvents field subscribes this tool to
                    ' that view's events.
                    m_pViewEvents = m_pActiveView

                Else

                    m_enabled = False

                End If

            End If

        Catch ex As Exception
            Dim success As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), ET_GetString(1421), False)
        End Try

    End Sub

    ''' <summary>
    ''' The override computes its result on its own and does not consult the m_enabled value that
    ''' OnCreate set.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            m_pApplication = ElevationTools.MxApplication
            m_pMxDocument = m_pApplication.Document
            m_pActiveView = m_pMxDocument.ActiveView

            Dim pColl As New Collection
            Dim pMap As IMap

            ' In layout view the active view is a page layout and not a map, so the cast yields
            ' Nothing and the tool is disabled.
            pMap = TryCast(m_pActiveView, IMap)
            If pMap Is Nothing Then

                m_isEnabled = False
                Return m_isEnabled

            End If

            If AppGlobals.ProfileName <> String.Empty Then

                ' The tool is enabled only when the named layer's type matches this resource
                ' string, which the comment in OnMouseDown identifies as a feature class.
                If LayerQueries.ET_GetLayerType(AppGlobals.ProfileName) = ET_GetString(1275) Then

                    Dim pGeoFLayer As IFeatureLayer
                    Dim pFeatureCls As IFeatureClass

                    pGeoFLayer = LayerQueries.ET_getLayer(AppGlobals.ProfileName)

                    pFeatureCls = pGeoFLayer.FeatureClass

                    ' A Z-aware feature class enables the tool at once, and no layer count is
                    ' needed.
                    If ArcGisHelpers.ET_FCHasZ(pFeatureCls) = True Then

                        m_isEnabled = True
                        Return m_isEnabled

                    Else

                        ' For layers without Z, a zero ProfileIndex triggers a layer query. For
                        ' example, if the query returns 3 layers, ProfileIndex becomes 3 and the
                        ' tool is enabled, and later polls take the Else branch at the nonzero
                        ' index without querying again.
                        If AppGlobals.ProfileIndex = 0 Then

                            pColl = LayerQueries.ET_GfenlaNiaLayers(ET_GetString(1237), True, 0)

                            If pColl Is Nothing Then

                                m_isEnabled = False
                                Return m_isEnabled

                            Else

                                AppGlobals.ProfileIndex = pColl.Count

                                If AppGlobals.ProfileIndex = 0 Then

                                    m_isEnabled = False
                                    Return m_isEnabled

                                Else

                                    m_isEnabled = True
                                    Return m_isEnabled

                                End If

                            End If

                        Else

                            m_isEnabled = True
                            Return m_isEnabled

                        End If

                    End If

                Else

                    m_isEnabled = False
                    Return m_isEnabled

                End If

            Else

                m_isEnabled = False
                Return m_isEnabled

            End If

        End Get
    End Property

    Public Overrides Sub OnClick()

        Try

            m_pApplication = ElevationTools.MxApplication
            m_pMxDocument = m_pApplication.Document

            ' This takes the focus map's view rather than the document's active view, so in layout
            ' view it still gets the map's own screen display.
            m_pActiveView = DirectCast(m_pMxDocument.FocusMap, IActiveView)

            ' The display transformation and screen display are cached for the current focus map
            ' each time the tool is picked.
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation

            m_pViewEvents = m_pActiveView

            m_pScreenDisplay = m_pActiveView.ScreenDisplay

            'Clear the active view to erase any temp graphics
            m_pActiveView.Refresh()

        Catch ex As Exception

            MsgBox(ET_GetString(1408) & ex.Message)

            Dim success As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), ET_GetString(1513), False)
        Finally

            ArcGisHelpers.ET_ReleaseObject(m_pMxDocument)

        End Try
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        ' The application and document are fetched again on every click because the Finally block
        ' releases them at the end of each call.
        m_pApplication = ElevationTools.MxApplication
        m_pMxDocument = m_pApplication.Document
        'Get the focus map
        m_pMap = m_pMxDocument.FocusMap
        'Cast the focus map
        Dim pActiveView As IActiveView = DirectCast(m_pMap, IActiveView)

        Try

            Select Case AppGlobals.ProfileName

                Case String.Empty

                    Exit Sub

                Case Else

                    Dim pGeoDataset As IGeoDataset
                    Dim pLayerSpatialRef As ISpatialReference
                    Dim dfQueryPointGeom As IPoint
                    Dim dfQueryEnvelope As IEnvelope
                    Dim pFeatCursor As IFeatureCursor
                    Dim pFeature As IFeature
                    Dim numFeat As Integer
                    Dim pShape As IGeometry
                    Dim pProfileLine As IPolyline
                    Dim pGeomColl As IGeometryCollection
                    Dim pTopo As ITopologicalOperator2

                    Dim pGeoFLayer As IFeatureLayer
                    Dim pFeatureCls As IFeatureClass

                    Select Case LayerQueries.ET_GetLayerType(AppGlobals.ProfileName)

                        Case ET_GetString(1275) 'Is layer a Feature Class?

                            pGeoFLayer = LayerQueries.ET_getLayer(AppGlobals.ProfileName)

                            If pGeoFLayer Is Nothing Then Exit Sub

                            pGeoDataset = pGeoFLayer

                            pLayerSpatialRef = pGeoDataset.SpatialReference

                            pFeatureCls = pGeoFLayer.FeatureClass

                            ' The click arrives in screen pixels and is converted to map
                            ' coordinates before it is tagged with the map's spatial reference.
                            dfQueryPointGeom = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
                            dfQueryPointGeom.SpatialReference = m_pMap.SpatialReference
                            dfQueryEnvelope = dfQueryPointGeom.Envelope

                            ' With asRatio False the expansion is additive on each side, so a
                            ' search tolerance of 5 map units turns the point into a 10 by 10
                            ' square around the click.
                            dfQueryEnvelope.Expand(m_pMxDocument.SearchTolerance, m_pMxDocument.SearchTolerance, False)
                            dfQueryEnvelope.SpatialReference = m_pMap.SpatialReference
                            ' The envelope is projected into the layer's coordinate system so that
                            ' the spatial query compares coordinates in the same system as the
                            ' stored features.
                            dfQueryEnvelope.Project(pLayerSpatialRef)

                            ' Features are counted first so that an empty hit can beep and return
                            ' before a cursor is opened.
                            numFeat = ArcGisHelpers.ET_CountFeaturesSpatialy(dfQueryEnvelope, pFeatureCls, pLayerSpatialRef, ET_GetString(8341))

                            Select Case numFeat

                                Case 0

                                    Beep()
                                    Exit Sub

                                Case Else

                                    pFeatCursor = ArcGisHelpers.ET_FindFeaturesSpatialy(dfQueryEnvelope, pFeatureCls, pLayerSpatialRef, ET_GetString(8341))

                                    ' Only the first feature returned is used, so when several
                                    ' features overlap the click, the cursor's order decides which
                                    ' one is profiled.
                                    pFeature = pFeatCursor.NextFeature

                                    ' ShapeCopy returns a separate geometry, so the later
                                    ' projection does not alter the feature's stored shape.
                                    pShape = pFeature.ShapeCopy

                                    ArcGisHelpers.ET_ReleaseObject(pFeatCursor)

                                    Select Case pShape.GeometryType

                                        Case esriGeometryType.esriGeometryPolygon

                                            pTopo = DirectCast(pShape, ITopologicalOperator2)
                                            ' The boundary of a polygon is a polyline with one
                                            ' path per ring, so a polygon with a hole or several
                                            ' parts yields more than one path and is rejected.
                                            pProfileLine = DirectCast(pTopo.Boundary, IPolyline)

                                            pGeomColl = pProfileLine

                                            Select Case pGeomColl.GeometryCount

                                                ' A count of exactly 1 matches no case and falls
                                                ' through, which means only single-part lines go on
                                                ' to profiling.
                                                Case Is > 1

                                                    MsgBox(ET_GetString(1273), MsgBoxStyle.OkOnly)
                                                    Exit Sub

                                            End Select

                                        Case Else

                                            Select Case pShape.GeometryType

                                                Case esriGeometryType.esriGeometryPolyline

                                                    pProfileLine = DirectCast(pShape, IPolyline)
                                                    pGeomColl = DirectCast(pProfileLine, IGeometryCollection)

                                                    Select Case pGeomColl.GeometryCount

                                                        Case Is > 1

                                                            MsgBox(ET_GetString(1273), MsgBoxStyle.OkOnly)
                                                            Exit Sub

                                                    End Select

                                                ' Geometries that are neither polygons nor
                                                ' polylines, such as points, are refused with a
                                                ' message.
                                                Case Else

                                                    MsgBox(ET_GetString(1312), MsgBoxStyle.OkOnly)
                                                    Exit Sub

                                            End Select

                                    End Select

                                    ' The line takes the feature's spatial reference and is then
                                    ' projected to the layer's reference, so the profile is built
                                    ' in layer coordinates.
                                    pProfileLine.SpatialReference = pFeature.Shape.SpatialReference
                                    pProfileLine.Project(pLayerSpatialRef)

                                    ' Existing graphic elements are deleted before the new profile
                                    ' element is added, so only one profile line from this tool is
                                    ' on the map at a time.
                                    MapDrawingHelpers.ETS_DeleteGraphicElements(ET_GetString(1276), True, False)

                                    ProfileGenerator.ET_AddProfileElement(pProfileLine, ET_GetString(1174))


                            End Select


                    End Select


            End Select


        Catch ex As Exception
            MsgBox(ET_GetString(1408) & ex.Message)

            Dim success As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), ET_GetString(1428), False)
        Finally

            ' Both the document and the focus map are released after every click, whether or not
            ' an error occurred, and they are fetched again at the start of the next call.
            ArcGisHelpers.ET_ReleaseObject(m_pMxDocument)

            ArcGisHelpers.ET_ReleaseObject(m_pMap)

        End Try

    End Sub

End Class
End Namespace
