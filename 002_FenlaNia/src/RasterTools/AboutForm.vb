Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace RasterTools
Friend Class AboutForm
	Inherits System.Windows.Forms.Form
	
	
	Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Long) As Long
	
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
		
End Class
End Namespace
