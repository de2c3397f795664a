' Hosts the shared raster picker's combo box as a toolbar control in ArcMap and keeps its list of
' hydrologic layers current. OnCreate hands the ArcMap document to AppGlobals.RasterPicker. It
' then subscribes to the document's new and open events, the active view's focus-map change, and
' the focus map's item added, item deleted, contents changed and focus-map events. Every one of
' those handlers refills the combo through ProfileGenerator.PRIVALIN_PopulateHydroCombo with that
' same picker. The document-level handlers also move the map subscriptions to whichever map is now
' in focus, while the tool itself ignores clicks and mouse moves.
Imports System.Runtime.InteropServices
Imports stdole
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports System.Configuration.Install
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports RasterTools

Namespace FenlaNia
<ProgId("FenlaNia.PRIVALIN_HydroLayerCombo"), ComClass(PRIVALIN_HydroLayerCombo.ClassId, PRIVALIN_HydroLayerCombo.InterfaceId, PRIVALIN_HydroLayerCombo.EventsId)> _
Partial Public NotInheritable Class PRIVALIN_HydroLayerCombo
    Inherits BaseTool
    Implements IToolControl

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "a3e31c02-b62f-4365-bafc-39780b1953e8"
    Public Const InterfaceId As String = "1a17d553-3fb0-4ef2-945a-2bfe6b4ee5cb"
    Public Const EventsId As String = "89004f46-ed45-4520-a629-090fd610231d"
