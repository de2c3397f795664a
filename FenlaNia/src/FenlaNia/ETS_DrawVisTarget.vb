' Provides an ArcMap tool that places a visibility target: each click removes the previous target
' graphic, draws a new symbol at the clicked map point and, when an observer point already exists,
' draws a line from observer to target. The clicked point is stored in AppGlobals.EndPoint, and
' the observer is read from AppGlobals.StartPoint; both are shared with the rest of the program.
' OnCreate must run first, because it runs the lookup setup and stores the application in
' ElevationTools.MxApplication, which Enabled, OnClick and OnMouseDown all read. Enabled ties the
' tool to the current profile layer and, while the profile form is open, to its display type.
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
Imports ESRI.ArcGIS.Editor
Imports System.Runtime.InteropServices
Imports RasterTools


Namespace FenlaNia
''' <summary>
''' The three GUIDs here must stay equal to the ClassId, InterfaceId and EventsId constants below;
''' changing them registers the tool as a different COM class.
''' </summary>
<ComClass("F4687366-C8CD-4a0c-A8C5-20ABC2F8F2F9", "957A5C18-9C34-4622-98B9-074D92DB50B5", "F551AFC4-185A-4d4e-8166-DF09589F47DC")> _
Public NotInheritable Class ETS_DrawVisTarget
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool
#Region "COM GUIDs"
    Public Const ClassId As String = "F4687366-C8CD-4a0c-A8C5-20ABC2F8F2F9"
    Public Const InterfaceId As String = "957A5C18-9C34-4622-98B9-074D92DB50B5"
    Public Const EventsId As String = "F551AFC4-185A-4d4e-8166-DF09589F47DC"
