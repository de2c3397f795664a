' Provides an ArcMap tool that lets the user drag a line across the focus map to define a profile
' cross-section. OnCreate stores the hosting application in ElevationTools.MxApplication. Enabled,
' OnClick and OnMouseDown each re-read the document from it, so OnCreate must have run with an
' IMxApplication hook first. Enabled turns the tool on only in a map view that has TIN-based
' layers, and it caches their count in AppGlobals.ProfileIndex. Each mouse-down tracks a
' rubber-band line, replaces the previously drawn red line and passes the geometry to
' ProfileGenerator.ET_AddFeature. COM registration adds the class key to the MxCommands category.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports System.IO
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports RasterTools


Namespace FenlaNia
<System.Runtime.InteropServices.ProgId("FenlaNia.ETS_DrawCrossSecLine"), _
 Microsoft.VisualBasic.ComClass("4771015D-CCCA-4366-863D-72ABEC9EA789", _
    "D82A0DA2-1C1A-4290-9283-7226C3EFE4F0", _
    "2495DDDB-B3DE-489e-AB4A-0263903C70AE")> _
Public NotInheritable Class ETS_DrawCrossSecLine
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "4771015D-CCCA-4366-863D-72ABEC9EA789"
    Public Const InterfaceId As String = "D82A0DA2-1C1A-4290-9283-7226C3EFE4F0"
    Public Const EventsId As String = "2495DDDB-B3DE-489e-AB4A-0263903C70AE"

#End Region

