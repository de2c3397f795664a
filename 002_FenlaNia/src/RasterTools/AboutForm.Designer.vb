Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents LogoPicture As System.Windows.Forms.PictureBox
    Public WithEvents VersionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents LicensedLabel As System.Windows.Forms.Label
    Friend WithEvents RegisterInfoLabel As System.Windows.Forms.Label
    Friend WithEvents LicenseInfoLabel As System.Windows.Forms.Label
    Friend WithEvents CompanyLabel As System.Windows.Forms.Label
    Friend WithEvents BuiltLabel As System.Windows.Forms.Label
    Friend WithEvents InfoGroup As System.Windows.Forms.GroupBox
    Friend WithEvents IconPicture As System.Windows.Forms.PictureBox
    Friend WithEvents HeadingLabel5 As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel4 As System.Windows.Forms.Label
    Friend WithEvents EtgtLabel As System.Windows.Forms.Label
    Friend WithEvents ProductGroup As System.Windows.Forms.GroupBox
    Friend WithEvents EtsLabel As System.Windows.Forms.Label
    Friend WithEvents RegisterLabel As System.Windows.Forms.Label
    Friend WithEvents PurchaseLabel As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel9 As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel8 As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel7 As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel6 As System.Windows.Forms.Label
    Friend WithEvents WebLabel As System.Windows.Forms.Label
    Friend WithEvents SupportLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
End Class
End Namespace