#End Region


    ''' <summary>
    ''' m_application, m_Document, m_map and m_ActiveView are read again from
    ''' ElevationTools.MxApplication by each member before use, so none relies on what an earlier
    ''' call left in them.
    ''' </summary>
    Private m_application As IApplication
    Private m_Document As IMxDocument
    Private m_map As IMap
    ''' <summary>
    ''' Starts True so that OnCreate enables the tool on a valid hook; after that, Enabled
    ''' overwrites it on every query.
    ''' </summary>
    Private m_bEnabled As Boolean = True

    Private m_ActiveView As IActiveView

    Public Sub New()
        MyBase.New()
        ' Category, caption, message, tooltip, name and help file all come from the resource
        ' manager under keys named after this class, so the resource file must keep these keys.
        m_category = g_resourcemanager.GetString("fenlaNia62.ETS_DrawVisTarget.category")
        m_caption = g_resourcemanager.GetString("fenlaNia62.ETS_DrawVisTarget.caption")
        m_message = g_resourcemanager.GetString("fenlaNia62.ETS_DrawVisTarget.message")
        m_toolTip = g_resourcemanager.GetString("fenlaNia62.ETS_DrawVisTarget.tooltip")
        m_name = g_resourcemanager.GetString("fenlaNia62.ETS_DrawVisTarget.name")

        m_helpID = 1054

        m_helpFile = g_resourcemanager.GetString("fenlaNia62.ETS_DrawVisTarget.help")

        ' Load resources
        m_bitmap = ImageResources.visTarget
        Try
            ' The cursor is built from its resource bytes through a MemoryStream; if that fails,
            ' the error is only logged and m_cursor stays unset, so a bad cursor resource never
            ' stops construction.
            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream(ImageResources.cursorTarget)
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
        ' The doubled braces are escapes, so the key ends in the class GUID wrapped in single
        ' braces, which is the layout of a CLSID key.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' MxCommands from ESRI.ArcGIS.ADF.CATIDs files this CLSID under the ArcMap commands
        ' component category, which is how ArcMap finds the tool; Unregister below removes that
        ' entry.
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

        Try  ' Test ET setup file 
            Call LookupTables.ET_Setup_Variables()
            ' Weighted sum of four entries filled by ET_Setup_Variables: twice entry 5, plus
            ' entries 2 and 9, plus twice entry 8.
            Dim sTemp As Integer = (2 * LookupTables.PrimaryIndexes(5)) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + (2 * LookupTables.PrimaryIndexes(8))

            ' Only a total of exactly 28 lets setup continue; any other total disables the tool
            ' and leaves before the hook is stored, so ElevationTools.MxApplication is not set by
            ' this call.
            Select Case sTemp
                Case 28
                    Exit Select
                Case Else
                    Me.m_enabled = False
                    Exit Sub
            End Select


            ' A hook that is not an IMxApplication disables the tool, while a Nothing hook leaves
            ' m_enabled as it was.
            If Not (hook Is Nothing) Then
                Dim oIMxApplication As IMxApplication
                oIMxApplication = TryCast(hook, IMxApplication)

                If Not oIMxApplication Is Nothing Then
                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    m_enabled = m_bEnabled
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            ' Any exception during setup is only logged, so the tool is still created when lookup
            ' setup throws.
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), MSG_ERROR_LABEL, False)
        End Try

    End Sub

    ''' <summary>
    ''' Recomputed each time ArcMap asks. It is true only when the active view is a map rather than
    ''' a layout, a profile layer is named, that layer is not a surface grid, and either no live
    ''' profile form exists or the form shows the visibility display type.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get

            m_application = ElevationTools.MxApplication
            m_Document = m_application.Document
            m_ActiveView = m_Document.ActiveView
            If TypeOf m_ActiveView Is IMap Then
                If AppGlobals.ProfileName <> String.Empty Then
                    Select Case LayerQueries.FenlaNiaLayerType(AppGlobals.ProfileName)
                        ' For example, a profile layer classified as a surface grid sets False
                        ' here and then falls through to the final Return.
                        Case g_resourcemanager.GetString("fenlaNia62.LayerClassification.SurfaceGrid")
                            m_bEnabled = False
                        Case Else
                            ' A missing or disposed profile form places no restriction, so the
                            ' tool is enabled without checking any display type.
                            If AppGlobals.ProfileForm Is Nothing Then
                                m_bEnabled = True
                                Return m_bEnabled
                            End If
                            If AppGlobals.ProfileForm.IsDisposed Then
                                m_bEnabled = True
                                Return m_bEnabled
                            End If
                            ' With the form open, only its visibility display type enables the
                            ' tool; any other display type disables it.
                            Select Case AppGlobals.ProfileForm.DisplayType
                                Case g_resourcemanager.GetString("fenlaNia62.LayerDisplayType.Visibility")
                                    m_bEnabled = True
                                    Exit Select
                                Case Else
                                    m_bEnabled = False
                                    Exit Select

                            End Select
                    End Select
                Else
                    m_bEnabled = False
                    Return m_bEnabled
                End If
            Else
                m_bEnabled = False
                Return m_bEnabled
            End If

            Return m_bEnabled
        End Get
    End Property

    ''' <summary>
    ''' Only refreshes the application, document and view references; all drawing happens in
    ''' OnMouseDown.
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            m_application = ElevationTools.MxApplication
            m_Document = m_application.Document
            m_ActiveView = m_Document.FocusMap

        Catch ex As Exception
            MsgBox(g_resourcemanager.GetString("fenlaNia62.generalstrings.ErrorPrefix") & ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), MSG_ERROR_LABEL, False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(CObj(m_Document))
        End Try

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_application = ElevationTools.MxApplication
            m_Document = m_application.Document
            m_map = m_Document.FocusMap
            m_ActiveView = m_map

            ' Delete any previous visibility symbol
            MapDrawingHelpers.ETS_DeleteGraphicElements(g_resourcemanager.GetString("fenlaNia62.generalstrings.TargetGraphicLayerName"), True, False)


            ' Save current mouse location for later
            AppGlobals.EndPoint = m_ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            ' The point takes the map's spatial reference so that the target symbol and the
            ' observer line are built in the map's coordinate system.
            AppGlobals.EndPoint.SpatialReference = m_map.SpatialReference
            ' Create a new visibility symbol
            MapDrawingHelpers.ETS_DrawVisibilitySymbol(AppGlobals.EndPoint, g_resourcemanager.GetString("fenlaNia62.generalstrings.TargetGraphicLayerName"))

            ' If visibility observer marker present then draw line
            If Not AppGlobals.StartPoint Is Nothing Then
                ' Segment from the observer to the new target, added as a graphic under the
                ' visibility display-type name.
                Dim pLine As IPolyline
                pLine = New PolylineClass
                pLine.FromPoint = AppGlobals.StartPoint
                pLine.ToPoint = AppGlobals.EndPoint
                If Not pLine Is Nothing Then
                    ' A target clicked exactly on the observer gives a length of 0, so no line is
                    ' added and only the symbol is drawn.
                    If pLine.Length > 0 Then
                        ProfileGenerator.ETS_AddGraphicLine(pLine, g_resourcemanager.GetString("fenlaNia62.LayerDisplayType.Visibility"))
                    End If
                End If

            End If

        Catch ex As Exception
            ' Errors are shown to the user and logged; by this point the previous target graphic
            ' may already have been deleted.
            MsgBox(g_resourcemanager.GetString("fenlaNia62.generalstrings.ErrorPrefix") & ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), MSG_ERROR_LABEL, False)
        Finally


            ' Both references go to ET_ReleaseObject after every click, whether it succeeded or
            ' failed; the next click fetches them again.
            ArcGisHelpers.ET_ReleaseObject(CObj(m_Document))
            ArcGisHelpers.ET_ReleaseObject(CObj(m_map))

        End Try


    End Sub

End Class
End Namespace