#Region "Class Members"

    ''' <summary>
    ''' These document references are fetched again at the start of Enabled, OnClick and
    ''' OnMouseDown. OnClick and OnMouseDown release them in their Finally blocks, so no method may
    ''' rely on a value left behind by another call.
    ''' </summary>
    Private m_Application As IApplication
    Private m_MxDocument As IMxDocument

    Dim m_Map As IMap
    ''' <summary>
    ''' Starts True so that OnCreate, which copies it into m_enabled, enables the tool before
    ''' Enabled has ever been evaluated.
    ''' </summary>
    Dim isEnabled As Boolean = True
    Dim m_pActiveView As IActiveView

    ''' <summary>
    ''' Assigning this WithEvents field in OnClick binds the class to the events of the focus map's
    ''' basic graphics layer. Reassigning it on a later click replaces the previous binding.
    ''' </summary>
    Private WithEvents m_pGraphicsContainerEvents As IGraphicsContainerEvents_Event

#End Region


    Public Sub New()
        MyBase.New()
        Me.m_category = FenlaNia.Resources.zac3411
        Me.m_caption = FenlaNia.Resources.zac2576
        Me.m_message = FenlaNia.Resources.zac2576
        Me.m_toolTip = FenlaNia.Resources.zac2576
        Me.m_name = FenlaNia.Resources.zac2607

        Me.m_helpID = 1054
        Me.m_helpFile = FenlaNia.Resources.zac2564

        Me.m_bitmap = ImageResources.draw_crossSecTool
        'define cursor
        Try
            ' The cursor is built from an embedded resource stream. If that fails, the error is
            ' logged with the version string and m_cursor stays unset.
            Dim ms As New MemoryStream(ImageResources.cursorProfile)
            Me.m_cursor = New Cursor(ms)
        Catch ex As Exception
            Call LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_DrawCrossSecLine.New", False)
        End Try

    End Sub

#Region "COMRegistration Function(s)"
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

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces escape literal braces in String.Format. A type GUID therefore becomes
        ' a key such as "CLSID\{4771015d-ccca-4366-863d-72abec9ea789}", which MxCommands
        ' registers.
        Dim sKeyName As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKeyName)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim strName As String = String.Format("CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(strName)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            Call LookupTables.CheckModuleID()
            ' The tool is disabled and no hook is stored unless this weighted sum of four
            ' LookupTables.PrimaryIndexes entries equals 28.
            If (2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8)) <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            ' A Nothing hook leaves m_enabled unchanged, and a hook of any type other than
            ' IMxApplication disables the tool. Any exception raised in this block is swallowed,
            ' so m_enabled keeps whatever value it had at that point.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    m_enabled = isEnabled
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            'check surfaceData Layer

            m_Application = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            m_MxDocument = CType(m_Application.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            Dim sceneSurfaceLayers As Collection
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = m_MxDocument.ActiveView
            sceneSurfaceLayers = New Collection
            ' Only a data view, where the active view is the map itself, can enable the tool. A
            ' page layout view disables it.
            If (TypeOf pActiveView Is IMap) Then

                ' ProfileIndex acts as a cache. While it is 0, the TIN layers are queried and
                ' their count is stored, and once a nonzero count is stored, later calls skip the
                ' query. If the query returns Nothing, Exit Property returns False, the Boolean
                ' default.
                If AppGlobals.ProfileIndex = 0 Then
                    sceneSurfaceLayers = LayerQueries.ET_GfenlaNiaLayers(ET_Def_FieldName_Tin, True, 0)
                    If sceneSurfaceLayers Is Nothing Then
                        isEnabled = False
                        Exit Property
                    Else
                        AppGlobals.ProfileIndex = sceneSurfaceLayers.Count()
                        If AppGlobals.ProfileIndex = 0 Then
                            isEnabled = False
                        Else
                            isEnabled = True
                        End If
                    End If
                Else
                    'check if  the  dlg is opened whether the surface data has been
                    'radially changing
                    If (AppGlobals.ProfileForm Is Nothing) Then
                        isEnabled = True
                    ElseIf (AppGlobals.ProfileForm.IsDisposed) Then
                        isEnabled = True
                    ElseIf (AppGlobals.ProfileForm.DisplayType = "3D") Then
                        isEnabled = False
                    Else
                        isEnabled = True
                    End If
                    isEnabled = True
                End If

            Else
                'not a map
                isEnabled = False
            End If
            Return isEnabled
        End Get
    End Property


    Public Overrides Sub OnClick()
        Try
            m_Application = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            m_MxDocument = CType(m_Application.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            'set active view
            m_pActiveView = CType(m_MxDocument.FocusMap, IActiveView)

            ' The Finally block below releases m_MxDocument, but m_pActiveView and the event
            ' source obtained through it stay held in fields.
            m_pGraphicsContainerEvents = CType(m_MxDocument.FocusMap.BasicGraphicsLayer, IGraphicsContainerEvents_Event)

        Catch ex As Exception
            Dim sReturn As MsgBoxResult = MsgBox(ResourcesETS.g_msg_LoadFenlaNia & ex.Message, , Nothing)
            Call LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString, "ET_DrawCrossSecLine.OnClick", False)
            Exit Sub
        Finally
            Call ArcGisHelpers.ET_ReleaseObject(m_MxDocument)
        End Try

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        m_Application = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        m_MxDocument = CType(m_Application.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)

        m_Map = m_MxDocument.FocusMap
        Dim v_new_Geometry As IPolyline
        Dim rubberBand As IRubberBand = New RubberLineClass
        Dim bMoreGraphics As Boolean = True
        Try

            ' TrackNew blocks while the user drags the line on the screen display. A Nothing
            ' result or a zero-length line leaves the existing drawing and features untouched, and
            ' the Exit Sub inside Try still runs the Finally releases.
            v_new_Geometry = CType(rubberBand.TrackNew(m_MxDocument.ActiveView.ScreenDisplay, Nothing), IPolyline)
            If v_new_Geometry Is Nothing Then
                Exit Sub
            Else
                If Not (v_new_Geometry.Length > 0) Then
                    Exit Sub
                End If
            End If

            'delete last line element
            MapDrawingHelpers.ETS_DeleteGraphicElements(g_pProfile_DrawLine, True, False)
            'draw line in client
            MapDrawingHelpers.ETS_DrawPolyline(v_new_Geometry, True, g_pProfile_DrawLine, Color.Red.ToArgb, 1, 0)

            ' The map's spatial reference is assigned after the line is drawn and before
            ' ET_AddFeature, so the saved geometry carries it.
            Dim v_New_SpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
            v_New_SpatialReference = m_Map.SpatialReference
            v_new_Geometry.SpatialReference = v_New_SpatialReference

            Dim pGraphicsContainer As IGraphicsContainer = CType(m_Map, IGraphicsContainer)
            pGraphicsContainer.Reset()
            Dim pElement As IElement = pGraphicsContainer.Next()
            Dim pElementProperty As IElementProperties2
            Dim varProperty As Object
            Dim sProperty As String
            ' For each element in the map's graphics container whose custom property text equals
            ' g_pTempRouteID, that property is cleared. Elements without a custom property are
            ' skipped, and no element is removed from the container.
            While Not pElement Is Nothing
                pElementProperty = CType(pElement, IElementProperties2)
                varProperty = pElementProperty.CustomProperty
                If Not varProperty Is Nothing Then
                    sProperty = varProperty.ToString
                    If sProperty = g_pTempRouteID Then
                        pElementProperty.CustomProperty = Nothing
                    End If
                End If
                pElement = pGraphicsContainer.Next()
            End While
            'save line
            ProfileGenerator.ET_AddFeature(v_new_Geometry, g_pRect_Line)

        Catch ex As Exception
            MsgBox(ResourcesETS.g_msg_LoadFenlaNia & ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString, "ET_DrawCrossSecLine.OnMouseDown", False)
            Exit Sub
        Finally
            ' Both the document and the map are released on every exit path, including the early
            ' exits when tracking yields no line. They are fetched again on the next mouse-down.
            Call ArcGisHelpers.ET_ReleaseObject(m_MxDocument)
            Call ArcGisHelpers.ET_ReleaseObject(m_Map)
        End Try
    End Sub


End Class
End Namespace
