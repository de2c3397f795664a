Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents TestButton As System.Windows.Forms.Button
    Public WithEvents ConnectionGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents TcpPortTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ServerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ResultLabel As System.Windows.Forms.Label
    Public WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
End Class
End Namespace
