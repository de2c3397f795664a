Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_SaveNewLayer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETS_SaveNewLayer))
        Me.SaveButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.SurfaceLabel = New System.Windows.Forms.Label
        Me.SurfaceComboBox = New System.Windows.Forms.ComboBox
        Me.SurfaceGrid = New System.Windows.Forms.DataGridView
        Me.ColX = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColY = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColStation = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColHeight = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.OptionsGroup = New System.Windows.Forms.GroupBox
        Me.PolylineZOption = New System.Windows.Forms.RadioButton
        Me.PointZOption = New System.Windows.Forms.RadioButton
        Me.OutputGroup = New System.Windows.Forms.GroupBox
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.cmdResultShape = New System.Windows.Forms.Button
        CType(Me.SurfaceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsGroup.SuspendLayout()
        Me.OutputGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(198, 383)
        Me.SaveButton.Name = "btnSave"
        Me.SaveButton.Size = New System.Drawing.Size(60, 23)
        Me.SaveButton.TabIndex = 2
        Me.SaveButton.Text = "Save"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(264, 383)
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
        Me.SurfaceLabel.Text = "Profile | Polyline "
        '
        'SurfaceComboBox
        '
        Me.SurfaceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SurfaceComboBox.FormattingEnabled = True
        Me.SurfaceComboBox.Location = New System.Drawing.Point(105, 12)
        Me.SurfaceComboBox.Name = "cmbSurface"
        Me.SurfaceComboBox.Size = New System.Drawing.Size(146, 21)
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
        Me.SurfaceGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColX, Me.ColY, Me.ColStation, Me.ColHeight})
        Me.SurfaceGrid.Location = New System.Drawing.Point(15, 42)
        Me.SurfaceGrid.Name = "dgvSurface"
        Me.SurfaceGrid.RowHeadersVisible = False
        Me.SurfaceGrid.Size = New System.Drawing.Size(309, 251)
        Me.SurfaceGrid.TabIndex = 13
        '
        'ColX
        '
        Me.ColX.HeaderText = "X"
        Me.ColX.Name = "colX"
        Me.ColX.Width = 80
        '
        'ColY
        '
        Me.ColY.HeaderText = "Y"
        Me.ColY.Name = "colY"
        Me.ColY.Width = 80
        '
        'ColStation
        '
        Me.ColStation.HeaderText = "Station"
        Me.ColStation.Name = "colStation"
        Me.ColStation.Width = 60
        '
        'ColHeight
        '
        Me.ColHeight.HeaderText = "Height"
        Me.ColHeight.Name = "colHeight"
        Me.ColHeight.Width = 60
        '
        'OptionsGroup
        '
        Me.OptionsGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionsGroup.Controls.Add(Me.PolylineZOption)
        Me.OptionsGroup.Controls.Add(Me.PointZOption)
        Me.OptionsGroup.Location = New System.Drawing.Point(15, 300)
        Me.OptionsGroup.Name = "grpOptions"
        Me.OptionsGroup.Size = New System.Drawing.Size(309, 50)
        Me.OptionsGroup.TabIndex = 14
        Me.OptionsGroup.TabStop = False
        Me.OptionsGroup.Text = "Options"
        '
        'PolylineZOption
        '
        Me.PolylineZOption.AutoSize = True
        Me.PolylineZOption.Location = New System.Drawing.Point(169, 22)
        Me.PolylineZOption.Name = "optPolylineZ"
        Me.PolylineZOption.Size = New System.Drawing.Size(68, 17)
        Me.PolylineZOption.TabIndex = 1
        Me.PolylineZOption.TabStop = True
        Me.PolylineZOption.Text = "PolylineZ"
        Me.PolylineZOption.UseVisualStyleBackColor = True
        '
        'PointZOption
        '
        Me.PointZOption.AutoSize = True
        Me.PointZOption.Location = New System.Drawing.Point(34, 22)
        Me.PointZOption.Name = "optPointZ"
        Me.PointZOption.Size = New System.Drawing.Size(56, 17)
        Me.PointZOption.TabIndex = 0
        Me.PointZOption.TabStop = True
        Me.PointZOption.Text = "PointZ"
        Me.PointZOption.UseVisualStyleBackColor = True
        '
        'OutputGroup
        '
        Me.OutputGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutputGroup.Controls.Add(Me.txtResult)
        Me.OutputGroup.Controls.Add(Me.cmdResultShape)
        Me.OutputGroup.Location = New System.Drawing.Point(15, 356)
        Me.OutputGroup.Name = "grpOutput"
        Me.OutputGroup.Size = New System.Drawing.Size(177, 50)
        Me.OutputGroup.TabIndex = 15
        Me.OutputGroup.TabStop = False
        Me.OutputGroup.Text = "Output layer"
        '
        'txtResult
        '
        Me.txtResult.AcceptsReturn = True
        Me.txtResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtResult.Enabled = False
        Me.txtResult.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(6, 19)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(134, 20)
        Me.txtResult.TabIndex = 21
        '
        'cmdResultShape
        '
        Me.cmdResultShape.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(146, 19)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 20
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = False
        '
        'frmETS_SaveNewLayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(336, 418)
        Me.Controls.Add(Me.OutputGroup)
        Me.Controls.Add(Me.OptionsGroup)
        Me.Controls.Add(Me.SurfaceGrid)
        Me.Controls.Add(Me.SurfaceComboBox)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.CancelButton)
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "frmETS_SaveNewLayer"
        Me.Text = "Save new Layer"
        CType(Me.SurfaceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsGroup.ResumeLayout(False)
        Me.OptionsGroup.PerformLayout()
        Me.OutputGroup.ResumeLayout(False)
        Me.OutputGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
    Friend WithEvents SurfaceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SurfaceGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ColX As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColStation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColHeight As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PolylineZOption As System.Windows.Forms.RadioButton
    Friend WithEvents PointZOption As System.Windows.Forms.RadioButton
    Friend WithEvents OutputGroup As System.Windows.Forms.GroupBox
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
End Class
End Namespace
