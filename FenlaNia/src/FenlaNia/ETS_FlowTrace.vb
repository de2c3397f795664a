' Provides an ArcMap tool that traces a flow path from a clicked point over the current profile
' raster when that raster is a D8 flow direction grid. Each click passes a chain of checks: the
' profile layer must be classified as a raster surface, resolve to a raster dataset, pass the D8
' test and contain the point strictly inside its area of interest. The dataset and point then go
' to ModuleFlags2.ETG_Execute_FlowTrace, which is given an output path in a temporary folder; its
' result is added to the focus map as a new raster layer. OnCreate must run first to store the
' application in ElevationTools.MxApplication, which the other members read, and the start and
' outcome of each trace are written to the log.
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports System.Runtime.InteropServices
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' These GUIDs must stay equal to the ClassId, InterfaceId and EventsId constants below, or the
''' tool registers as a different COM class.
''' </summary>
<Microsoft.VisualBasic.ComClass("97dc8e0e-ef23-451e-96c7-bc099f9e5478", "ebe85fbf-7274-4b5e-ba8b-0bfe8a9d2960", "f5177f4c-a153-4628-ad35-cea38f4d70b5")> _
Public NotInheritable Class ETS_FlowTrace
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool


#Region "COM GUIDs"
    Public Const ClassId As String = "97dc8e0e-ef23-451e-96c7-bc099f9e5478"
    Public Const InterfaceId As String = "ebe85fbf-7274-4b5e-ba8b-0bfe8a9d2960"
    Public Const EventsId As String = "f5177f4c-a153-4628-ad35-cea38f4d70b5"
#End Region

    ''' <summary>
    ''' m_application, m_Document and m_ActiveView are read again from ElevationTools.MxApplication
    ''' before use; m_map is set only in OnMouseDown, and only after the raster checks pass.
    ''' </summary>
    Private m_application As IApplication
    Private m_Document As IMxDocument
    Private m_map As IMap
    Private m_ActiveView As IActiveView
    ''' <summary>
    ''' Starts True so that OnCreate enables the tool when the hook is an IMxApplication; Enabled
    ''' rewrites it on every query.
    ''' </summary>
    Private m_bEnabled As Boolean = True


    Public Sub New()
        MyBase.New()


        m_category = g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.category")
        m_caption = g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.caption")
        m_message = g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.message")
        m_toolTip = g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.tooltip")
        m_name = g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.name")

        m_helpID = 1054

        m_helpFile = g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.help")

        ' Load resources
        m_bitmap = ImageResources.Flowtrace
        Try
            ' The cursor is read from resource bytes through a MemoryStream; a failure is only
            ' logged and leaves m_cursor unset, so construction still completes.
            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream(ImageResources.cursorCross)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), MSG_ERROR_LABEL, False)
        End Try

    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are escapes, leaving the class GUID inside single braces as a CLSID
        ' key path for MxCommands.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region

