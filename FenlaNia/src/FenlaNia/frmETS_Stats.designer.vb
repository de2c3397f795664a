Option Explicit On

Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_Stats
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
        Me.SurfaceGrid = New System.Windows.Forms.DataGridView
        Me.HeaderColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.FileSaveDialog = New System.Windows.Forms.SaveFileDialog
        CType(Me.SurfaceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ExportButton
        '
        Me.ExportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExportButton.Location = New System.Drawing.Point(205, 312)
        Me.ExportButton.Name = "ExportButton"
        Me.ExportButton.Size = New System.Drawing.Size(60, 23)
        Me.ExportButton.TabIndex = 2
        Me.ExportButton.Text = "Export..."
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(271, 312)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(60, 23)
        Me.CloseButton.TabIndex = 3
        Me.CloseButton.Text = "Cancel"
        '
        'SurfaceLabel
        '
        Me.SurfaceLabel.AutoSize = True
        Me.SurfaceLabel.Location = New System.Drawing.Point(12, 15)
        Me.SurfaceLabel.Name = "SurfaceLabel"
        Me.SurfaceLabel.Size = New System.Drawing.Size(87, 13)
        Me.SurfaceLabel.TabIndex = 9
        Me.SurfaceLabel.Text = "Select Surface:"
        '
        'SurfaceComboBox
        '
        Me.SurfaceComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SurfaceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SurfaceComboBox.FormattingEnabled = True
        Me.SurfaceComboBox.Location = New System.Drawing.Point(105, 12)
        Me.SurfaceComboBox.Name = "SurfaceComboBox"
        Me.SurfaceComboBox.Size = New System.Drawing.Size(225, 21)
        Me.SurfaceComboBox.TabIndex = 12
        '
        'SurfaceGrid
        '
        Me.SurfaceGrid.AllowUserToAddRows = False
        Me.SurfaceGrid.AllowUserToDeleteRows = False
        Me.SurfaceGrid.AllowUserToResizeRows = False
        Me.SurfaceGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SurfaceGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SurfaceGrid.ColumnHeadersVisible = False
        Me.SurfaceGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.HeaderColumn, Me.ValueColumn})
        Me.SurfaceGrid.Location = New System.Drawing.Point(15, 42)
        Me.SurfaceGrid.Name = "SurfaceGrid"
        Me.SurfaceGrid.ReadOnly = True
        Me.SurfaceGrid.RowHeadersVisible = False
        Me.SurfaceGrid.RowHeadersWidth = 20
        Me.SurfaceGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.SurfaceGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SurfaceGrid.Size = New System.Drawing.Size(316, 258)
        Me.SurfaceGrid.TabIndex = 13
        '
        'HeaderColumn
        '
        Me.HeaderColumn.HeaderText = "Header"
        Me.HeaderColumn.Name = "HeaderColumn"
        Me.HeaderColumn.ReadOnly = True
        Me.HeaderColumn.Width = 170
        '
        'ValueColumn
        '
        Me.ValueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ValueColumn.HeaderText = "Value"
        Me.ValueColumn.Name = "ValueColumn"
        Me.ValueColumn.ReadOnly = True
        Me.ValueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'FileSaveDialog
        '
        Me.FileSaveDialog.Filter = "CSV-files (*.csv)|*.csv"
        '
        'frmETS_Stats
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(342, 346)
        Me.Controls.Add(Me.SurfaceGrid)
        Me.Controls.Add(Me.SurfaceComboBox)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.Controls.Add(Me.ExportButton)
        Me.Controls.Add(Me.CloseButton)
        Me.MinimumSize = New System.Drawing.Size(350, 380)
        Me.Name = "frmETS_Stats"
        Me.Text = "Profile Statistics"
        CType(Me.SurfaceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
    Friend WithEvents SurfaceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SurfaceGrid As System.Windows.Forms.DataGridView
    Friend WithEvents FileSaveDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents HeaderColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
