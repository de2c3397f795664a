' Hosts the surface-layer combo box owned by AppGlobals.ProfileOptions as an ArcMap toolbar
' control, and keeps that list and the open profile form in step with the map. OnCreate runs the
' same lookup-index check, captures the application, document and focus map, shares them through
' AppGlobals.ProfileOptions, and subscribes to document and active-view events. Every handler
' repopulates the combo through ProfileGenerator, and some also refresh the panel. When a document
' opens, profiles held by the profile form are reconciled with the map's layers by name and
' source. A profile whose layer is unchanged is kept. One whose source changed is removed, a
' renamed layer carries its profile over under the new name, and a profile whose layer has
' vanished is removed.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.System
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports System.Management
Imports ESRI.ArcGIS.Editor
Imports System.Drawing.Color
Imports FenlaNia.ZalsaZo
Imports RasterTools

Namespace FenlaNia

<ComClass(ETS_SurfaceLayerCombo.ClassId, ETS_SurfaceLayerCombo.InterfaceId, ETS_SurfaceLayerCombo.EventsId), _
 ProgId("FenlaNia.ETS_SurfaceLayerCombo")> _
Partial Public NotInheritable Class ETS_SurfaceLayerCombo
    Inherits BaseTool
    Implements ESRI.ArcGIS.SystemUI.IToolControl

#Region "COM GUIDs"
    Public Const ClassId As String = "BAB7CC82-A434-461a-AE3D-1A16DEDC2123"
    Public Const InterfaceId As String = "5BE1CB5B-787E-40ee-8EF1-E82A29C71893"
    Public Const EventsId As String = "4DE70DB3-2707-4478-99CD-711599AD04AC"
#End Region

    Private m_application As ESRI.ArcGIS.Framework.IApplication
    Private m_mxDocument As IMxDocument
    Private m_map As IMap
    ''' <summary>
    ''' Held in fields so the event interfaces that SetupDocumentEvents subscribes to stay
    ''' referenced by this tool for its lifetime.
    ''' </summary>
    Private m_docEvents As IDocumentEvents_Event
    Private m_mapEvents As IMapEvents_Event
    Private m_activeViewEvents As IActiveViewEvents_Event

