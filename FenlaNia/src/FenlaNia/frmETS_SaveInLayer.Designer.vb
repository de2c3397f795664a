Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_SaveInLayer
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SurfaceLabel = New System.Windows.Forms.Label()
        Me.LayerLabel = New System.Windows.Forms.Label()
        Me.SaveInLabel = New System.Windows.Forms.Label()
        Me.SurfaceComboBox = New System.Windows.Forms.ComboBox()
        Me.SurfaceGrid = New System.Windows.Forms.DataGridView()
        Me.ColumnX = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnStation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHeight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.SurfaceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(199, 304)
        Me.SaveButton.Name = "btnSave"
        Me.SaveButton.Size = New System.Drawing.Size(60, 23)
        Me.SaveButton.TabIndex = 2
        Me.SaveButton.Text = "Save"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(265, 304)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(60, 23)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Cancel"
        '
        'SurfaceLabel
        '
        Me.SurfaceLabel.AutoSize = True
        Me.SurfaceLabel.Location = New System.Drawing.Point(12, 15)
        Me.SurfaceLabel.Name = "labSurface"
        Me.SurfaceLabel.Size = New System.Drawing.Size(87, 13)
        Me.SurfaceLabel.TabIndex = 9
        Me.SurfaceLabel.Text = "Saved to surface:"
        '
        'LayerLabel
        '
        Me.LayerLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LayerLabel.AutoSize = True
        Me.LayerLabel.Location = New System.Drawing.Point(64, 309)
        Me.LayerLabel.Name = "labLayer"
        Me.LayerLabel.Size = New System.Drawing.Size(33, 13)
        Me.LayerLabel.TabIndex = 10
        Me.LayerLabel.Text = "Layer"
        '
        'SaveInLabel
        '
        Me.SaveInLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SaveInLabel.AutoSize = True
        Me.SaveInLabel.Location = New System.Drawing.Point(12, 309)
        Me.SaveInLabel.Name = "labSaveIn"
        Me.SaveInLabel.Size = New System.Drawing.Size(46, 13)
        Me.SaveInLabel.TabIndex = 11
        Me.SaveInLabel.Text = "Save in:"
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
        'SurfaceGrid
        '
        Me.SurfaceGrid.AllowUserToAddRows = False
        Me.SurfaceGrid.AllowUserToDeleteRows = False
        Me.SurfaceGrid.AllowUserToResizeRows = False
        Me.SurfaceGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SurfaceGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SurfaceGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnX, Me.ColumnY, Me.ColumnStation, Me.ColumnHeight})
        Me.SurfaceGrid.Location = New System.Drawing.Point(15, 42)
        Me.SurfaceGrid.Name = "dgvSurface"
        Me.SurfaceGrid.RowHeadersVisible = False
        Me.SurfaceGrid.Size = New System.Drawing.Size(310, 250)
        Me.SurfaceGrid.TabIndex = 13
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
        'ColumnHeight
        '
        Me.ColumnHeight.HeaderText = "Height"
        Me.ColumnHeight.Name = "colHeight"
        Me.ColumnHeight.Width = 80
        '
        'frmETS_SaveInLayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(336, 338)
        Me.Controls.Add(Me.SurfaceGrid)
        Me.Controls.Add(Me.SurfaceComboBox)
        Me.Controls.Add(Me.SaveInLabel)
        Me.Controls.Add(Me.LayerLabel)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.CancelButton)
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "frmETS_SaveInLayer"
        Me.Text = "Save Section In Layer"
        CType(Me.SurfaceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
    Friend WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents SaveInLabel As System.Windows.Forms.Label
    Friend WithEvents SurfaceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SurfaceGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnX As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnStation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHeight As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
End Namespace
