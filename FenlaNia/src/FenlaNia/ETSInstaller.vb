Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Resources
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Windows.Forms

Imports ETSCommonApp
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' RunInstaller(True) lets installer tools find this class and call Install and Uninstall.
''' </summary>
<RunInstaller(True)> _
Public Class ETSInstaller
	Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "


	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	'Installer overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Component Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  Do not modify it
	'using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

	Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
		MyBase.Install(stateSaver)

        ' RegisterAssembly also runs each class's ComRegisterFunction, which adds the commands,
        ' menu and toolbar to the host's categories. SetCodeBase records the assembly path so COM
        ' can load it from where it is installed.
        Dim arcMapRegistration As New System.Runtime.InteropServices.RegistrationServices

        'Register the assembly
        Dim doNetRegSuccess As Boolean = arcMapRegistration.RegisterAssembly(Me.GetType.Assembly, AssemblyRegistrationFlags.SetCodeBase)

        'copy the .rra and .reg files to ArcGIS\bin directory using the regforinstall.exe program.
        Dim commMgr As String = ArcGisHelpers.GetCommMgr()
        Dim sArguments, installDir As String


        ' Keeps only the first four characters of the application location, e.g. "C:\P" from
        ' "C:\Program Files\...".
        Dim shortInstallDir As String = Left(ArcGisHelpers.AppLoc(), 4)
        ' When GetCommMgr returns "Windows" a fixed helper path is used. Otherwise the helper is
        ' looked up under the returned folder.
        If commMgr = "Windows" Then
            installDir = "S:\etk\fenlania\registration\regforinstall.exe"
        Else
            installDir = commMgr & "\registration\regforinstall.exe"
        End If
        Dim assemblyLocation As String = Me.GetType.Assembly.Location
        ' Space-separated arguments: "-c", the shortened location, the assembly path and 4.
        sArguments = "-c" & " " & shortInstallDir & " " & """" & assemblyLocation & """" & " " & "4"
        ' Process.Start does not wait, so Install can return before the helper has finished.
        Dim proc As Process = Process.Start(installDir, sArguments)
    End Sub

    ''' <summary>
    ''' UnregisterAssembly runs each ComUnregisterFunction, which removes the category entries. The
    ''' same helper is then started with the same arguments as in Install.
    ''' </summary>
    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.Uninstall(savedState)

        Dim arcMapUnRegistration As New System.Runtime.InteropServices.RegistrationServices

        'Unregister the assembly
        Dim doNetUnRegSuccess As Boolean = arcMapUnRegistration.UnregisterAssembly(Me.GetType.Assembly)

        'copy the .rra and .reg files to ArcGIS\bin directory using the regforinstall.exe program.
        Dim commMgr As String = ArcGisHelpers.GetCommMgr()
        Dim sArguments, installDir As String

        Dim shortInstallDir As String = Left(ArcGisHelpers.AppLoc(), 4)
        If commMgr = "Windows" Then
            installDir = "S:\etk\fenlania\registration\regforinstall.exe"
        Else
            installDir = commMgr & "\registration\regforinstall.exe"
        End If
        Dim assemblyLocation As String = Me.GetType.Assembly.Location
        sArguments = "-c" & " " & shortInstallDir & " " & """" & assemblyLocation & """" & " " & "4"
        Dim proc As Process = Process.Start(installDir, sArguments)
    End Sub
End Class
End Namespace
