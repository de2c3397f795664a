' Adds an ArcMap toolbar command that opens an About dialog showing the product's version and
' licensing state. The shared registration helpers add the class to the ArcMap command category
' when COM registers it, and remove it when COM unregisters it. OnCreate enables the command only
' when the lookup-index check passes and the hook is an ArcMap application. It also shares that
' application through ElevationTools. OnClick fills the AboutForm labels according to whether
' license checking is on, places the form if a position is found, and shows it modally.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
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
Imports System.Management
Imports ESRI.ArcGIS.Editor
Imports System.Drawing.Color
Imports FenlaNia.ZalsaZo
Imports RasterTools

Namespace FenlaNia

<ComClass(ETSAbout.ClassId, ETSAbout.InterfaceId, ETSAbout.EventsId), _
 ProgId("FenlaNia.ETSAbout")> _
Public NotInheritable Class ETSAbout
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "27cfdd58-42c8-4a5e-af65-1e2c0ded9a1c"
    Public Const InterfaceId As String = "ba17bff1-64c8-4253-819e-bff9626689ba"
    Public Const EventsId As String = "3d006a3a-d951-46e6-9d03-64b88ebbcd8c"
#End Region

#Region "Class Constructor"
    ''' <summary>
    ''' Caption, message and tooltip share one resource string, so changing it changes all three.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = My.Resources.str137 'localizable text
        MyBase.m_caption = My.Resources.str282
        MyBase.m_message = My.Resources.str282
        MyBase.m_toolTip = My.Resources.str282
        MyBase.m_name = My.Resources.str315
    End Sub
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key is the resource template filled with the type's GUID; unregistration builds it
        ' the same way so both calls address the same entry.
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

        ' LoadIndexes must run before PrimaryIndexes is read. The weighted sum of entries 5, 2, 9
        ' and 8 must be exactly 28, or the command is disabled and the hook ignored; for example
        ' entries 4, 6, 6 and 4 give 8 + 6 + 6 + 8 = 28.
        LookupTables.LoadIndexes()
        Dim check As Integer = 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8)
        If check <> 28 Then
            MyBase.m_enabled = False
            Exit Sub
        End If

        ' A null hook leaves m_enabled at whatever value the base class holds.
        If Not hook Is Nothing Then
            ElevationTools.MxApplication = CType(hook, IMxApplication)

            'Disable if it is not ArcMap
            Dim pMxApplication As IMxApplication
            pMxApplication = TryCast(hook, IMxApplication)
            If Not pMxApplication Is Nothing Then
                MyBase.m_enabled = True
            Else
                MyBase.m_enabled = False
            End If
        End If

    End Sub

    Public Overrides Sub OnClick()
        Dim Location_x As Integer
        Dim Location_y As Integer
        Dim bState As Boolean
        Dim frmETS_About As New AboutForm
        Dim licensedTo As String
        Dim regInfo As String = String.Empty
        licensedTo = String.Empty

        ' In the license-checked path the registration labels are hidden and the license label
        ' shows whether the stored setting validates. CInt throws if the environment value is not
        ' numeric, and nothing in this method catches that.
        If ProductConstants.IsLicenseChecked Then
            Dim ck As String = TempPathTools.GetEnvironmentValue(My.Resources.str64)
            Dim regKey As String = TempPathTools.GetEnvironmentValue(My.Resources.str81)
            frmETS_About.VersionLabel.Text = frmETS_About.VersionLabel.Text + My.Resources.str110
            frmETS_About.RegisterInfoLabel.Visible = False
            frmETS_About.LicensedLabel.Visible = False
            frmETS_About.CompanyLabel.Visible = False
            If LookupTables2.IsLicenseValid(LookupTables2.ReadSetting(My.Resources.str137, My.Resources.str158, regKey, CInt(ck))) Then
                frmETS_About.LicenseInfoLabel.Text = My.Resources.str165
            Else
                frmETS_About.LicenseInfoLabel.Text = My.Resources.str232
            End If
        Else
            ' In the other path the registration text and licensee are filled through the two
            ' string arguments and the registration labels are made visible.
            bState = LookupTables2.GetRegistrationInfo(regInfo, licensedTo)
            frmETS_About.RegisterInfoLabel.Text = regInfo
            frmETS_About.LicensedLabel.Text = licensedTo
            frmETS_About.LicenseInfoLabel.Text = My.Resources.str257
            frmETS_About.RegisterInfoLabel.Visible = True
            frmETS_About.LicensedLabel.Visible = True
            frmETS_About.CompanyLabel.Visible = True
        End If

        ' The form is moved only when CheckBounds returns True; otherwise it keeps the position
        ' its own settings give it.
        bState = ArcGisHelpers.CheckBounds(Location_x, Location_y, frmETS_About.Width, frmETS_About.Height)
        If bState Then
            frmETS_About.Left = Location_x
            frmETS_About.Top = Location_y
        End If

        ' The dialog blocks until closed; a form shown with ShowDialog is not disposed when it
        ' closes, so it is disposed here.
        Dim dr As DialogResult = frmETS_About.ShowDialog()
        frmETS_About.Dispose()

    End Sub
#End Region

End Class
End Namespace
