Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_PointPointOptions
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
        Me.components = New System.ComponentModel.Container
        Me.StackedCheck = New System.Windows.Forms.CheckBox
        Me.BufferLabel = New System.Windows.Forms.Label
        Me.BufferBox = New System.Windows.Forms.TextBox
        Me.LayerLabel = New System.Windows.Forms.Label
        Me.LayerNameBox = New System.Windows.Forms.TextBox
        Me.PointLabelsGroup = New System.Windows.Forms.GroupBox
        Me.PositionGroup = New System.Windows.Forms.GroupBox
        Me.Position9Option = New System.Windows.Forms.RadioButton
        Me.Position8Option = New System.Windows.Forms.RadioButton
        Me.Position7Option = New System.Windows.Forms.RadioButton
        Me.Position6Option = New System.Windows.Forms.RadioButton
        Me.Position5Option = New System.Windows.Forms.RadioButton
        Me.Position4Option = New System.Windows.Forms.RadioButton
        Me.Position3Option = New System.Windows.Forms.RadioButton
        Me.Position2Option = New System.Windows.Forms.RadioButton
        Me.Position1Option = New System.Windows.Forms.RadioButton
        Me.CategoryOption = New System.Windows.Forms.RadioButton
        Me.LabelLineButton = New System.Windows.Forms.Button
        Me.LabelLineLabel = New System.Windows.Forms.Label
        Me.NameOption = New System.Windows.Forms.RadioButton
        Me.LabelBackLabel = New System.Windows.Forms.Label
        Me.LabelBackButton = New System.Windows.Forms.Button
        Me.LabelsCheck = New System.Windows.Forms.CheckBox
        Me.LabelBackCheck = New System.Windows.Forms.CheckBox
        Me.LabelFontButton = New System.Windows.Forms.Button
        Me.DataPointsGroup = New System.Windows.Forms.GroupBox
        Me.DefinitionList = New BrightIdeasSoftware.ObjectListView
        Me.FieldColumn = New BrightIdeasSoftware.OLVColumn
        Me.ImageColumn = New BrightIdeasSoftware.OLVColumn
        Me.SymbolColumn = New BrightIdeasSoftware.OLVColumn
        Me.SizeColumn = New BrightIdeasSoftware.OLVColumn
        Me.FillColorColumn = New BrightIdeasSoftware.OLVColumn
        Me.LineColorColumn = New BrightIdeasSoftware.OLVColumn
        Me.LabelColumn = New BrightIdeasSoftware.OLVColumn
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ColorPicker = New System.Windows.Forms.ColorDialog
        Me.FontPicker = New System.Windows.Forms.FontDialog
        Me.SymbolImages = New System.Windows.Forms.ImageList(Me.components)
        Me.SelectList = New System.Windows.Forms.ListBox
        Me.SurfaceCombo = New System.Windows.Forms.ComboBox
        Me.SurfaceLabel = New System.Windows.Forms.Label
        Me.GraphTypeLabel = New System.Windows.Forms.Label
        Me.GraphTypeCombo = New System.Windows.Forms.ComboBox
        Me.LineTypeColumn = New BrightIdeasSoftware.OLVColumn
        Me.PointLabelsGroup.SuspendLayout()
        Me.PositionGroup.SuspendLayout()
        Me.DataPointsGroup.SuspendLayout()
        CType(Me.DefinitionList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StackedCheck
        '
        Me.StackedCheck.AutoSize = True
        Me.StackedCheck.Location = New System.Drawing.Point(150, 40)
        Me.StackedCheck.Name = "StackedCheck"
        Me.StackedCheck.Size = New System.Drawing.Size(66, 17)
        Me.StackedCheck.TabIndex = 10
        Me.StackedCheck.Text = "Stacked"
        Me.StackedCheck.UseVisualStyleBackColor = True
        '
        'BufferLabel
        '
        Me.BufferLabel.AutoSize = True
        Me.BufferLabel.Location = New System.Drawing.Point(12, 41)
        Me.BufferLabel.Name = "BufferLabel"
        Me.BufferLabel.Size = New System.Drawing.Size(38, 13)
        Me.BufferLabel.TabIndex = 9
        Me.BufferLabel.Text = "Buffer:"
        '
        'BufferBox
        '
        Me.BufferBox.Location = New System.Drawing.Point(56, 38)
        Me.BufferBox.Name = "BufferBox"
        Me.BufferBox.Size = New System.Drawing.Size(68, 20)
        Me.BufferBox.TabIndex = 8
        '
        'LayerLabel
        '
        Me.LayerLabel.AutoSize = True
        Me.LayerLabel.Location = New System.Drawing.Point(12, 15)
        Me.LayerLabel.Name = "LayerLabel"
        Me.LayerLabel.Size = New System.Drawing.Size(36, 13)
        Me.LayerLabel.TabIndex = 7
        Me.LayerLabel.Text = "Name:"
        '
        'LayerNameBox
        '
        Me.LayerNameBox.Location = New System.Drawing.Point(56, 12)
        Me.LayerNameBox.Name = "LayerNameBox"
        Me.LayerNameBox.ReadOnly = True
        Me.LayerNameBox.Size = New System.Drawing.Size(160, 20)
        Me.LayerNameBox.TabIndex = 6
        Me.LayerNameBox.Text = "Name"
        '
        'PointLabelsGroup
        '
        Me.PointLabelsGroup.Controls.Add(Me.PositionGroup)
        Me.PointLabelsGroup.Controls.Add(Me.CategoryOption)
        Me.PointLabelsGroup.Controls.Add(Me.LabelLineButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelLineLabel)
        Me.PointLabelsGroup.Controls.Add(Me.NameOption)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackLabel)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelsCheck)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackCheck)
        Me.PointLabelsGroup.Controls.Add(Me.LabelFontButton)
        Me.PointLabelsGroup.Location = New System.Drawing.Point(7, 189)
        Me.PointLabelsGroup.Name = "PointLabelsGroup"
        Me.PointLabelsGroup.Size = New System.Drawing.Size(389, 117)
        Me.PointLabelsGroup.TabIndex = 1
        Me.PointLabelsGroup.TabStop = False
        Me.PointLabelsGroup.Text = "Label Properties"
        '
        'PositionGroup
        '
        Me.PositionGroup.Controls.Add(Me.Position9Option)
        Me.PositionGroup.Controls.Add(Me.Position8Option)
        Me.PositionGroup.Controls.Add(Me.Position7Option)
        Me.PositionGroup.Controls.Add(Me.Position6Option)
        Me.PositionGroup.Controls.Add(Me.Position5Option)
        Me.PositionGroup.Controls.Add(Me.Position4Option)
        Me.PositionGroup.Controls.Add(Me.Position3Option)
        Me.PositionGroup.Controls.Add(Me.Position2Option)
        Me.PositionGroup.Controls.Add(Me.Position1Option)
        Me.PositionGroup.Location = New System.Drawing.Point(284, 11)
        Me.PositionGroup.Name = "PositionGroup"
        Me.PositionGroup.Size = New System.Drawing.Size(99, 100)
        Me.PositionGroup.TabIndex = 30
        Me.PositionGroup.TabStop = False
        Me.PositionGroup.Text = "Position"
        '
        'Position9Option
        '
        Me.Position9Option.AutoSize = True
        Me.Position9Option.Location = New System.Drawing.Point(74, 79)
        Me.Position9Option.Name = "Position9Option"
        Me.Position9Option.Size = New System.Drawing.Size(14, 13)
        Me.Position9Option.TabIndex = 38
        Me.Position9Option.TabStop = True
        Me.Position9Option.UseVisualStyleBackColor = True
        '
        'Position8Option
        '
        Me.Position8Option.AutoSize = True
        Me.Position8Option.Location = New System.Drawing.Point(44, 79)
        Me.Position8Option.Name = "Position8Option"
        Me.Position8Option.Size = New System.Drawing.Size(14, 13)
        Me.Position8Option.TabIndex = 37
        Me.Position8Option.TabStop = True
        Me.Position8Option.UseVisualStyleBackColor = True
        '
        'Position7Option
        '
        Me.Position7Option.AutoSize = True
        Me.Position7Option.Location = New System.Drawing.Point(14, 79)
        Me.Position7Option.Name = "Position7Option"
        Me.Position7Option.Size = New System.Drawing.Size(14, 13)
        Me.Position7Option.TabIndex = 36
        Me.Position7Option.TabStop = True
        Me.Position7Option.UseVisualStyleBackColor = True
        '
        'Position6Option
        '
        Me.Position6Option.AutoSize = True
        Me.Position6Option.Location = New System.Drawing.Point(74, 49)
        Me.Position6Option.Name = "Position6Option"
        Me.Position6Option.Size = New System.Drawing.Size(14, 13)
        Me.Position6Option.TabIndex = 35
        Me.Position6Option.TabStop = True
        Me.Position6Option.UseVisualStyleBackColor = True
        '
        'Position5Option
        '
        Me.Position5Option.AutoSize = True
        Me.Position5Option.Location = New System.Drawing.Point(44, 49)
        Me.Position5Option.Name = "Position5Option"
        Me.Position5Option.Size = New System.Drawing.Size(14, 13)
        Me.Position5Option.TabIndex = 34
        Me.Position5Option.TabStop = True
        Me.Position5Option.UseVisualStyleBackColor = True
        '
        'Position4Option
        '
        Me.Position4Option.AutoSize = True
        Me.Position4Option.Location = New System.Drawing.Point(14, 49)
        Me.Position4Option.Name = "Position4Option"
        Me.Position4Option.Size = New System.Drawing.Size(14, 13)
        Me.Position4Option.TabIndex = 33
        Me.Position4Option.TabStop = True
        Me.Position4Option.UseVisualStyleBackColor = True
        '
        'Position3Option
        '
        Me.Position3Option.AutoSize = True
        Me.Position3Option.Location = New System.Drawing.Point(74, 19)
        Me.Position3Option.Name = "Position3Option"
        Me.Position3Option.Size = New System.Drawing.Size(14, 13)
        Me.Position3Option.TabIndex = 32
        Me.Position3Option.TabStop = True
        Me.Position3Option.UseVisualStyleBackColor = True
        '
        'Position2Option
        '
        Me.Position2Option.AutoSize = True
        Me.Position2Option.Location = New System.Drawing.Point(44, 19)
        Me.Position2Option.Name = "Position2Option"
        Me.Position2Option.Size = New System.Drawing.Size(14, 13)
        Me.Position2Option.TabIndex = 31
        Me.Position2Option.TabStop = True
        Me.Position2Option.UseVisualStyleBackColor = True
        '
        'Position1Option
        '
        Me.Position1Option.AutoSize = True
        Me.Position1Option.Location = New System.Drawing.Point(14, 19)
        Me.Position1Option.Name = "Position1Option"
        Me.Position1Option.Size = New System.Drawing.Size(14, 13)
        Me.Position1Option.TabIndex = 30
        Me.Position1Option.TabStop = True
        Me.Position1Option.UseVisualStyleBackColor = True
        '
        'CategoryOption
        '
        Me.CategoryOption.AutoSize = True
        Me.CategoryOption.Location = New System.Drawing.Point(193, 19)
        Me.CategoryOption.Name = "CategoryOption"
        Me.CategoryOption.Size = New System.Drawing.Size(93, 17)
        Me.CategoryOption.TabIndex = 23
        Me.CategoryOption.TabStop = True
        Me.CategoryOption.Text = "FID From Name"
        Me.CategoryOption.UseVisualStyleBackColor = True
        '
        'LabelLineButton
        '
        Me.LabelLineButton.Location = New System.Drawing.Point(155, 90)
        Me.LabelLineButton.Name = "LabelLineButton"
        Me.LabelLineButton.Size = New System.Drawing.Size(54, 23)
        Me.LabelLineButton.TabIndex = 20
        Me.LabelLineButton.UseVisualStyleBackColor = True
        '
        'LabelLineLabel
        '
        Me.LabelLineLabel.AutoSize = True
        Me.LabelLineLabel.Location = New System.Drawing.Point(152, 72)
        Me.LabelLineLabel.Name = "LabelLineLabel"
        Me.LabelLineLabel.Size = New System.Drawing.Size(57, 13)
        Me.LabelLineLabel.TabIndex = 19
        Me.LabelLineLabel.Text = "Label Edge"
        '
        'NameOption
        '
        Me.NameOption.AutoSize = True
        Me.NameOption.Location = New System.Drawing.Point(108, 19)
        Me.NameOption.Name = "NameOption"
        Me.NameOption.Size = New System.Drawing.Size(79, 17)
        Me.NameOption.TabIndex = 22
        Me.NameOption.TabStop = True
        Me.NameOption.Text = "User Name"
        Me.NameOption.UseVisualStyleBackColor = True
        '
        'LabelBackLabel
        '
        Me.LabelBackLabel.AutoSize = True
        Me.LabelBackLabel.Location = New System.Drawing.Point(216, 72)
        Me.LabelBackLabel.Name = "LabelBackLabel"
        Me.LabelBackLabel.Size = New System.Drawing.Size(62, 13)
        Me.LabelBackLabel.TabIndex = 18
        Me.LabelBackLabel.Text = "Background"
        '
        'LabelBackButton
        '
        Me.LabelBackButton.Location = New System.Drawing.Point(219, 90)
        Me.LabelBackButton.Name = "LabelBackButton"
        Me.LabelBackButton.Size = New System.Drawing.Size(59, 23)
        Me.LabelBackButton.TabIndex = 17
        Me.LabelBackButton.UseVisualStyleBackColor = True
        '
        'LabelsCheck
        '
        Me.LabelsCheck.AutoSize = True
        Me.LabelsCheck.Location = New System.Drawing.Point(8, 19)
        Me.LabelsCheck.Name = "LabelsCheck"
        Me.LabelsCheck.Size = New System.Drawing.Size(94, 17)
        Me.LabelsCheck.TabIndex = 21
        Me.LabelsCheck.Text = "Enable Labels"
        Me.LabelsCheck.UseVisualStyleBackColor = True
        '
        'LabelBackCheck
        '
        Me.LabelBackCheck.AutoSize = True
        Me.LabelBackCheck.Location = New System.Drawing.Point(8, 94)
        Me.LabelBackCheck.Name = "LabelBackCheck"
        Me.LabelBackCheck.Size = New System.Drawing.Size(141, 17)
        Me.LabelBackCheck.TabIndex = 16
        Me.LabelBackCheck.Text = "Transparent Background"
        Me.LabelBackCheck.UseVisualStyleBackColor = True
        '
        'LabelFontButton
        '
        Me.LabelFontButton.Location = New System.Drawing.Point(8, 42)
        Me.LabelFontButton.Name = "LabelFontButton"
        Me.LabelFontButton.Size = New System.Drawing.Size(69, 40)
        Me.LabelFontButton.TabIndex = 11
        Me.LabelFontButton.Text = "Label Font"
        Me.LabelFontButton.UseVisualStyleBackColor = True
        '
        'DataPointsGroup
        '
        Me.DataPointsGroup.Controls.Add(Me.DefinitionList)
        Me.DataPointsGroup.Location = New System.Drawing.Point(7, 60)
        Me.DataPointsGroup.Name = "DataPointsGroup"
        Me.DataPointsGroup.Size = New System.Drawing.Size(389, 123)
        Me.DataPointsGroup.TabIndex = 0
        Me.DataPointsGroup.TabStop = False
        Me.DataPointsGroup.Text = "Point Labels"
        '
        'DefinitionList
        '
        Me.DefinitionList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.DefinitionList.AllColumns.Add(Me.FieldColumn)
        Me.DefinitionList.AllColumns.Add(Me.ImageColumn)
        Me.DefinitionList.AllColumns.Add(Me.SymbolColumn)
        Me.DefinitionList.AllColumns.Add(Me.LineTypeColumn)
        Me.DefinitionList.AllColumns.Add(Me.SizeColumn)
        Me.DefinitionList.AllColumns.Add(Me.FillColorColumn)
        Me.DefinitionList.AllColumns.Add(Me.LineColorColumn)
        Me.DefinitionList.AllColumns.Add(Me.LabelColumn)
        Me.DefinitionList.CellEditActivation = BrightIdeasSoftware.ObjectListView.CellEditActivateMode.SingleClick
        Me.DefinitionList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FieldColumn, Me.ImageColumn, Me.SymbolColumn, Me.LineTypeColumn, Me.SizeColumn, Me.FillColorColumn, Me.LineColorColumn, Me.LabelColumn})
        Me.DefinitionList.GridLines = True
        Me.DefinitionList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.DefinitionList.HotTracking = True
        Me.DefinitionList.HoverSelection = True
        Me.DefinitionList.IsSimpleDragSource = True
        Me.DefinitionList.IsSimpleDropSink = True
        Me.DefinitionList.Location = New System.Drawing.Point(6, 19)
        Me.DefinitionList.MultiSelect = False
        Me.DefinitionList.Name = "DefinitionList"
        Me.DefinitionList.OwnerDraw = True
        Me.DefinitionList.RowHeight = 18
        Me.DefinitionList.ShowGroups = False
        Me.DefinitionList.Size = New System.Drawing.Size(375, 98)
        Me.DefinitionList.TabIndex = 0
        Me.DefinitionList.UseCellFormatEvents = True
        Me.DefinitionList.UseCompatibleStateImageBehavior = False
        Me.DefinitionList.UseFiltering = True
        Me.DefinitionList.View = System.Windows.Forms.View.Details
        '
        'FieldColumn
        '
        Me.FieldColumn.AspectName = "pType"
        Me.FieldColumn.IsEditable = False
        Me.FieldColumn.MinimumWidth = 40
        Me.FieldColumn.Text = "Symbol Type"
        Me.FieldColumn.Width = 80
        '
        'ImageColumn
        '
        Me.ImageColumn.ImageAspectName = "pImage"
        Me.ImageColumn.IsEditable = False
        Me.ImageColumn.MaximumWidth = 50
        Me.ImageColumn.MinimumWidth = 30
        Me.ImageColumn.Text = "Symbol"
        Me.ImageColumn.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ImageColumn.Width = 50
        '
        'SymbolColumn
        '
        Me.SymbolColumn.AspectName = "pSymbol"
        Me.SymbolColumn.MaximumWidth = 60
        Me.SymbolColumn.MinimumWidth = 40
        Me.SymbolColumn.Text = "Marker"
        Me.SymbolColumn.Width = 50
        '
        'SizeColumn
        '
        Me.SizeColumn.AspectName = "pSize"
        Me.SizeColumn.MaximumWidth = 35
        Me.SizeColumn.MinimumWidth = 35
        Me.SizeColumn.Text = "Size"
        Me.SizeColumn.Width = 35
        '
        'FillColorColumn
        '
        Me.FillColorColumn.AspectName = ""
        Me.FillColorColumn.MaximumWidth = 45
        Me.FillColorColumn.MinimumWidth = 45
        Me.FillColorColumn.Text = "Color"
        Me.FillColorColumn.Width = 45
        '
        'LineColorColumn
        '
        Me.LineColorColumn.AspectName = ""
        Me.LineColorColumn.MaximumWidth = 40
        Me.LineColorColumn.MinimumWidth = 40
        Me.LineColorColumn.Text = "Color 2"
        Me.LineColorColumn.Width = 40
        '
        'LabelColumn
        '
        Me.LabelColumn.AspectName = "lineType"
        Me.LabelColumn.FillsFreeSpace = True
        Me.LabelColumn.MinimumWidth = 40
        Me.LabelColumn.Text = "Line"
        Me.LabelColumn.Width = 40
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(256, 312)
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.Size = New System.Drawing.Size(67, 23)
        Me.ApplyButton.TabIndex = 3
        Me.ApplyButton.Text = "&Apply"
        '
        'CloseButton
        '
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(329, 312)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(67, 23)
        Me.CloseButton.TabIndex = 4
        Me.CloseButton.Text = "&Close"
        '
        'FontPicker
        '
        Me.FontPicker.ShowColor = True
        '
        'SymbolImages
        '
        Me.SymbolImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth16Bit
        Me.SymbolImages.ImageSize = New System.Drawing.Size(30, 20)
        Me.SymbolImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'SelectList
        '
        Me.SelectList.FormattingEnabled = True
        Me.SelectList.Location = New System.Drawing.Point(15, 318)
        Me.SelectList.Name = "SelectList"
        Me.SelectList.Size = New System.Drawing.Size(75, 17)
        Me.SelectList.TabIndex = 6
        Me.SelectList.Visible = False
        '
        'SurfaceCombo
        '
        Me.SurfaceCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SurfaceCombo.FormattingEnabled = True
        Me.SurfaceCombo.Location = New System.Drawing.Point(275, 12)
        Me.SurfaceCombo.Name = "SurfaceCombo"
        Me.SurfaceCombo.Size = New System.Drawing.Size(121, 21)
        Me.SurfaceCombo.TabIndex = 9
        '
        'SurfaceLabel
        '
        Me.SurfaceLabel.AutoSize = True
        Me.SurfaceLabel.Location = New System.Drawing.Point(222, 15)
        Me.SurfaceLabel.Name = "SurfaceLabel"
        Me.SurfaceLabel.Size = New System.Drawing.Size(47, 13)
        Me.SurfaceLabel.TabIndex = 11
        Me.SurfaceLabel.Text = "Surface:"
        '
        'GraphTypeLabel
        '
        Me.GraphTypeLabel.AutoSize = True
        Me.GraphTypeLabel.Location = New System.Drawing.Point(222, 41)
        Me.GraphTypeLabel.Name = "GraphTypeLabel"
        Me.GraphTypeLabel.Size = New System.Drawing.Size(62, 13)
        Me.GraphTypeLabel.TabIndex = 30
        Me.GraphTypeLabel.Text = "Graph Type:"
        '
        'GraphTypeCombo
        '
        Me.GraphTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GraphTypeCombo.FormattingEnabled = True
        Me.GraphTypeCombo.Location = New System.Drawing.Point(290, 38)
        Me.GraphTypeCombo.Name = "GraphTypeCombo"
        Me.GraphTypeCombo.Size = New System.Drawing.Size(106, 21)
        Me.GraphTypeCombo.TabIndex = 31
        '
        'LineTypeColumn
        '
        Me.LineTypeColumn.AspectName = "pStacked"
        Me.LineTypeColumn.MaximumWidth = 60
        Me.LineTypeColumn.MinimumWidth = 40
        Me.LineTypeColumn.Text = "Stacked"
        Me.LineTypeColumn.Width = 50
        '
        'frmETS_PointPointOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(403, 342)
        Me.Controls.Add(Me.GraphTypeCombo)
        Me.Controls.Add(Me.GraphTypeLabel)
        Me.Controls.Add(Me.SurfaceLabel)
        Me.Controls.Add(Me.StackedCheck)
        Me.Controls.Add(Me.SurfaceCombo)
        Me.Controls.Add(Me.BufferLabel)
        Me.Controls.Add(Me.SelectList)
        Me.Controls.Add(Me.BufferBox)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.LayerLabel)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.LayerNameBox)
        Me.Controls.Add(Me.PointLabelsGroup)
        Me.Controls.Add(Me.DataPointsGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_PointPointOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Point-Point Graph Properties"
        Me.PointLabelsGroup.ResumeLayout(False)
        Me.PointLabelsGroup.PerformLayout()
        Me.PositionGroup.ResumeLayout(False)
        Me.PositionGroup.PerformLayout()
        Me.DataPointsGroup.ResumeLayout(False)
        CType(Me.DefinitionList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ColorPicker As System.Windows.Forms.ColorDialog
    Friend WithEvents DataPointsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PointLabelsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFontButton As System.Windows.Forms.Button
    Friend WithEvents LabelBackLabel As System.Windows.Forms.Label
    Friend WithEvents LabelBackButton As System.Windows.Forms.Button
    Friend WithEvents LabelBackCheck As System.Windows.Forms.CheckBox
    Friend WithEvents LabelLineButton As System.Windows.Forms.Button
    Friend WithEvents LabelLineLabel As System.Windows.Forms.Label
    Friend WithEvents FontPicker As System.Windows.Forms.FontDialog
    Friend WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents LayerNameBox As System.Windows.Forms.TextBox
    Friend WithEvents DefinitionList As BrightIdeasSoftware.ObjectListView
    Friend WithEvents FieldColumn As BrightIdeasSoftware.OLVColumn
    Friend WithEvents ImageColumn As BrightIdeasSoftware.OLVColumn
    Friend WithEvents LabelColumn As BrightIdeasSoftware.OLVColumn
    Friend WithEvents SymbolImages As System.Windows.Forms.ImageList
    Friend WithEvents FillColorColumn As BrightIdeasSoftware.OLVColumn
    Friend WithEvents SymbolColumn As BrightIdeasSoftware.OLVColumn
    Friend WithEvents LineColorColumn As BrightIdeasSoftware.OLVColumn
    Friend WithEvents SizeColumn As BrightIdeasSoftware.OLVColumn
    Friend WithEvents SelectList As System.Windows.Forms.ListBox
    Friend WithEvents CategoryOption As System.Windows.Forms.RadioButton
    Friend WithEvents NameOption As System.Windows.Forms.RadioButton
    Friend WithEvents LabelsCheck As System.Windows.Forms.CheckBox
    Friend WithEvents PositionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Position9Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position8Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position7Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position6Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position5Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position4Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position3Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position2Option As System.Windows.Forms.RadioButton
    Friend WithEvents Position1Option As System.Windows.Forms.RadioButton
    Friend WithEvents BufferBox As System.Windows.Forms.TextBox
    Friend WithEvents BufferLabel As System.Windows.Forms.Label
    Friend WithEvents StackedCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SurfaceCombo As System.Windows.Forms.ComboBox
    Friend WithEvents SurfaceLabel As System.Windows.Forms.Label
    Friend WithEvents GraphTypeLabel As System.Windows.Forms.Label
    Friend WithEvents GraphTypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LineTypeColumn As BrightIdeasSoftware.OLVColumn
End Class
End Namespace
