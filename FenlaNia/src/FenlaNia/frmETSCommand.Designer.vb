Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETSCommand
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RunPanel = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'RunPanel
        '
        Me.RunPanel.AutoSize = True
        Me.RunPanel.BackgroundImage = RasterTools.ImageResources.ETS_for_button3
        Me.RunPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RunPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RunPanel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RunPanel.Location = New System.Drawing.Point(12, 12)
        Me.RunPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.RunPanel.Name = "pnlETSRun"
        Me.RunPanel.Size = New System.Drawing.Size(50, 22)
        Me.RunPanel.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.RunPanel, "单击启动地理之星工具条")
        '
        'frmETSCommand
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(122, 92)
        Me.ControlBox = False
        Me.Controls.Add(Me.RunPanel)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETSCommand"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "地理之星工具条"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RunPanel As System.Windows.Forms.Panel

End Class
End Namespace
