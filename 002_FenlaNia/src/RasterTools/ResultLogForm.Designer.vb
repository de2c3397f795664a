Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResultLogForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Richiesto da Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public HelpToolTip As System.Windows.Forms.ToolTip
    Public WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents CommandButton As System.Windows.Forms.Button
    Public WithEvents ResultLabel As System.Windows.Forms.Label
    Friend WithEvents LogoPanel As System.Windows.Forms.Panel
    Friend WithEvents LogCheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
