Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace RasterTools
Friend Class AboutForm
	Inherits System.Windows.Forms.Form
	
	
	Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer
	
	''' <summary>
	''' Events are wired here rather than through Handles clauses; the two product labels and
	''' WebLabel share one click handler.
	''' </summary>
	Public Sub New()
		InitializeComponent()
		AddHandler Load, AddressOf AboutForm_Load
		AddHandler FormClosed, AddressOf AboutForm_FormClosed
		AddHandler EtgtLabel.Click, AddressOf WebLabel_Click
		AddHandler EtsLabel.Click, AddressOf WebLabel_Click
		AddHandler RegisterLabel.Click, AddressOf RegisterLabel_Click
		AddHandler PurchaseLabel.Click, AddressOf PurchaseLabel_Click
		AddHandler WebLabel.Click, AddressOf WebLabel_Click
		AddHandler SupportLabel.Click, AddressOf SupportLabel_Click
		AddHandler OkButton.Click, AddressOf OkButton_Click
	End Sub

	' The version of the add-in goes before what the caller has put in the label; the build date
	' is that of the assembly file.
	Private Sub AboutForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)
		VersionLabel.Text = "Version " & MyServicesModule.Application.Info.Version.ToString() & " " & VersionLabel.Text
		BuiltLabel.Text = "Built " & IO.File.GetLastWriteTime(GetType(AboutForm).Assembly.Location).ToShortDateString()
	End Sub

	Private Sub AboutForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
	End Sub

	' The product labels and the web label open the address the web label shows.
	Private Sub WebLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			Dim pStartInfo As New ProcessStartInfo(WebLabel.Text)
			pStartInfo.UseShellExecute = True
			Process.Start(pStartInfo)
		Catch ex As Exception
			MsgBox(WebLabel.Text)
		End Try
	End Sub

	' Registering and purchasing are licence steps: no key exists and none is made, so they refuse.
	Private Sub RegisterLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		ArcGisHelpers.ET_ReportLicense(True)
	End Sub

	Private Sub PurchaseLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		ArcGisHelpers.ET_ReportLicense(True)
	End Sub

	' Support requests go through the request form.
	Private Sub SupportLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Using frmRequest As New SaveExportForm
			frmRequest.ShowDialog(Me)
		End Using
	End Sub

	Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
	End Sub
		
End Class
End Namespace
