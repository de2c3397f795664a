Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResultForm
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
    Public ResultToolTip As System.Windows.Forms.ToolTip
    Public WithEvents ResultShapeButton As System.Windows.Forms.Button
    Public WithEvents ResultTextBox As System.Windows.Forms.TextBox
    Public WithEvents CurrentLabel As System.Windows.Forms.Label
    Public WithEvents SecondLabel As System.Windows.Forms.Label
    Public WithEvents FirstLabel As System.Windows.Forms.Label
    Public WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CloseMainCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AddHalfCellCheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
