Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_SaveData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ExportButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.SurfaceLabel = New System.Windows.Forms.Label
        Me.SurfaceComboBox = New System.Windows.Forms.ComboBox
        Me.DataGrid = New System.Windows.Forms.DataGridView
        Me.ColumnX = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnY = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnStation = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ExportButton
        '
        Me.ExportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExportButton.Location = New System.Drawing.Point(199, 304)
        Me.ExportButton.Name = "btnExport"
        Me.ExportButton.Size = New System.Drawing.Size(60, 23)
        Me.ExportButton.TabIndex = 2
        Me.ExportButton.Text = "Export"
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(265, 304)
        Me.CloseButton.Name = "btnCancel"
        Me.CloseButton.Size = New System.Drawing.Size(60, 23)
        Me.CloseButton.TabIndex = 3
        Me.CloseButton.Text = "Cancel"
        '
        'SurfaceLabel
        '
        Me.SurfaceLabel.AutoSize = True
        Me.SurfaceLabel.Location = New System.Drawing.Point(12, 15)
        Me.SurfaceLabel.Name = "labSurface"
        Me.SurfaceLabel.Size = New System.Drawing.Size(87, 13)
        Me.SurfaceLabel.TabIndex = 9
        Me.SurfaceLabel.Text = "Select the Layer:"
        '
        'SurfaceComboBox
        '
        Me.SurfaceComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SurfaceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SurfaceComboBox.FormattingEnabled = True
        Me.SurfaceComboBox.Location = New System.Drawing.Point(105, 12)
        Me.SurfaceComboBox.Name = "cmbSurface"
        Me.SurfaceComboBox.Size = New System.Drawing.Size(219, 21)
        Me.SurfaceComboBox.TabIndex = 12
        '
        'DataGrid
        '
        Me.DataGrid.AllowUserToAddRows = False
        Me.DataGrid.AllowUserToDeleteRows = False
        Me.DataGrid.AllowUserToResizeRows = False
        Me.DataGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnX, Me.ColumnY, Me.ColumnStation})
        Me.DataGrid.Location = New System.Drawing.Point(15, 42)
        Me.DataGrid.Name = "dgvSurface"
        Me.DataGrid.RowHeadersVisible = False
        Me.DataGrid.Size = New System.Drawing.Size(310, 250)
        Me.DataGrid.TabIndex = 13
        '
        'ColumnX
        '
        Me.ColumnX.HeaderText = "X"
        Me.ColumnX.Name = "colX"
        Me.ColumnX.Width = 87
        '
        'ColumnY
        '
        Me.ColumnY.HeaderText = "Y"
        Me.ColumnY.Name = "colY"
        Me.ColumnY.Width = 80
        '
        'ColumnStation
        '
        Me.ColumnStation.HeaderText = "Station"
        Me.ColumnStation.Name = "colStation"
        Me.ColumnStation.Width = 60
        '
        'SaveDialog
        '
        Me.SaveDialog.Filter = "txt|*.txt|All Files (*.*)|*.*"
        '
        'frmETS_SaveData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(336, 338)
        Me.Controls.Add(Me.DataGrid)
        Me.Controls.Add(Me.SurfaceComboBox)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.Controls.Add(Me.ExportButton)
        Me.Controls.Add(Me.CloseButton)
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "frmETS_SaveData"
        Me.Text = "ET Elevation Tools - Save Data"
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
    Friend WithEvents SurfaceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnX As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnStation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
End Class
End Namespace
