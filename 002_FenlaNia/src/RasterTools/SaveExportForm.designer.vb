Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveExportForm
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

    Public WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents SaveButton As System.Windows.Forms.Button
    Public WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents MailButton As System.Windows.Forms.Button
    Friend WithEvents ParameterLabel3 As System.Windows.Forms.Label
    Friend WithEvents ParameterLabel2 As System.Windows.Forms.Label
    Friend WithEvents ParameterLabel1 As System.Windows.Forms.Label
    Friend WithEvents Parameter1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Parameter2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Parameter0TextBox As System.Windows.Forms.TextBox
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
End Class
End Namespace