#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.

    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try
            Call LookupTables.ET_Setup_Variables()
            ' Same weighted sum as the other tools: twice entry 5, plus entries 2 and 9, plus
            ' twice entry 8 of PrimaryIndexes.
            Dim sTemp As Integer = (2 * LookupTables.PrimaryIndexes(5)) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + (2 * LookupTables.PrimaryIndexes(8))

            ' Only a total of 28 continues; any other value disables the tool and returns before
            ' the hook is stored.
            Select Case sTemp
                Case 28
                    Exit Select
                Case Else
                    Me.m_enabled = False
                    Exit Sub
            End Select

            ' A non-IMxApplication hook disables the tool, and a Nothing hook leaves m_enabled
            ' unchanged.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    m_enabled = m_bEnabled
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), MSG_ERROR_LABEL, False)
        End Try

    End Sub

    ''' <summary>
    ''' Looser than the click handler: any named profile layer whose type is not a surface grid
    ''' enables the tool, yet OnMouseDown acts only on raster surfaces, so clicks on other types
    ''' return silently. It is keyed by AppGlobals.ProfileCaption, the same value OnMouseDown uses.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get

            m_application = ElevationTools.MxApplication
            m_Document = m_application.Document
            m_ActiveView = m_Document.ActiveView
            Dim pMap As IMap
            ' TryCast gives Nothing when the active view is a layout, which disables the tool.
            pMap = TryCast(m_ActiveView, IMap)


            If Not pMap Is Nothing Then
                If AppGlobals.ProfileCaption <> String.Empty Then
                    If LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileCaption) <> g_resourcemanager.GetString("fenlaNia62.LayerClassification.SurfaceGrid") Then
                        m_bEnabled = True
                    Else
                        m_bEnabled = False
                    End If

                Else
                    m_bEnabled = False
                End If

            Else
                m_bEnabled = False
            End If

            Return m_bEnabled
        End Get
    End Property

    ''' <summary>
    ''' Only refreshes the application, document and view references; the trace runs from
    ''' OnMouseDown.
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            m_application = ElevationTools.MxApplication
            m_Document = m_application.Document
            m_ActiveView = m_Document.FocusMap

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), MSG_ERROR_LABEL, False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(CObj(m_Document))
            ArcGisHelpers.ET_ReleaseObject(CObj(m_map))
        End Try

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            ' With no profile layer named there is nothing to trace, so the click is ignored.
            If AppGlobals.ProfileCaption = String.Empty Then
                Exit Sub
            End If
            Dim sType As String
            sType = LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileCaption)
            ' Only a layer classified as a raster surface goes on; every other classification ends
            ' the click without a message.
            Select Case sType
                Case g_resourcemanager.GetString("fenlaNia62.LayerClassification.RasterSurface")
                    Exit Select
                Case Else
                    Exit Sub
            End Select

            Dim pRasterLayer As IRasterLayer
            pRasterLayer = LayerQueries.ET_GetRasterLayer(AppGlobals.ProfileCaption)
            If pRasterLayer Is Nothing Then Exit Sub

            Dim env As IEnvelope
            ' This extent is used below to reject clicks outside the raster.
            env = pRasterLayer.AreaOfInterest

            Dim pGeoDataset As IGeoDataset
            pGeoDataset = pRasterLayer

            Dim pSpatRef As ISpatialReference
            pSpatRef = pGeoDataset.SpatialReference

            Dim pRasterDataset As IRasterDataset2
            pRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)
            If pRasterDataset Is Nothing Then Exit Sub

            ' The trace runs only on a D8 flow direction grid; any other raster shows its complete
            ' name with an error message and stops.
            If GridHelpers.ETG_IsFlowDirD8(pRasterDataset) = False Then
                MsgBox(pRasterDataset.CompleteName & g_resourcemanager.GetString("fenlaNia62.generalstrings.NotFlowDirectionError"))
                Exit Sub
            End If

            m_application = ElevationTools.MxApplication
            m_Document = m_application.Document
            m_map = m_Document.FocusMap

            Dim pActiveView As IActiveView
            pActiveView = m_map

            'Get the current point from the screen and set spatial reference
            Dim p_Point As IPoint
            ' Converts the click from screen pixels to map coordinates through the focus map's
            ' display transformation.
            p_Point = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            p_Point.SpatialReference = m_map.SpatialReference

            Dim searchPoint As IPoint
            ' searchPoint is a fresh point holding only X and Y plus the map's spatial reference,
            ' and it is this copy that ETG_Execute_FlowTrace receives.
            searchPoint = New PointClass
            searchPoint.PutCoords(p_Point.X, p_Point.Y)
            searchPoint.SpatialReference = m_map.SpatialReference

            ' The bounds are strict. With XMin 0 and XMax 100, a click at X = 0 or X = 100 exits,
            ' and only 0 < X < 100 proceeds; Y is tested the same way.
            If searchPoint.X <= env.XMin Or searchPoint.X >= env.XMax Then
                Exit Sub
            End If
            If searchPoint.Y <= env.YMin Or searchPoint.Y >= env.YMax Then
                Exit Sub
            End If

            Dim pMouseCursor As IMouseCursor
            pMouseCursor = New MouseCursor
            ' The cursor is changed through IMouseCursor before logging and the trace begin.
            pMouseCursor.SetCursor(2)

            LogFile.ET_WriteLogEntry(g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.LogCalc"), MSG_BREAK_LABEL, True)
            Dim SavedGridName As String = String.Empty
            ' The output path joins the temporary folder, the ShapeWorkSpaceType resource string
            ' and a generated hydro raster name; sRasterName on its own becomes the new layer's
            ' name.
            Dim DefaultGridLocation As String = TempPathTools.ET_CreateTempFolder()
            Dim sRasterName As String = TempRasterManager.ETG_GetHydroRasterName(g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.PathName"), "")

            Dim sRasterFull As String
            sRasterFull = DefaultGridLocation & g_resourcemanager.GetString("fenlaNia62.generalstrings.ShapeWorkSpaceType") & sRasterName
            Dim pOutputRasterDataset As IRasterDataset2 = Nothing


            ' SavedGridName starts empty and is passed with the input dataset, the bounded search
            ' point and the output path.
            pOutputRasterDataset = ModuleFlags2.ETG_Execute_FlowTrace(pRasterDataset, searchPoint, sRasterFull, SavedGridName)


            ' A Nothing result means no trace raster came back, so a LogNone entry is written
            ' instead of adding a layer; both branches end with an empty log entry.
            If Not pOutputRasterDataset Is Nothing Then
                TempRasterManager.ET_AddRasterLayerToMap(sRasterName, pOutputRasterDataset, m_map)
                LogFile.ET_WriteLogEntry(g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.LogEnd"), MSG_BREAK_LABEL, True)
                LogFile.ET_WriteLogEntry("", "", False)
            Else
                LogFile.ET_WriteLogEntry(g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.LogNone"), MSG_BREAK_LABEL, True)
                LogFile.ET_WriteLogEntry("", "", False)
            End If

        Catch ex As Exception
            ' Errors here are only logged, under the tool's name as label, with no message box,
            ' unlike the D8 failure above.
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), g_resourcemanager.GetString("fenlaNia62.ETS_FlowTrace.name"), False)
        Finally


            ' Document and map references go to ET_ReleaseObject on every path out of the handler,
            ' including the early exits; the next click reads them again.
            ArcGisHelpers.ET_ReleaseObject(CObj(m_Document))
            ArcGisHelpers.ET_ReleaseObject(CObj(m_map))

        End Try
    End Sub

End Class
End Namespace
