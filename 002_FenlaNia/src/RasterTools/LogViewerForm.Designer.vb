Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogViewerForm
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
    Public HintToolTip As System.Windows.Forms.ToolTip
    Public WithEvents ClearButton As System.Windows.Forms.Button
    Public WithEvents CloseButton As System.Windows.Forms.Button
    Public WithEvents LogTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LogPanel As System.Windows.Forms.Panel


    
End Class
End Namespace