#Region "Class Constructor"
    Public Sub New()
        MyBase.m_category = My.Resources.str137 'localizable text
        MyBase.m_caption = My.Resources.str76812
        MyBase.m_message = My.Resources.str76853
        MyBase.m_toolTip = My.Resources.str76853
        MyBase.m_name = My.Resources.str76928
        ' Help topic 1054 in the resource-named help file is the one shown for this tool.
        MyBase.m_helpID = 1054 '  HelpID
        MyBase.m_helpFile = My.Resources.str67616
    End Sub
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComVisible(False)> _
    <ComUnregisterFunction()> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(My.Resources.str1, registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(My.Resources.str1, registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

#Region "Overridden Class Methods"
    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overloads Overrides Sub OnCreate(ByVal hook As Object)

        ' Any failure is logged with the version string and swallowed, leaving m_enabled and the
        ' captured fields as far as they got before the exception.
        Try

            LookupTables.LoadIndexes()
            Dim check As Integer = 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8)
            ' The weighted sum of index entries 5, 2, 9 and 8 must equal 28, or the tool is
            ' disabled before any field or event is set up.
            If check <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                Dim pMxApplication As IMxApplication
                pMxApplication = TryCast(hook, IMxApplication)

                ' Order matters: m_map must be set before SetupDocumentEvents casts it for
                ' active-view events, and ProfileOptions needs the document before the panel is
                ' refreshed.
                If Not pMxApplication Is Nothing Then
                    m_application = CType(hook, ESRI.ArcGIS.Framework.IApplication)
                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    m_mxDocument = CType(m_application.Document, IMxDocument)
                    m_map = m_mxDocument.FocusMap
                    AppGlobals.ProfileOptions.MxDocument = m_mxDocument
                    SetupDocumentEvents()
                    ETS_RefreshProfilePanel()
                    AppGlobals.ProfileOptions.Application = CType(hook, ESRI.ArcGIS.Framework.IApplication)
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As System.Exception
            LogFile.ET_WriteLogEntry(ex.Message + ArcGisHelpers.ET_GetVerString, My.Resources.str76295, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only toolbars accept this control; for any other bar type the function falls through and
    ''' returns the Boolean default, False.
    ''' </summary>
    Public Function OnDrop(ByVal barType As esriCmdBarType) As Boolean Implements ESRI.ArcGIS.SystemUI.IToolControl.OnDrop
        If (barType = esriCmdBarType.esriCmdBarTypeToolbar) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Nothing is needed on focus, so the completion notifier is not used.
    ''' </summary>
    Public Sub OnFocus(ByVal complete As ESRI.ArcGIS.SystemUI.ICompletionNotify) Implements ESRI.ArcGIS.SystemUI.IToolControl.OnFocus
    End Sub

    ''' <summary>
    ''' ArcMap embeds the window whose handle is returned here, which is the layer combo inside
    ''' ProfileOptions rather than ProfileOptions itself.
    ''' </summary>
    Public ReadOnly Property hWnd() As Integer Implements ESRI.ArcGIS.SystemUI.IToolControl.hWnd

        Get
            Dim optionsHandle As Integer
            optionsHandle = (AppGlobals.ProfileOptions.Handle.ToInt32)
            Return AppGlobals.ProfileOptions.LayerComboBox.Handle.ToInt32
        End Get

    End Property

#End Region
    ''' <summary>
    ''' Reports True unconditionally, so the m_enabled values set in OnCreate do not change what
    ''' this property returns.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True

        End Get
    End Property

    ''' <summary>
    ''' Runs on NewDocument; any failure is shown in a message box and logged.
    ''' </summary>
    Private Sub ETS_SurfaceLayerCombo_Load()
        Try

            Dim bPopulated As Boolean = ProfileGenerator.ETS_PopulateSurfaceLayersCombo(AppGlobals.ProfileOptions)

        Catch ex As System.Exception
            MsgBox(My.Resources.str67979 + ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message + ArcGisHelpers.ET_GetVerString, My.Resources.str67735, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on OpenDocument: it repopulates the combo, then reconciles the profile form's profiles
    ''' with the newly opened map's layers.
    ''' </summary>
    Private Sub ETS_SurfaceLayerCombo_Activate()

        Try

            Dim bPopulated As Boolean = ProfileGenerator.ETS_PopulateSurfaceLayersCombo(AppGlobals.ProfileOptions)

            Dim aApp As ESRI.ArcGIS.Framework.IApplication = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            Dim pMxDoc As IMxDocument
            pMxDoc = CType(aApp.Document, IMxDocument)
            Dim currMap As IMap = pMxDoc.FocusMap

            ' Reconciliation only happens while the profile form exists and has not been disposed;
            ' otherwise only the combo is refreshed.
            If AppGlobals.ProfileForm IsNot Nothing AndAlso AppGlobals.ProfileForm.IsDisposed = False Then
                'Determine if a layer has been renamed or deleted from the map, or added to the map since last run.
                ' Deal with new layer ids or source paths
                'Deletion of layer or source removes entry from colProfiles collection

                'Get dictionary of layers currently in map

                Dim cMap As Dictionary(Of String, String) = ProfileGenerator.ETS_GetMapLayers()
                ' Deal with different names and similar ids.

                Dim currMapLayer As String
                ' A separate name-to-source snapshot is built first, so the loop below can remove
                ' and re-add items in ColProfiles without altering the collection it iterates. The
                ' first item seen for a name wins, and items that are not Profile, pInter or
                ' pPoint are skipped.
                Dim cMapProf As New Dictionary(Of String, String)

                For Each cItem As Object In AppGlobals.ProfileForm.cControl.ColProfiles

                    If TypeOf (cItem) Is Profile Then
                        Dim cProfile As Profile = CType(cItem, Profile)
                        ' Profile added to list only once
                        If cMapProf.ContainsKey(cProfile.Name) Then
                            Continue For
                        Else : cMapProf.Add(cProfile.Name, cProfile.Source)
                            Continue For
                        End If
                    End If 'If Profile
                    If TypeOf cItem Is pInter Then
                        Dim cProfile As pInter
                        cProfile = CType(cItem, pInter)
                        If cMapProf.ContainsKey(cProfile.Name) Then
                            Continue For
                        Else : cMapProf.Add(cProfile.Name, cProfile.Source)
                            Continue For
                        End If
                    End If 'If pInter
                    If TypeOf cItem Is pPoint Then
                        Dim cProfile As pPoint
                        cProfile = CType(cItem, pPoint)
                        If cMapProf.ContainsKey(cProfile.Name) Then
                            Continue For
                        Else : cMapProf.Add(cProfile.Name, cProfile.Source)
                            Continue For
                        End If
                    End If 'pPts
                Next


                ' Each snapshot entry takes one of four paths. Same name and same source is kept.
                ' Same name with a new source is removed. A new name with the same source is
                ' renamed, and when neither name nor source is found the entry is removed.
                For Each m As KeyValuePair(Of String, String) In cMapProf

                    currMapLayer = m.Key

                    If cMap.ContainsKey(currMapLayer) Then
                        Dim currLayerSource As String = m.Value
                        Dim mapLayerSource As String = cMap(currMapLayer)
                        If mapLayerSource = currLayerSource Then
                            Continue For
                        Else
                            ' The layer keeps its name but now points at another source, so the
                            ' old profile is dropped; GoTo 100 jumps to the end of this loop body
                            ' and continues with the next entry.
                            Dim bRemoved As Boolean = AppGlobals.ProfileForm.removeProfile(currMapLayer, True)
                            If bRemoved = True Then AppGlobals.ProfileForm.Activate()
                            GoTo 100
                            'Remove profile - layer source has changed.
                        End If
                    Else
                        'Deal with name change
                        If cMap.ContainsValue(m.Value) Then
                            Dim newLayerName As String = String.Empty
                            For Each nItems As KeyValuePair(Of String, String) In cMap
                                If nItems.Value = m.Value Then
                                    newLayerName = nItems.Key
                                    Exit For
                                End If
                            Next
                            If newLayerName <> String.Empty Then
                                ' ColProfiles and ColSymbology are keyed by name, so each renamed
                                ' item is removed and re-added under its new key, while colNames
                                ' entries are changed in place.
                                Dim profileItem As Object = AppGlobals.ProfileForm.cControl.ColProfiles.Item(m.Key)
                                Dim renamedProfile As Profile
                                Dim nameEntry As layerDef
                                Dim symbology As profileSymbology
                                If TypeOf (profileItem) Is Profile Then
                                    renamedProfile = CType(profileItem, Profile)
                                    renamedProfile.Name = newLayerName
                                    'Need to delete old profile from collection and add new-
                                    AppGlobals.ProfileForm.cControl.ColProfiles.Remove(m.Key)
                                    AppGlobals.ProfileForm.cControl.ColProfiles.Add(renamedProfile, renamedProfile.Name)
                                    For Each nameEntry In AppGlobals.ProfileForm.cControl.colNames
                                        If nameEntry.pName = m.Key Then
                                            nameEntry.pName = newLayerName
                                        End If
                                    Next
                                    If AppGlobals.ProfileForm.cControl.ColSymbology.Contains(m.Key) = True Then
                                        symbology = CType(AppGlobals.ProfileForm.cControl.ColSymbology(m.Key), profileSymbology)
                                        symbology.Name = newLayerName
                                        AppGlobals.ProfileForm.cControl.ColSymbology.Remove(m.Key)
                                        AppGlobals.ProfileForm.cControl.ColSymbology.Add(symbology, symbology.Name)
                                    End If
                                    ' In the Profile case, intersection and point profiles whose
                                    ' Surface named the old layer are repointed to the new name.
                                    For Each cObject In AppGlobals.ProfileForm.cControl.ColProfiles
                                        If TypeOf cObject Is pInter Then
                                            Dim interProfile As pInter = CType(cObject, pInter)
                                            If interProfile.Surface = m.Key Then interProfile.Surface = newLayerName
                                        ElseIf TypeOf cObject Is pPoint Then
                                            Dim pointProfile As pPoint = CType(cObject, pPoint)
                                            If pointProfile.Surface = m.Key Then pointProfile.Surface = newLayerName
                                        End If
                                    Next
                                    AppGlobals.ProfileForm.Activate()
                                ElseIf TypeOf profileItem Is pInter Then
                                    Dim pProf As pInter = TryCast(profileItem, pInter)
                                    pProf.Name = newLayerName
                                    'Need to delete old profile from collection and add new-
                                    AppGlobals.ProfileForm.cControl.ColProfiles.Remove(m.Key)
                                    AppGlobals.ProfileForm.cControl.ColProfiles.Add(pProf, pProf.Name)
                                    For Each cNames As layerDef In AppGlobals.ProfileForm.cControl.colNames
                                        If cNames.pName = m.Key Then
                                            cNames.pName = newLayerName
                                        End If
                                    Next
                                    If AppGlobals.ProfileForm.cControl.ColSymbology.Contains(m.Key) = True Then
                                        symbology = CType(AppGlobals.ProfileForm.cControl.ColSymbology(m.Key), profileSymbology)
                                        symbology.Name = newLayerName
                                        AppGlobals.ProfileForm.cControl.ColSymbology.Remove(m.Key)
                                        AppGlobals.ProfileForm.cControl.ColSymbology.Add(symbology, symbology.Name)
                                    End If
                                    AppGlobals.ProfileForm.Activate()

                                ElseIf TypeOf (profileItem) Is pPoint Then
                                    Dim pProf As pPoint = TryCast(profileItem, pPoint)
                                    pProf.Name = newLayerName
                                    'Need to delete old profile from collection and add new-
                                    AppGlobals.ProfileForm.cControl.ColProfiles.Remove(m.Key)
                                    AppGlobals.ProfileForm.cControl.ColProfiles.Add(pProf, pProf.Name)
                                    For Each cNames As layerDef In AppGlobals.ProfileForm.cControl.colNames
                                        If cNames.pName = m.Key Then
                                            cNames.pName = newLayerName
                                        End If
                                    Next
                                    If AppGlobals.ProfileForm.cControl.ColSymbology.Contains(m.Key) = True Then
                                        symbology = CType(AppGlobals.ProfileForm.cControl.ColSymbology(m.Key), profileSymbology)
                                        symbology.Name = newLayerName
                                        AppGlobals.ProfileForm.cControl.ColSymbology.Remove(m.Key)
                                        AppGlobals.ProfileForm.cControl.ColSymbology.Add(symbology, symbology.Name)
                                    End If
                                    AppGlobals.ProfileForm.Activate()
                                End If

                            End If
                        Else
                            ' Neither the name nor the source exists in the map any more, so the
                            ' profile is removed.
                            Dim bRemoved As Boolean = AppGlobals.ProfileForm.removeProfile(m.Key, True)
                            If bRemoved = True Then AppGlobals.ProfileForm.Activate()
                        End If

                    End If
100:


                Next
            End If


        Catch ex As System.Exception
            ' Failures here are only logged; unlike the other handlers, no message box is shown.
            LogFile.ET_WriteLogEntry(ex.Message + ArcGisHelpers.ET_GetVerString, My.Resources.str76356, False)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on ItemAdded; the added item itself is not inspected.
    ''' </summary>
    Private Sub ETS_SurfaceLayerCombo_Load_AfterItemAdded(ByVal Artifact As Object)
        Try

            Dim bPopulated As Boolean = ProfileGenerator.ETS_PopulateSurfaceLayersCombo(AppGlobals.ProfileOptions)

        Catch ex As System.Exception
            MsgBox(My.Resources.str67979 + ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message + ArcGisHelpers.ET_GetVerString, My.Resources.str76443, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on ItemDeleted. When the deleted item is a layer and the profile form is open, the
    ''' profile with that layer's name is removed; other items only trigger a repopulate.
    ''' </summary>
    Private Sub ETS_SurfaceLayerCombo_Load_AfterlayerDeleted(ByVal Artifact As Object)
        Try
            Dim bPopulated As Boolean = ProfileGenerator.ETS_PopulateSurfaceLayersCombo(AppGlobals.ProfileOptions)
            If TypeOf (Artifact) Is ILayer Then
                If AppGlobals.ProfileForm IsNot Nothing AndAlso AppGlobals.ProfileForm.IsDisposed = False Then

                    Dim bRemoved As Boolean
                    Dim deletedLayer As ILayer = CType(Artifact, ILayer)
                    bRemoved = AppGlobals.ProfileForm.removeProfile(deletedLayer.Name, True)


                    If bRemoved = True Then AppGlobals.ProfileForm.Activate()
                End If
            End If

        Catch ex As System.Exception
            MsgBox(My.Resources.str67979 + ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message + ArcGisHelpers.ET_GetVerString, My.Resources.str76518, False)
        End Try
    End Sub

    ''' <summary>
    ''' Also subscribed to ItemDeleted, so each deletion repopulates the combo twice, once here and
    ''' once in the handler above; this one also refreshes the panel.
    ''' </summary>
    Private Sub ETS_SurfaceLayerCombo_Activate_AfterItemDeleted()
        Try

            Dim bPopulated As Boolean = ProfileGenerator.ETS_PopulateSurfaceLayersCombo(AppGlobals.ProfileOptions)

            ETS_RefreshProfilePanel()


        Catch ex As System.Exception
            MsgBox(My.Resources.str67979 + ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message + ArcGisHelpers.ET_GetVerString, My.Resources.str76597, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on ContentsChanged and refreshes the panel after repopulating the combo.
    ''' </summary>
    Private Sub ETS_SurfaceLayerCombo_ContentsChanged()
        Try

            Dim bPopulated As Boolean = ProfileGenerator.ETS_PopulateSurfaceLayersCombo(AppGlobals.ProfileOptions)

            ETS_RefreshProfilePanel()


        Catch ex As System.Exception
            MsgBox(My.Resources.str67979 + ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message + ArcGisHelpers.ET_GetVerString, My.Resources.str76668, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on FocusMapChanged and refreshes the panel after repopulating the combo.
    ''' </summary>
    Private Sub ETS_SurfaceLayerCombo_FocusMapChanged()
        Try

            Dim bPopulated As Boolean = ProfileGenerator.ETS_PopulateSurfaceLayersCombo(AppGlobals.ProfileOptions)

            ETS_RefreshProfilePanel()


        Catch ex As System.Exception
            MsgBox(My.Resources.str67979 + ex.Message)
            LogFile.ET_WriteLogEntry(ex.Message + ArcGisHelpers.ET_GetVerString, My.Resources.str76741, False)
        End Try
    End Sub

    ' The document's and the focus map's events keep the surface list current.
    Private Sub SetupDocumentEvents()
        m_docEvents = CType(m_mxDocument, IDocumentEvents_Event)
        AddHandler m_docEvents.NewDocument, AddressOf ETS_SurfaceLayerCombo_Load
        AddHandler m_docEvents.OpenDocument, AddressOf ETS_SurfaceLayerCombo_Activate
        ' Active-view events come from the focus map captured in OnCreate, so these subscriptions
        ' stay on that map object even after the focus map changes.
        m_activeViewEvents = CType(m_map, IActiveViewEvents_Event)
        AddHandler m_activeViewEvents.ItemAdded, AddressOf ETS_SurfaceLayerCombo_Load_AfterItemAdded
        AddHandler m_activeViewEvents.ItemDeleted, AddressOf ETS_SurfaceLayerCombo_Load_AfterlayerDeleted
        AddHandler m_activeViewEvents.ItemDeleted, AddressOf ETS_SurfaceLayerCombo_Activate_AfterItemDeleted
        AddHandler m_activeViewEvents.ContentsChanged, AddressOf ETS_SurfaceLayerCombo_ContentsChanged
        AddHandler m_activeViewEvents.FocusMapChanged, AddressOf ETS_SurfaceLayerCombo_FocusMapChanged
    End Sub

    ' Redraws the panel that holds the surface combo.
    Private Sub ETS_RefreshProfilePanel()
        AppGlobals.ProfileOptions.Refresh()
    End Sub

End Class

End Namespace
