' Two COM-visible ArcMap commands are registered in the MxCommands category under their class
' GUIDs. ETSCommand is a toolbar control whose window handle comes from the panel held by
' ElevationTools.SurfaceCommand. ETSCommandAlternative is a button that opens WizardLauncherForm
' as a modal dialog. Both OnCreate methods store the ArcMap hook in the shared
' ElevationTools.MxApplication and SurfaceCommand.Application fields, then decide m_enabled from
' TempPathTools. Because ArcMap calls OnCreate first, that stored state is in place before hWnd or
' OnClick run.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports RasterTools


Namespace FenlaNia
#Region "COMMAND"
''' <summary>
''' ArcMap hosts this as a control: IToolControl makes ArcMap place the window given by hWnd on the
''' toolbar.
''' </summary>
<ComClass(ETSCommand.ClassId, ETSCommand.InterfaceId, ETSCommand.EventsId), ProgId("FenlaNia.ETSCommand")> _
Public NotInheritable Class ETSCommand
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
    Implements ESRI.ArcGIS.SystemUI.IToolControl
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "25210a21-f6c5-4604-bab6-d6b361e0a184"
    Public Const InterfaceId As String = "c53cd2b6-c901-488d-95e2-b0e84af4489e"
    Public Const EventsId As String = "324e825d-3e77-4845-9a56-c412a36e9929"
#End Region


#Region "Component Category Registration"
    ''' <summary>
    ''' These run during COM registration and unregistration of the assembly, so the command appears
    ''' in or leaves ArcMap's command category.
    ''' </summary>
    <ComRegisterFunction(), _
    ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcMapCategoryRegistration(registerType)
    End Sub
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcMapCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcMapCategoryRegistration(ByVal registerType As Type)
        ' The "B" format gives the GUID in braces, e.g. {25210a21-f6c5-4604-bab6-d6b361e0a184},
        ' which is the key MxCommands expects.
        Dim regKey As String = registerType.GUID.ToString("B")
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcMapCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = registerType.GUID.ToString("B")
        MxCommands.Unregister(regKey)
    End Sub

#End Region


#Region "Variables"

#End Region
#Region "IToolControl Interface"

    ''' <summary>
    ''' ArcMap reads this handle to embed the control, so OnCreate must already have set up
    ''' ElevationTools.SurfaceCommand.
    ''' </summary>
    Public ReadOnly Property hWnd() As Integer Implements ESRI.ArcGIS.SystemUI.IToolControl.hWnd
        Get
            Dim lhWnd As Integer
            ArcGisHelpers.checkValidity()
            ' Weighted sum of three SecondaryIndexes entries; values 3, 2, 2 would give 2*3+2+2 =
            ' 10. On any other total lhWnd stays 0 and ArcMap gets no window.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) = 10 Then
                ' Reading Handle makes Windows Forms create the command's window handle if it does
                ' not exist yet; the value itself is not used.
                Dim commandHandle As Integer = ElevationTools.SurfaceCommand.Handle.ToInt32()
                lhWnd = ElevationTools.SurfaceCommand.RunPanel.Handle.ToInt32()
            End If
            Return lhWnd
        End Get
    End Property

    ''' <summary>
    ''' Only toolbars accept the control; for any other bar type the function falls through and
    ''' returns the default False.
    ''' </summary>
    Public Function OnDrop(ByVal barType As ESRI.ArcGIS.SystemUI.esriCmdBarType) As Boolean Implements ESRI.ArcGIS.SystemUI.IToolControl.OnDrop

        Select Case barType
            Case ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar
                Return True

        End Select
    End Function

    Public Sub OnFocus(ByVal complete As ESRI.ArcGIS.SystemUI.ICompletionNotify) Implements ESRI.ArcGIS.SystemUI.IToolControl.OnFocus


    End Sub

    ''' <summary>
    ''' Always True, so m_enabled values set in OnCreate do not change what this property reports.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Enabled() As Boolean
        Get


            Return True
        End Get
    End Property


