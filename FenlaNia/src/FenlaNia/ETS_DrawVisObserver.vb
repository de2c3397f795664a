' Provides an ArcMap click tool that moves the observer point of a line of sight to the clicked
' map location. Each click is checked against the surface of the layer chosen in
' AppGlobals.ProfileOptions.LayerComboBox. A valid point replaces the observer marker and
' AppGlobals.StartPoint, and if a target is already held in AppGlobals.EndPoint, the line between
' them is drawn. Enabling follows the same conditions as the line-of-sight drag tool, and
' ElevationTools.MxApplication, set in OnCreate, supplies the application to Enabled and the click
' handlers.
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
<ComClass(ETS_DrawVisObserver.ClassId, ETS_DrawVisObserver.InterfaceId, ETS_DrawVisObserver.EventsId), _
 ProgId("FenlaNia.ETS_DrawVisObserver")> _
Public NotInheritable Class ETS_DrawVisObserver
    Inherits BaseTool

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
        ' Same CLSID key form as the drag tool; registration puts this class in the ArcMap
        ' commands category.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
#End Region

#Region "Class Constant Declarations"
    ''' <summary>
    ''' COM identities of this class, its interface and its events; the ComClass attribute reads
    ''' them, so changing them breaks registrations made under the old values.
    ''' </summary>
    Public Const ClassId As String = "D17A402D-739E-4fb7-9703-C10543F2BB73"
    Public Const InterfaceId As String = "B79A2CF8-60AE-4163-81A5-E7CB1B83D6D5"
    Public Const EventsId As String = "E0B71CA8-6FBE-4420-BB2C-D9FD50E5DD85"
#End Region

#Region "Class private members"

    Private m_pMxApplication As ESRI.ArcGIS.Framework.IApplication
    Private m_pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Private m_pMap As IMap
    Private m_bEnabled As Boolean = True
    Private m_pActiveView As IActiveView

#End Region

    Public Sub New()
        MyBase.New()
        m_category = "ArcGIS ET extension"
        m_caption = "Establish point of observation"
        m_message = "Establish point of observation"
        m_toolTip = "Establish point of observation"
        m_name = "ETS_DrawVisOtscheku"

        m_helpID = 1054
        m_helpFile = "generalHelp.chm"
        Me.m_bitmap = ImageResources.visObserver

        'Loading cursor
        Try
            ' A failed cursor load is only logged and the tool keeps no custom cursor.
            Dim ms As New System.IO.MemoryStream(ImageResources.cursorObserver)
            Me.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch err As Exception
            ET_WriteLogEntry(err.Message & ET_GetVerString, "ETS_DrawVisObserver.New", False)
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ET_GetRegistryValues()

            ' Same gate as the drag tool: unless this weighted sum of lookup entries equals 28,
            ' the tool is disabled before the hook is checked.
            If (2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8)) <> 28 Then
                Me.m_enabled = False
                Exit Sub
            End If

            ' A non-ArcMap hook disables the tool; a Nothing hook leaves m_enabled unchanged.
            If hook IsNot Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    Me.m_enabled = m_bEnabled
                Else
                    Me.m_enabled = False
                End If
            End If
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisObserver.OnCreate", False)
        End Try
    End Sub

    ''' <summary>
    ''' Same conditions as the drag tool's Enabled, but this getter stores the application, document
    ''' and view in fields and sets up no event subscription.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            m_pMxApplication = ElevationTools.MxApplication
            m_pMxDoc = m_pMxApplication.Document
            m_pActiveView = m_pMxDoc.ActiveView

            If TypeOf m_pActiveView Is IMap Then
                If AppGlobals.ProfileName <> vbNullString Then
                    If FenlaNiaLayerType(AppGlobals.ProfileName) = c_sETModeSL Then
                        m_bEnabled = False
                    Else
                        If AppGlobals.ProfileForm Is Nothing Then
                            m_bEnabled = True
                        ElseIf AppGlobals.ProfileForm.IsDisposed Then
                            m_bEnabled = True
                        Else
                            If AppGlobals.ProfileForm.DisplayType = c_sETDisplayTypeObserver Then
                                m_bEnabled = True
                            Else
                                m_bEnabled = False
                            End If
                        End If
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
    ''' Only caches the focus map as the active view; OnMouseDown fetches the application, document
    ''' and map again itself, so it does not depend on this call.
    ''' </summary>
    Public Overrides Sub OnClick()
        Try
            m_pMxApplication = ElevationTools.MxApplication
            m_pMxDoc = m_pMxApplication.Document
            m_pActiveView = CType(m_pMxDoc.FocusMap, IActiveView)

        Catch ex As Exception
            MsgBox("Action on Click failed:" & ex.Message)
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisObserver.OnClick", False)
        Finally
            ET_ReleaseObject(m_pMxDoc)
        End Try
    End Sub

    ''' <summary>
    ''' Places the observer at the clicked pixel, converted to map units with the focus map's
    ''' spatial reference, and draws the line of sight when a target already exists.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_pMxApplication = ElevationTools.MxApplication
            m_pMxDoc = m_pMxApplication.Document
            m_pMap = m_pMxDoc.FocusMap
            m_pActiveView = m_pMap

            Dim pClickPoint As IPoint
            Dim dSurfaceZ As Double
            Dim pPolyline As IPolyline

            pClickPoint = m_pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            dSurfaceZ = ET_GetVerticalPosition(AppGlobals.ProfileOptions.LayerComboBox.Text, pClickPoint)
            ' This return value is treated as off the surface: a critical message is shown and the
            ' existing observer marker and StartPoint are kept.
            If dSurfaceZ = -1000000000.0 Then
                Dim pr As Microsoft.VisualBasic.MsgBoxResult = MsgBox(c_sOutOfSurface, MsgBoxStyle.Critical)
                Exit Sub
            End If

            ' The previous observer marker is removed before the new one is drawn, so only one
            ' marker carries the c_sLSTmColl tag.
            ETS_DeleteGraphicElements(c_sLSTmColl, True, False)
            AppGlobals.StartPoint = m_pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            AppGlobals.StartPoint.SpatialReference = m_pMap.SpatialReference
            ETS_DrawVisibilitySymbol(AppGlobals.StartPoint, c_sLSTmColl)

            ' Without a stored target only the marker is placed; the line is drawn once both ends
            ' exist and differ, for example after the drag tool has set a target.
            If AppGlobals.EndPoint IsNot Nothing Then
                pPolyline = New ESRI.ArcGIS.Geometry.Polyline
                pPolyline.FromPoint = AppGlobals.StartPoint
                pPolyline.ToPoint = AppGlobals.EndPoint
                If pPolyline IsNot Nothing Then
                    If pPolyline.Length > 0 Then
                        ET_DrawEnvironmenalPolyline(pPolyline, c_sETDisplayTypeObserver)
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox("Action on Click failed:" & ex.Message)
            ET_WriteLogEntry(ex.Message & ET_GetVerString, "ETS_DrawVisObserver.OnMouseDown", False)
        Finally
            ' Runs after every click, including the early exit for an off-surface point, releasing
            ' both the document and map references fetched here.
            ET_ReleaseObject(m_pMxDoc)
            ET_ReleaseObject(m_pMap)
        End Try

    End Sub

End Class

End Namespace
