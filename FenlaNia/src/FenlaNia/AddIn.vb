' Defines an ArcMap settings command and the toolbar that hosts it, both exposed to COM so ArcMap
' can find them by ProgId. When the assembly is registered for COM, each class's CLSID key is
' added to ArcMap's command or command-bar category. When ArcMap creates the command, it first
' checks a weighted sum over RasterTools.LookupTables.PrimaryIndexes, then stores the hook in
' RasterTools.ElevationTools.MxApplication and enables itself only for an ArcMap application.
' Clicking the command shows a RasterTools.ResultForm modally. The toolbar lists this command, a
' delete-selection command and the FenlaNia_Tools tools by ProgId, in display order.
Option Explicit On 
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports System.Runtime.InteropServices

Namespace FenlaNia
    ''' <summary>
    ''' The ProgId here is the exact string the toolbar passes to AddItem, so renaming it means
    ''' changing that call too; ComClass takes the three GUID constants below as its COM identity.
    ''' </summary>
    <ProgId("FenlaNia.ETSSettings"), ComClass(ETSSettings.ClassId, ETSSettings.InterfaceId, ETSSettings.EventsId)> _
    Public NotInheritable Class ETSSettings
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "e88961e9-42d5-4931-b11a-958b375a5902"
        Public Const InterfaceId As String = "2b1c14df-0163-49b9-9d5d-9dd1d4529a46"
        Public Const EventsId As String = "cb429a14-e775-44a8-85bf-9e45ac8a91f5"
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Runs when the assembly is registered for COM, for example by regasm, and adds the class
        ''' to ArcMap's command category.
        ''' </summary>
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
            ' The doubled braces in the format string are literal braces, so the ClassId above
            ' yields HKEY_CLASSES_ROOT\CLSID\{e88961e9-42d5-4931-b11a-958b375a5902}.
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ' Registering under MxCommands is what makes ArcMap list this class as a command; the
            ' toolbar class uses MxCommandBars instead.
            MxCommands.Register(regKey)

        End Sub
        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ' Removes the category entry for the same key, so registration and unregistration must
            ' build the key string identically.
            MxCommands.Unregister(regKey)

        End Sub

#End Region
#End Region

        Public Sub New()
            MyBase.New()

            MyBase.m_category = "FenlaNia" 'localizable text
            MyBase.m_caption = "FenlaNia Settings"  'localizable text
            MyBase.m_message = "FenlaNia Settings"  'localizable text 
            MyBase.m_toolTip = "FenlaNia Settings" 'localizable text 
            MyBase.m_name = "ETSSettings" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            ' Frame verification
            Dim objCount As Integer
            RasterTools.LookupTables.GetFrame()
            ' Entries 5 and 8 count twice and entries 2 and 9 once; for example 2*4 + 6 + 6 + 2*4
            ' = 28 passes, while any other total disables the command and returns before the hook
            ' is stored.
            objCount = 2 * RasterTools.LookupTables.PrimaryIndexes(5) + RasterTools.LookupTables.PrimaryIndexes(2) + RasterTools.LookupTables.PrimaryIndexes(9) + 2 * RasterTools.LookupTables.PrimaryIndexes(8)
            If objCount = 28 Then
            Else
                m_enabled = False
                Exit Sub
            End If

            ' With a Nothing hook nothing is stored, and m_enabled keeps whatever value it already
            ' had.
            If Not hook Is Nothing Then
                ' The hook is stored in the shared ElevationTools.MxApplication even when it turns
                ' out not to be an ArcMap application.
                RasterTools.ElevationTools.MxApplication = hook
                Dim pMxApp As ESRI.ArcGIS.ArcMapUI.IMxApplication = TryCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                ' The loop body runs at most once: a failed cast jumps to lEnabled and disables
                ' the command; otherwise the command is enabled and the method returns before
                ' reaching the label.
                While pMxApp Is Nothing
                    GoTo lEnabled
                End While
                m_enabled = True
                Return
lEnabled:
                m_enabled = False
            End If
        End Sub

        Public Overrides Sub OnClick()
            ' A new form is built on each click and disposed after the modal dialog closes, so no
            ' form instance outlives the click.
            Dim pFrmSettings As New RasterTools.ResultForm
            If (Not pFrmSettings Is Nothing) And pFrmSettings.IsDisposed = False Then
                Dim res As DialogResult = pFrmSettings.ShowDialog
            End If
            pFrmSettings.Dispose()

        End Sub

    End Class

    ''' <summary>
    ''' The toolbar's ProgId and its Name property identify it to ArcMap separately; both are fixed
    ''' strings.
    ''' </summary>
    <ComClass(FenlaNiaToolbar3.ClassId, FenlaNiaToolbar3.InterfaceId, FenlaNiaToolbar3.EventsId)> _
<ProgId("FenlaNia.FenlaNiaToolbar3")> _
    Public NotInheritable Class FenlaNiaToolbar3
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseToolbar


#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "fed437a1-27fd-4249-9591-220da72a719c"
        Public Const InterfaceId As String = "ca5faad5-cad2-45d5-b320-70d8efed6e30"
        Public Const EventsId As String = "dbf13d04-f51c-44c6-aeeb-84930244264a"
#End Region

        Public Sub New()
            MyBase.New()
            ' Items are added by ProgId in display order; each name must match a registered
            ' command ProgId, such as the one declared on ETSSettings.
            MyBase.AddItem("FenlaNia.ETSSettings")
            MyBase.AddItem("esriEditorExt.DeleteSelectionCommand")
            ' BeginGroup makes the next added item start a new group, which ArcMap draws with a
            ' separator before it.
            MyBase.BeginGroup() 'Separator

            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolM2L")
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolL2P")
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolMoveLine")
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolMoveVertex")
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolSmooth")

            ' No BeginGroup comes before this line, so the elevation tools sit in the same group
            ' as the line-editing tools above.
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolLevel")
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolModLevel")
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolSpotElev")
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolInsertElev")
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolInterpolElev")
            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolInterpolLevel")
            MyBase.BeginGroup() 'Separator

            MyBase.AddItem("FenlaNia_Tools.FenlaNiaToolConvert2Text")
            MyBase.BeginGroup() 'Separator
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
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ' Registers the toolbar under MxCommandBars rather than MxCommands, so ArcMap offers
            ' it as a toolbar.
            MxCommandBars.Register(regKey)

        End Sub
        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommandBars.Unregister(regKey)

        End Sub

#End Region
#End Region

        Public Overrides ReadOnly Property Caption() As String
            Get
                Caption = "FenlaNia" 'localizable text 
            End Get
        End Property
        ''' <summary>
        ''' Name is the unique, non-localized identifier and is separate from the localized Caption
        ''' shown to users.
        ''' </summary>
        Public Overrides ReadOnly Property Name() As String
            Get
                Name = "FenlaNiaToolbar3"  'unique id, non-localizable 
            End Get
        End Property

    End Class
End Namespace