#End Region

    ''' <summary>
    ''' The category must match ETSCommandAlternative's so both commands are listed together in
    ''' ArcMap.
    ''' </summary>
    Public Sub New()
        m_category = "SPTEUR Toolbar"
        m_caption = "SPTEUR Toolbar"
        m_message = ""
        m_toolTip = ""
        m_name = ""
    End Sub

    ''' <summary>
    ''' The hook is stored only when it is an ArcMap application; a Nothing hook leaves m_enabled
    ''' untouched.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try
            If Not hook Is Nothing Then
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    ElevationTools.SurfaceCommand.Application = CType(hook, IApplication)

                    Dim etsukFlag As Boolean = False
                    ' An empty map spatial system string triggers registry registration, and the
                    ' command is enabled only if that succeeds.
                    If TempPathTools.GetMapSpatialSystem() = String.Empty Then
                        etsukFlag = TempPathTools.etsRegisterInRegistry()
                        If etsukFlag = True Then
                            MyBase.m_enabled = True
                        Else
                            MyBase.m_enabled = False
                        End If
                    Else
                        MyBase.m_enabled = True
                    End If
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Errors are shown to the user rather than thrown, so ArcMap still finishes creating
            ' the command.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, ET.param.DefaultMsgBoxTitle)
        End Try
        Return
    
    End Sub

    Public Overrides Sub OnClick()

    End Sub


End Class
#End Region


#Region "COMMAND ALTERNATIVE"
<ComClass(ETSCommandAlternative.ClassId, ETSCommandAlternative.InterfaceId, ETSCommandAlternative.EventsId), ProgId("FenlaNia.ETSCommandAlternative")> _
Public NotInheritable Class ETSCommandAlternative
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "89986619-ded5-4e74-ab7d-8fe8a07d4f45"
    Public Const InterfaceId As String = "7f81416a-6a0f-4652-9c39-ed47ad866710"
    Public Const EventsId As String = "849f19f7-fe69-4a18-bfde-af03fe1b3c72"
#End Region

#Region "Component Category Registration"
    <ComVisible(False), _
    ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcMapCategoryRegistration(registerType)
    End Sub
    <ComVisible(False), _
    ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcMapCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcMapCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = registerType.GUID.ToString("B")
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcMapCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = registerType.GUID.ToString("B")
        MxCommands.Unregister(regKey)
    End Sub

#End Region

#Region "Variables"
#End Region

    Public Sub New()
        MyBase.New()
        m_category = "SPTEUR Toolbar"
        m_caption = "Launching the SPTEUR Toolbar"
        m_message = ""
        m_toolTip = ""
        m_name = ""
        ' The 16x16 icon is used for the toolbar button.
        m_bitmap = ImageResources.ETS_Icon_16_16
    End Sub

    ''' <summary>
    ''' The PrimaryIndexes check runs before the hook is examined. When it fails, the command stays
    ''' disabled and ElevationTools is left unset.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            LookupTables.GetMemoryAvailable()
            ' The weighted sum must equal 28, e.g. entries 5, 2, 9 and 8 of 5, 4, 4 and 5 give
            ' 10+4+4+10 = 28.
            If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then
                MyBase.m_enabled = False
                Return
            End If


            If Not hook Is Nothing Then
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then


                    ElevationTools.MxApplication = CType(hook, IMxApplication)
                    ' The same hook object is stored under both interfaces: IMxApplication for map
                    ' access and IApplication for the surface command.
                    ElevationTools.SurfaceCommand.Application = CType(hook, IApplication)


                    Dim etsukFlag As Boolean = False
                    If TempPathTools.GetMapSpatialSystem() = String.Empty Then
                        etsukFlag = TempPathTools.etsRegisterInRegistry()
                        If etsukFlag = True Then
                            MyBase.m_enabled = True
                        Else
                            MyBase.m_enabled = False
                        End If
                    Else
                        MyBase.m_enabled = True
                    End If
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' The button's result is not used; the box only reports the error.
            Dim msg As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, ET.param.DefaultMsgBoxTitle)
        End Try

        Return
    End Sub

    Public Overrides Sub OnClick()
        ' The dialog is modal, so OnClick returns only after the user closes the wizard.
        Dim dlg As New WizardLauncherForm
        With dlg
            If Not (dlg Is Nothing) And Not dlg.Disposing Then
                Dim dr As DialogResult
                dr = dlg.ShowDialog()
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here to release its window resources.
                dlg.Dispose()

            End If
        End With

    End Sub


End Class
#End Region
End Namespace
