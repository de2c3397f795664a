' Provides an ArcMap drag tool that sets a line of sight. The mouse-down point becomes the
' observer (start), the mouse-up point becomes the target (end), and a rubber-band line shows
' while dragging. OnClick caches the display transformation that the mouse handlers use to turn
' screen pixels into map points, so the tool must be clicked before drawing. On release the start
' point is checked against the surface of AppGlobals.ProfileName, both ends are stored in
' AppGlobals, marked with tagged graphics and passed on as a polyline. The Enabled getter
' subscribes to the focus map's basic graphics layer, whose add and delete events keep
' AppGlobals.StartPoint and EndPoint in step with those tagged graphics.
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports RasterTools


Namespace FenlaNia
<ComClass(ETS_DrawVisLine.ClassId, ETS_DrawVisLine.InterfaceId, ETS_DrawVisLine.EventsId), _
 ProgId("FenlaNia.ETS_DrawVisLine")> _
Public NotInheritable Class ETS_DrawVisLine
    Inherits BaseTool

#Region "Class Constant Declarations"
    ''' <summary>
    ''' The three GUIDs identify the class, its interface and its events for COM; changing any of
    ''' them means registrations made under the old values no longer match this class.
    ''' </summary>
    Public Const ClassId As String = "744FC2D5-9403-406e-B3D4-8D2F09335A97"
    Public Const InterfaceId As String = "EDCD6BDE-C779-482c-8857-56BB3D2FC45E"
    Public Const EventsId As String = "7EA138CA-335A-400b-AA3F-B8C04888568C"
#End Region