#End Region
    Private m_application As IApplication
    Private m_mxDocument As IMxDocument
    Private m_map As IMap
    ''' <summary>
    ''' Keeps the document's event interface, which the new-document and open-document handlers are
    ''' attached to.
    ''' </summary>
    Private m_docEvents As IDocumentEvents_Event
    Private m_mapEvents As IMapEvents_Event
    ''' <summary>
    ''' Holds the focus map, cast to its active-view event interface, whose handlers are currently
    ''' attached; PRIVALIN_RegisterMapEvents detaches from it before attaching to the next map, so
    ''' it must always name the map that really carries the handlers.
    ''' </summary>
    Private m_activeViewEvents As IActiveViewEvents_Event


    ''' <summary>
    ''' Sets the category, captions, name and help entry that ArcMap shows for the control.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_category = "Surface"
        m_caption = "UserInterface Hydrologic Controls"
        m_message = "UserInterface Hydrologic Controls"
        m_toolTip = "UserInterface Hydrologic Controls"
        m_name = "UserInterface Hydrologic Controls"
        m_helpID = 1054
        m_helpFile = "Surface.chm"
        'bitmap cannot be set here
    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        PRIVALIN_HydroLayerCombo_Register(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        PRIVALIN_HydroLayerCombo_Unregister(registerType)
    End Sub

    ''' <summary>
    ''' Builds the CLSID key from the type's GUID, doubling the braces in the format string so they
    ''' come out literal, e.g. HKEY_CLASSES_ROOT\CLSID\{a3e31c02-b62f-4365-bafc-39780b1953e8}, and
    ''' registers it in the ArcMap commands category.
    ''' </summary>
    Private Shared Sub PRIVALIN_HydroLayerCombo_Register(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    ''' <summary>
    ''' Removes the same key from the ArcMap commands category when the assembly is unregistered.
    ''' </summary>
    Private Shared Sub PRIVALIN_HydroLayerCombo_Unregister(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region
    ' this overrides the MxCommand methode
    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try

            ' PRIVALIN_CheckRegistry must run before PrimaryIndexes is read; unless 2*[5] + [2] +
            ' [9] + 2*[8] equals 28 the control is disabled and no event is wired.
            Call LookupTables.PRIVALIN_CheckRegistry()
            If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' With no hook there is no application to bind to, so nothing is wired.
            If hook Is Nothing Then
                Exit Sub
            End If

            If TypeOf hook Is IMxApplication Then
                ElevationTools.MxApplication = CType(hook, IMxApplication)
                ' The document is stored before the two registration calls because both read
                ' m_mxDocument; the picker receives the same document here and the application
                ' afterwards.
                m_mxDocument = CType(CType(hook, IApplication).Document, IMxDocument)
                AppGlobals.RasterPicker.MxDocument = m_mxDocument
                Call PRIVALIN_RegisterDocumentEvents()

                ' Attaches to the map in focus at start-up; later re-registrations come from the
                ' document and focus-change handlers.
                Call PRIVALIN_RegisterMapEvents()
                AppGlobals.RasterPicker.ArcApplication = CType(hook, IApplication)

            Else : MyBase.m_enabled = False
                Exit Sub
            End If

        Catch ex As Exception
            ' Failures are only logged, so any handlers attached before the exception stay
            ' attached.
            Dim el As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "PRIVALIN_DefineOutputDirectory", False)
        End Try
    End Sub

    '' this should return the handle of the window held by the control.
    Public ReadOnly Property hWnd() As Integer Implements IToolControl.hWnd
        Get
            Dim pickerHandle As Integer
            Dim comboHandle As Integer
            ' ArcMap embeds the window whose handle is returned; it is the picker's combo box
            ' handle, not the picker's own.
            pickerHandle = AppGlobals.RasterPicker.Handle.ToInt32
            comboHandle = AppGlobals.RasterPicker.RasterComboBox.Handle.ToInt32
            Return comboHandle
        End Get
    End Property
    '
    Public Function OnDrop(ByVal barType As ESRI.ArcGIS.SystemUI.esriCmdBarType) As Boolean Implements IToolControl.OnDrop
        ' Only toolbars accept the control; menus and every other bar type refuse the drop.
        Select Case barType
            Case ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar
                Return True  ' can be dropped on toolbar
            Case Else
                Return False ' no other type allowed
        End Select
    End Function

    Public Sub OnFocus(ByVal complete As SystemUI.ICompletionNotify) Implements IToolControl.OnFocus
    End Sub

    ''' <summary>
    ''' The combo host is always reported enabled.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Clicks and mouse actions do nothing here; user input goes to the embedded combo box.
    ''' </summary>
    Public Overrides Sub OnClick()
    End Sub
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
    ''' <summary>Repopulates the hydrologic layer combo</summary>
    Private Sub Active_View_Events_FocusMapChanged()
        ' Fired by the focus map's own FocusMapChanged event; unlike
        ' Active_View_event_FocusMapChanged it only refills the combo and leaves the map
        ' subscriptions where they are.
        Try
            Dim PopHydLayers As Boolean
            PopHydLayers = ProfileGenerator.PRIVALIN_PopulateHydroCombo(AppGlobals.RasterPicker)
        Catch ex As Exception
            Dim el As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "PRIVALIN_CommonSurface_App", False)
        End Try
    End Sub
    Private Sub Active_View_Events_ContentsChanged()
        Try
            Dim PopHydLayers As Boolean
            PopHydLayers = ProfileGenerator.PRIVALIN_PopulateHydroCombo(AppGlobals.RasterPicker)
        Catch ex As Exception
            ' Errors while refilling after a contents change are shown to the user in a message
            ' box rather than written to the log.
            Dim dmsg As MsgBoxResult = MsgBox(Err.Description & "Populate Hydrologic Combo Bowel Error")
        End Try
    End Sub

    ''' <summary>
    ''' Adding or deleting a layer in the focus map changes which hydrologic layers exist, so both
    ''' handlers rebuild the list.
    ''' </summary>
    Private Sub Active_View_Events_ItemAdded(ByVal obj As Object)
        Try
            Dim popHydLyr As Boolean
            popHydLyr = ProfileGenerator.PRIVALIN_PopulateHydroCombo(AppGlobals.RasterPicker)
        Catch ex As Exception
            MsgBox(Err.Description & "Populate Hydrologic Combo Added Event Bowel Error")
        End Try
    End Sub
    Private Sub Active_View_Events_ItemDeleted(ByVal obj As Object)
        Try
            Dim PopHydLayers As Boolean
            PopHydLayers = ProfileGenerator.PRIVALIN_PopulateHydroCombo(AppGlobals.RasterPicker)
        Catch ex As Exception
            Dim dmsg As MsgBoxResult = MsgBox(Err.Description & "Populate Hydrologic Combo Removed Event Bowel Error")
        End Try
    End Sub
    ''' <summary>
    ''' Attached to the document's active view; when another map gains focus the combo is refilled
    ''' and the map-level handlers move from the old focus map to the new one.
    ''' </summary>
    Private Sub Active_View_event_FocusMapChanged()
        Try
            Dim bPopHydLayers As Boolean
            bPopHydLayers = ProfileGenerator.PRIVALIN_PopulateHydroCombo(AppGlobals.RasterPicker)
            Call PRIVALIN_RegisterMapEvents()
        Catch ex As Exception
            Dim dmsg As MsgBoxResult = MsgBox("Populate Hydrologic Combo Bowel Fault" & ex.Message)
            Dim el As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "PRIVALIN_SurfPanel", False)
        End Try
    End Sub
    ''' <summary>
    ''' A new or opened document brings a different focus map, so after refilling the combo the map
    ''' subscriptions are re-pointed at it.
    ''' </summary>
    Private Sub Doc_Events_NewDocument()
        Try
            Dim PopHydLayers As Boolean
            PopHydLayers = ProfileGenerator.PRIVALIN_PopulateHydroCombo(AppGlobals.RasterPicker)
            Call PRIVALIN_RegisterMapEvents()
        Catch ex As Exception
            MsgBox("Populate Hydrologic Combo Bowel Fault" & ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "PRIVALIN_SurfPanel NewDocument", False)
        End Try
    End Sub
    Private Sub Doc_Events_OpenDocument()
        Try
            Dim PopHydLayers As Boolean
            PopHydLayers = ProfileGenerator.PRIVALIN_PopulateHydroCombo(AppGlobals.RasterPicker)
            Call PRIVALIN_RegisterMapEvents()
        Catch ex As Exception
            Dim dmsg As MsgBoxResult = MsgBox("Populate Hydrologic Combo Bowel Fault" & ex.Message)
            Dim el As Boolean = LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "PRIVALIN_SurfPanel OpenDocument", False)
        End Try
    End Sub

    ' The document's events, and its view's change of focus map, refill the combo.
    Private Sub PRIVALIN_RegisterDocumentEvents()
        m_docEvents = CType(m_mxDocument, IDocumentEvents_Event)
        AddHandler m_docEvents.NewDocument, AddressOf Doc_Events_NewDocument
        AddHandler m_docEvents.OpenDocument, AddressOf Doc_Events_OpenDocument
        AddHandler CType(m_mxDocument.ActiveView, IActiveViewEvents_Event).FocusMapChanged, AddressOf Active_View_event_FocusMapChanged
    End Sub

    ' The focus map's events, moved from the map that had the focus to the one that has it now.
    Private Sub PRIVALIN_RegisterMapEvents()
        ' Skipped on the first call, when no map is subscribed yet; later it detaches the previous
        ' map, so re-registering on the same map does not attach the handlers a second time.
        If m_activeViewEvents IsNot Nothing Then
            RemoveHandler m_activeViewEvents.ItemAdded, AddressOf Active_View_Events_ItemAdded
            RemoveHandler m_activeViewEvents.ItemDeleted, AddressOf Active_View_Events_ItemDeleted
            RemoveHandler m_activeViewEvents.ContentsChanged, AddressOf Active_View_Events_ContentsChanged
            RemoveHandler m_activeViewEvents.FocusMapChanged, AddressOf Active_View_Events_FocusMapChanged
        End If
        ' FocusMap is read fresh on each call, so the subscriptions follow whichever map is in
        ' focus now.
        m_map = m_mxDocument.FocusMap
        m_activeViewEvents = CType(m_map, IActiveViewEvents_Event)
        AddHandler m_activeViewEvents.ItemAdded, AddressOf Active_View_Events_ItemAdded
        AddHandler m_activeViewEvents.ItemDeleted, AddressOf Active_View_Events_ItemDeleted
        AddHandler m_activeViewEvents.ContentsChanged, AddressOf Active_View_Events_ContentsChanged
        AddHandler m_activeViewEvents.FocusMapChanged, AddressOf Active_View_Events_FocusMapChanged
    End Sub

End Class
End Namespace