#Region "Class private members"
    Private m_pMxApplication As ESRI.ArcGIS.Framework.IApplication
    Private m_pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Private m_pMap As IMap
    Private m_bEnabled As Boolean = True
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    ''' <summary>
    ''' Rubber-band feedback, created anew on each mouse-down; it stays Nothing until the first
    ''' press, which OnMouseMove checks before moving it.
    ''' </summary>
    Private m_pNewLineFeedback As INewLineFeedback

    ''' <summary>
    ''' Map-coordinate endpoints of the latest drag, each given the focus map's spatial reference;
    ''' the start is set on mouse-down and the end on mouse-up.
    ''' </summary>
    Private m_3DptStartPoint As IPoint
    Private m_3DptEndPoint As IPoint

    ''' <summary>
    ''' Bound in Enabled to the focus map's basic graphics layer; WithEvents wires LineDeleted and
    ''' LineCreated to its element events, and each new assignment moves those handlers to the new
    ''' source.
    ''' </summary>
    Private WithEvents m_pGraphicsContainerEvents As IGraphicsContainerEvents_Event

#End Region

    Public Sub New()
        MyBase.New()
        Me.m_category = "ArcGIS ET extension"
        Me.m_caption = "Establish line of sight profile"
        Me.m_message = "Establish line of sight profile"
        Me.m_toolTip = "Establish line of sight profile"
        Me.m_name = "ETS_DrawVisTrajectory"

        Me.m_helpID = 1054
        Me.m_helpFile = "generalHelp.chm"
        Me.m_bitmap = ImageResources.draw_VisTool

        'Loading cursor
        Try
            ' The cursor is built from an embedded resource; if that fails, the error is only
            ' logged and m_cursor stays unset.
            Dim ms As New System.IO.MemoryStream(ImageResources.cursorProfile)
            Me.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch err As Exception
            ET_WriteLogEntry(err.Message & ET_GetVerString, "ETS_DrawVisLine.New", False)
        End Try

    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Doubled braces in the format string emit literal braces, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{guid} for the class's GUID.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Adds the key to the ArcMap commands component category so the tool can be listed among
        ' ArcMap commands.
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ET_GetRegistryValues()

            ' Registry values are loaded first; the tool stays disabled unless this weighted sum
            ' of lookup entries equals 28, and it returns before the hook is examined.
            If (2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8)) <> 28 Then
                Me.m_enabled = False
                Exit Sub
            End If

            ' A Nothing hook leaves m_enabled as it was; a hook that is not an ArcMap application
            ' disables the tool, otherwise it is kept in ElevationTools.MxApplication, which every
            ' other member here reads.
            If hook IsNot Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    Me.m_enabled = m_bEnabled
                Else
                    Me.m_enabled = False
                End If
            End If
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisLine.OnCreate", False)

        End Try

    End Sub

    ''' <summary>
    ''' Recomputed each time ArcMap polls. The tool is enabled only when the active view is a map, a
    ''' profile layer is named, that layer's type is not c_sETModeSL, and no live profile form
    ''' exists or the open form shows the observer display type.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim pMxApplication As ESRI.ArcGIS.Framework.IApplication
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
            Dim pActiveView As IActiveView
            pMxApplication = ElevationTools.MxApplication
            pMxDoc = pMxApplication.Document
            pActiveView = pMxDoc.ActiveView
            Dim pMap As IMap = TryCast(pActiveView, IMap)

            If Not pMap Is Nothing Then
                If AppGlobals.ProfileName <> vbNullString Then
                    If FenlaNiaLayerType(AppGlobals.ProfileName) = c_sETModeSL Then
                        m_bEnabled = False
                    Else
                        If AppGlobals.ProfileForm Is Nothing Then
                            m_bEnabled = True
                        Else
                            If AppGlobals.ProfileForm.IsDisposed Then
                                m_bEnabled = True
                            Else
                                If AppGlobals.ProfileForm.DisplayType = c_sETDisplayTypeObserver Then
                                    m_bEnabled = True
                                Else
                                    m_bEnabled = False
                                End If
                            End If
                        End If
                    End If
                Else
                    m_bEnabled = False
                End If
            Else
                m_bEnabled = False
            End If

            ' Rebinds the event source on every poll, so tracking of added and deleted markers
            ' starts only after ArcMap has queried Enabled once.
            m_pGraphicsContainerEvents = pMxDoc.FocusMap.BasicGraphicsLayer
            Return m_bEnabled
        End Get
    End Property

    ''' <summary>
    ''' Caches the focus map's active view and its display transformation for the mouse handlers;
    ''' the document reference is released in Finally whether or not this succeeds.
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            m_pMxApplication = ElevationTools.MxApplication
            m_pMxDoc = m_pMxApplication.Document
            m_pActiveView = CType(m_pMxDoc.FocusMap, IActiveView)
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation

        Catch ex As Exception
            MsgBox("Action on Click failed:" & ex.Message)
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisLine.OnClick", False)
        Finally
            ET_ReleaseObject(m_pMxDoc)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the rubber band at the pressed pixel and records the same location as the observer
    ''' point in map units; it relies on m_pActiveView and m_pDisplayTransformation set by OnClick.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        m_pMxApplication = ElevationTools.MxApplication
        m_pMxDoc = m_pMxApplication.Document
        m_pMap = m_pMxDoc.FocusMap

        ' set properties of the rubberband

        Dim bAllowNegative As Boolean
        Dim pRubberLine As IRubberBand = New ESRI.ArcGIS.Display.RubberLine
        bAllowNegative = True
        Try
            m_pNewLineFeedback = New ESRI.ArcGIS.Display.NewLineFeedback
            m_pNewLineFeedback.Display = m_pActiveView.ScreenDisplay

            m_pNewLineFeedback.Start(m_pDisplayTransformation.ToMapPoint(X, Y))

            m_3DptStartPoint = m_pDisplayTransformation.ToMapPoint(X, Y)
            m_3DptStartPoint.SpatialReference = m_pMap.SpatialReference

        Catch ex As Exception
            MsgBox("Action on Click failed:" & ex.Message)
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisLine.OnMouseDown", False)
        Finally
            ET_ReleaseObject(m_pMxDoc)
        End Try

    End Sub

    ''' <summary>
    ''' While dragging, moves the rubber band's free end to the cursor; before any mouse-down there
    ''' is no feedback and the call does nothing.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            If m_pNewLineFeedback Is Nothing Then Exit Sub
            m_pNewLineFeedback.MoveTo(m_pDisplayTransformation.ToMapPoint(X, Y))

        Catch ex As Exception
            MsgBox("Action on Click failed:" & ex.Message)
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisLine.OnMouseMove", False)

        End Try


    End Sub

    ''' <summary>
    ''' Finishes the drag. The geometry returned by the feedback's Stop is not used; the profile
    ''' line is rebuilt from the stored start point and the release point.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim dStartZ As Double
        Dim pPolyline As IPolyline
        Dim p3DpLine As IPolyline
        Try
            m_pNewLineFeedback.MoveTo(m_pDisplayTransformation.ToMapPoint(X, Y))
            p3DpLine = m_pNewLineFeedback.Stop()

            dStartZ = ET_GetVerticalPosition(AppGlobals.ProfileName, m_3DptStartPoint)
            ' This return value is treated as off the surface: a critical message is shown and
            ' nothing is stored or drawn, leaving earlier markers and globals unchanged.
            If dStartZ = -1000000000.0 Then
                MsgBox(c_sOutOfSurface, MsgBoxStyle.Critical)
                Exit Sub
            End If

            m_3DptEndPoint = m_pDisplayTransformation.ToMapPoint(X, Y)
            m_3DptEndPoint.SpatialReference = m_pMap.SpatialReference

            pPolyline = New ESRI.ArcGIS.Geometry.Polyline
            pPolyline.FromPoint = m_3DptStartPoint
            pPolyline.ToPoint = m_3DptEndPoint

            If pPolyline IsNot Nothing Then
                ' A zero-length line, such as a press and release on the same pixel, is ignored,
                ' so earlier markers and global points stay as they were.
                If pPolyline.Length > 0 Then
                    'just to do that reassuringly
                    ETS_DeleteGraphicElements(c_sLSTmColl, True, False)
                    ETS_DeleteGraphicElements(c_sLSEtrM, True, False)

                    ' Old markers are already removed, so each tag (c_sLSTmColl for the observer,
                    ' c_sLSEtrM for the target) ends up with one graphic. Both globals are set
                    ' before drawing, so if ElementAdded fires for a tagged marker, LineCreated
                    ' finds both ends present.
                    AppGlobals.StartPoint = m_3DptStartPoint
                    AppGlobals.EndPoint = m_3DptEndPoint

                    ETS_DrawVisibilitySymbol(AppGlobals.StartPoint, c_sLSTmColl)
                    ETS_DrawVisibilitySymbol(AppGlobals.EndPoint, c_sLSEtrM)

                    ' Passes on the start-to-end line with the observer display type, which is the
                    ' same type the Enabled check requires of an open profile form.
                    ET_DrawEnvironmenalPolyline(pPolyline, c_sETDisplayTypeObserver)
                End If
            End If

        Catch ex As Exception
            MsgBox("Action on Click failed:" & ex.Message)
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisLine.OnMouseUp", False)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the matching global when a tagged marker is deleted, so later rebuilds treat that end
    ''' as unset; elements without a custom property or with another tag are ignored, and a failed
    ''' cast is only logged.
    ''' </summary>
    Private Sub LineDeleted(ByVal element As IElement) Handles m_pGraphicsContainerEvents.ElementDeleted
        Try
            Dim pElementProp As IElementProperties2
            Dim sCustProp As String

            pElementProp = element
            Dim obj As Object = pElementProp.CustomProperty
            If obj IsNot Nothing Then
                sCustProp = obj.ToString
                If sCustProp = c_sLSTmColl Then
                    AppGlobals.StartPoint = Nothing
                ElseIf sCustProp = c_sLSEtrM Then
                    AppGlobals.EndPoint = Nothing
                End If
            End If
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisLine.LineDeleted", False)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors LineDeleted for additions: a marker tagged as observer or target replaces the
    ''' matching global with the element's own geometry, then the profile is rebuilt, so re-adding a
    ''' marker refreshes the form.
    ''' </summary>
    Private Sub LineCreated(ByVal element As IElement) Handles m_pGraphicsContainerEvents.ElementAdded
        Try
            Dim pElementProp As IElementProperties2
            Dim sCustProp As String

            pElementProp = element
            Dim obj As Object = pElementProp.CustomProperty
            If obj IsNot Nothing Then
                sCustProp = obj.ToString
                If sCustProp = c_sLSTmColl Then
                    AppGlobals.StartPoint = element.Geometry
                    RebuildETrTPolyline()
                ElseIf sCustProp = c_sLSEtrM Then
                    AppGlobals.EndPoint = element.Geometry
                    RebuildETrTPolyline()
                End If
            End If
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisLine.LineCreated", False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a new start-to-end line to the profile form only when both globals are set, the line
    ''' has nonzero length and the form exists and is not disposed; otherwise nothing happens and
    ''' errors are only logged.
    ''' </summary>
    Private Sub RebuildETrTPolyline()
        Try
            If Not AppGlobals.StartPoint Is Nothing And Not AppGlobals.EndPoint Is Nothing Then
                Dim p3DpTargetLine As IPolyline
                p3DpTargetLine = New ESRI.ArcGIS.Geometry.Polyline
                p3DpTargetLine.FromPoint = AppGlobals.StartPoint
                p3DpTargetLine.ToPoint = AppGlobals.EndPoint
                If p3DpTargetLine IsNot Nothing Then
                    If p3DpTargetLine.Length > 0 Then
                        If AppGlobals.ProfileForm IsNot Nothing AndAlso Not AppGlobals.ProfileForm.IsDisposed Then
                            AppGlobals.ProfileForm.newVisibilityProfile(p3DpTargetLine)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisLine.RebuildETrTPolyline", False)
        End Try
    End Sub


End Class
End Namespace
