Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_ProfileOptions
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
        Me.OptionsTab = New System.Windows.Forms.TabControl
        Me.GeneralTab = New System.Windows.Forms.TabPage
        Me.FillGroup = New System.Windows.Forms.GroupBox
        Me.HatchLabel = New System.Windows.Forms.Label
        Me.FillColor2Label = New System.Windows.Forms.Label
        Me.FillColor2Button = New System.Windows.Forms.Button
        Me.HatchCombo = New System.Windows.Forms.ComboBox
        Me.TransparencyLabel = New System.Windows.Forms.Label
        Me.TransparencyCombo = New System.Windows.Forms.ComboBox
        Me.FillColorLabel = New System.Windows.Forms.Label
        Me.FillTypeLabel = New System.Windows.Forms.Label
        Me.FillTypeCombo = New System.Windows.Forms.ComboBox
        Me.FillColorButton = New System.Windows.Forms.Button
        Me.GradientCombo = New System.Windows.Forms.ComboBox
        Me.GradientLabel = New System.Windows.Forms.Label
        Me.LayerLabel = New System.Windows.Forms.Label
        Me.LineGroup = New System.Windows.Forms.GroupBox
        Me.LineWidthLabel = New System.Windows.Forms.Label
        Me.LineThicknessCombo = New System.Windows.Forms.ComboBox
        Me.LineColorLabel = New System.Windows.Forms.Label
        Me.LineStyleLabel = New System.Windows.Forms.Label
        Me.LineTypeCombo = New System.Windows.Forms.ComboBox
        Me.LineColorButton = New System.Windows.Forms.Button
        Me.LayerNameBox = New System.Windows.Forms.TextBox
        Me.DataPointsTab = New System.Windows.Forms.TabPage
        Me.DataVisibleCheck = New System.Windows.Forms.CheckBox
        Me.VerticalsGroup = New System.Windows.Forms.GroupBox
        Me.VerticalWidthCombo = New System.Windows.Forms.ComboBox
        Me.VerticalColorLabel = New System.Windows.Forms.Label
        Me.VerticalWidthLabel = New System.Windows.Forms.Label
        Me.VerticalColorButton = New System.Windows.Forms.Button
        Me.VerticalStyleLabel = New System.Windows.Forms.Label
        Me.VerticalStyleCombo = New System.Windows.Forms.ComboBox
        Me.VerticalVertexCheck = New System.Windows.Forms.CheckBox
        Me.VerticalMinCheck = New System.Windows.Forms.CheckBox
        Me.VerticalMaxCheck = New System.Windows.Forms.CheckBox
        Me.DataPointsGroup = New System.Windows.Forms.GroupBox
        Me.PointTypeCombo = New System.Windows.Forms.ComboBox
        Me.PointTypeLabel = New System.Windows.Forms.Label
        Me.PointLineLabel = New System.Windows.Forms.Label
        Me.PointFillLabel = New System.Windows.Forms.Label
        Me.PointLineButton = New System.Windows.Forms.Button
        Me.PointFillButton = New System.Windows.Forms.Button
        Me.PointSizeLabel = New System.Windows.Forms.Label
        Me.PointSizeCombo = New System.Windows.Forms.ComboBox
        Me.VerticesCheck = New System.Windows.Forms.CheckBox
        Me.AtMinCheck = New System.Windows.Forms.CheckBox
        Me.AtMaxCheck = New System.Windows.Forms.CheckBox
        Me.LabelsTab = New System.Windows.Forms.TabPage
        Me.PointLabelsGroup = New System.Windows.Forms.GroupBox
        Me.PositionGroup = New System.Windows.Forms.GroupBox
        Me.Position9Radio = New System.Windows.Forms.RadioButton
        Me.Position8Radio = New System.Windows.Forms.RadioButton
        Me.Position7Radio = New System.Windows.Forms.RadioButton
        Me.Position6Radio = New System.Windows.Forms.RadioButton
        Me.Position5Radio = New System.Windows.Forms.RadioButton
        Me.Position4Radio = New System.Windows.Forms.RadioButton
        Me.Position3Radio = New System.Windows.Forms.RadioButton
        Me.Position2Radio = New System.Windows.Forms.RadioButton
        Me.Position1Radio = New System.Windows.Forms.RadioButton
        Me.LabelLineButton = New System.Windows.Forms.Button
        Me.LabelLineLabel = New System.Windows.Forms.Label
        Me.LabelBackLabel = New System.Windows.Forms.Label
        Me.LabelBackButton = New System.Windows.Forms.Button
        Me.LabelBackCheck = New System.Windows.Forms.CheckBox
        Me.PrecisionCombo = New System.Windows.Forms.ComboBox
        Me.PrecisionLabel = New System.Windows.Forms.Label
        Me.LabelFontButton = New System.Windows.Forms.Button
        Me.LabelVertexCheck = New System.Windows.Forms.CheckBox
        Me.LabelMinCheck = New System.Windows.Forms.CheckBox
        Me.LabelMaxCheck = New System.Windows.Forms.CheckBox
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ColorPicker = New System.Windows.Forms.ColorDialog
        Me.LabelFontDialog = New System.Windows.Forms.FontDialog
        Me.OptionsTab.SuspendLayout()
        Me.GeneralTab.SuspendLayout()
        Me.FillGroup.SuspendLayout()
        Me.LineGroup.SuspendLayout()
        Me.DataPointsTab.SuspendLayout()
        Me.VerticalsGroup.SuspendLayout()
        Me.DataPointsGroup.SuspendLayout()
        Me.LabelsTab.SuspendLayout()
        Me.PointLabelsGroup.SuspendLayout()
        Me.PositionGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'OptionsTab
        '
        Me.OptionsTab.Controls.Add(Me.GeneralTab)
        Me.OptionsTab.Controls.Add(Me.DataPointsTab)
        Me.OptionsTab.Controls.Add(Me.LabelsTab)
        Me.OptionsTab.Location = New System.Drawing.Point(3, 3)
        Me.OptionsTab.Name = "OptionsTab"
        Me.OptionsTab.SelectedIndex = 0
        Me.OptionsTab.Size = New System.Drawing.Size(311, 281)
        Me.OptionsTab.TabIndex = 2
        '
        'GeneralTab
        '
        Me.GeneralTab.Controls.Add(Me.FillGroup)
        Me.GeneralTab.Controls.Add(Me.LayerLabel)
        Me.GeneralTab.Controls.Add(Me.LineGroup)
        Me.GeneralTab.Controls.Add(Me.LayerNameBox)
        Me.GeneralTab.Location = New System.Drawing.Point(4, 22)
        Me.GeneralTab.Name = "GeneralTab"
        Me.GeneralTab.Padding = New System.Windows.Forms.Padding(3)
        Me.GeneralTab.Size = New System.Drawing.Size(303, 255)
        Me.GeneralTab.TabIndex = 0
        Me.GeneralTab.Text = "General"
        Me.GeneralTab.UseVisualStyleBackColor = True
        '
        'FillGroup
        '
        Me.FillGroup.Controls.Add(Me.HatchLabel)
        Me.FillGroup.Controls.Add(Me.FillColor2Label)
        Me.FillGroup.Controls.Add(Me.FillColor2Button)
        Me.FillGroup.Controls.Add(Me.HatchCombo)
        Me.FillGroup.Controls.Add(Me.TransparencyLabel)
        Me.FillGroup.Controls.Add(Me.TransparencyCombo)
        Me.FillGroup.Controls.Add(Me.FillColorLabel)
        Me.FillGroup.Controls.Add(Me.FillTypeLabel)
        Me.FillGroup.Controls.Add(Me.FillTypeCombo)
        Me.FillGroup.Controls.Add(Me.FillColorButton)
        Me.FillGroup.Controls.Add(Me.GradientCombo)
        Me.FillGroup.Controls.Add(Me.GradientLabel)
        Me.FillGroup.Location = New System.Drawing.Point(7, 126)
        Me.FillGroup.Name = "FillGroup"
        Me.FillGroup.Size = New System.Drawing.Size(289, 121)
        Me.FillGroup.TabIndex = 6
        Me.FillGroup.TabStop = False
        Me.FillGroup.Text = "Fill"
        '
        'HatchLabel
        '
        Me.HatchLabel.AutoSize = True
        Me.HatchLabel.Location = New System.Drawing.Point(134, 75)
        Me.HatchLabel.Name = "HatchLabel"
        Me.HatchLabel.Size = New System.Drawing.Size(65, 13)
        Me.HatchLabel.TabIndex = 13
        Me.HatchLabel.Text = "Label Field:"
        '
        'FillColor2Label
        '
        Me.FillColor2Label.AutoSize = True
        Me.FillColor2Label.Location = New System.Drawing.Point(210, 25)
        Me.FillColor2Label.Name = "FillColor2Label"
        Me.FillColor2Label.Size = New System.Drawing.Size(56, 13)
        Me.FillColor2Label.TabIndex = 12
        Me.FillColor2Label.Text = "Precision"
        '
        'FillColor2Button
        '
        Me.FillColor2Button.Location = New System.Drawing.Point(213, 45)
        Me.FillColor2Button.Name = "FillColor2Button"
        Me.FillColor2Button.Size = New System.Drawing.Size(70, 22)
        Me.FillColor2Button.TabIndex = 11
        Me.FillColor2Button.UseVisualStyleBackColor = True
        '
        'HatchCombo
        '
        Me.HatchCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HatchCombo.FormattingEnabled = True
        Me.HatchCombo.Location = New System.Drawing.Point(137, 95)
        Me.HatchCombo.Name = "HatchCombo"
        Me.HatchCombo.Size = New System.Drawing.Size(144, 21)
        Me.HatchCombo.TabIndex = 10
        '
        'TransparencyLabel
        '
        Me.TransparencyLabel.AutoSize = True
        Me.TransparencyLabel.Location = New System.Drawing.Point(11, 75)
        Me.TransparencyLabel.Name = "TransparencyLabel"
        Me.TransparencyLabel.Size = New System.Drawing.Size(75, 13)
        Me.TransparencyLabel.TabIndex = 9
        Me.TransparencyLabel.Text = "Label Digits:"
        '
        'TransparencyCombo
        '
        Me.TransparencyCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TransparencyCombo.FormattingEnabled = True
        Me.TransparencyCombo.Location = New System.Drawing.Point(14, 95)
        Me.TransparencyCombo.Name = "TransparencyCombo"
        Me.TransparencyCombo.Size = New System.Drawing.Size(72, 21)
        Me.TransparencyCombo.TabIndex = 8
        '
        'FillColorLabel
        '
        Me.FillColorLabel.AutoSize = True
        Me.FillColorLabel.Location = New System.Drawing.Point(134, 25)
        Me.FillColorLabel.Name = "FillColorLabel"
        Me.FillColorLabel.Size = New System.Drawing.Size(34, 13)
        Me.FillColorLabel.TabIndex = 7
        Me.FillColorLabel.Text = "Color"
        '
        'FillTypeLabel
        '
        Me.FillTypeLabel.AutoSize = True
        Me.FillTypeLabel.Location = New System.Drawing.Point(11, 25)
        Me.FillTypeLabel.Name = "FillTypeLabel"
        Me.FillTypeLabel.Size = New System.Drawing.Size(49, 13)
        Me.FillTypeLabel.TabIndex = 6
        Me.FillTypeLabel.Text = "Label Me:"
        '
        'FillTypeCombo
        '
        Me.FillTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FillTypeCombo.FormattingEnabled = True
        Me.FillTypeCombo.Location = New System.Drawing.Point(14, 45)
        Me.FillTypeCombo.Name = "FillTypeCombo"
        Me.FillTypeCombo.Size = New System.Drawing.Size(117, 21)
        Me.FillTypeCombo.TabIndex = 5
        '
        'FillColorButton
        '
        Me.FillColorButton.Location = New System.Drawing.Point(137, 45)
        Me.FillColorButton.Name = "FillColorButton"
        Me.FillColorButton.Size = New System.Drawing.Size(70, 22)
        Me.FillColorButton.TabIndex = 4
        Me.FillColorButton.UseVisualStyleBackColor = True
        '
        'GradientCombo
        '
        Me.GradientCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GradientCombo.FormattingEnabled = True
        Me.GradientCombo.Location = New System.Drawing.Point(137, 95)
        Me.GradientCombo.Name = "GradientCombo"
        Me.GradientCombo.Size = New System.Drawing.Size(144, 21)
        Me.GradientCombo.TabIndex = 14
        '
        'GradientLabel
        '
        Me.GradientLabel.AutoSize = True
        Me.GradientLabel.Location = New System.Drawing.Point(134, 75)
        Me.GradientLabel.Name = "GradientLabel"
        Me.GradientLabel.Size = New System.Drawing.Size(76, 13)
        Me.GradientLabel.TabIndex = 15
        Me.GradientLabel.Text = "Symbol Digits:"
        '
        'LayerLabel
        '
        Me.LayerLabel.AutoSize = True
        Me.LayerLabel.Location = New System.Drawing.Point(18, 16)
        Me.LayerLabel.Name = "LayerLabel"
        Me.LayerLabel.Size = New System.Drawing.Size(36, 13)
        Me.LayerLabel.TabIndex = 5
        Me.LayerLabel.Text = "Layer:"
        '
        'LineGroup
        '
        Me.LineGroup.Controls.Add(Me.LineWidthLabel)
        Me.LineGroup.Controls.Add(Me.LineThicknessCombo)
        Me.LineGroup.Controls.Add(Me.LineColorLabel)
        Me.LineGroup.Controls.Add(Me.LineStyleLabel)
        Me.LineGroup.Controls.Add(Me.LineTypeCombo)
        Me.LineGroup.Controls.Add(Me.LineColorButton)
        Me.LineGroup.Location = New System.Drawing.Point(7, 39)
        Me.LineGroup.Name = "LineGroup"
        Me.LineGroup.Size = New System.Drawing.Size(289, 81)
        Me.LineGroup.TabIndex = 0
        Me.LineGroup.TabStop = False
        Me.LineGroup.Text = "Profile"
        '
        'LineWidthLabel
        '
        Me.LineWidthLabel.AutoSize = True
        Me.LineWidthLabel.Location = New System.Drawing.Point(210, 25)
        Me.LineWidthLabel.Name = "LineWidthLabel"
        Me.LineWidthLabel.Size = New System.Drawing.Size(61, 13)
        Me.LineWidthLabel.TabIndex = 9
        Me.LineWidthLabel.Text = "Line Width"
        '
        'LineThicknessCombo
        '
        Me.LineThicknessCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LineThicknessCombo.FormattingEnabled = True
        Me.LineThicknessCombo.Location = New System.Drawing.Point(213, 45)
        Me.LineThicknessCombo.Name = "LineThicknessCombo"
        Me.LineThicknessCombo.Size = New System.Drawing.Size(70, 21)
        Me.LineThicknessCombo.TabIndex = 8
        '
        'LineColorLabel
        '
        Me.LineColorLabel.AutoSize = True
        Me.LineColorLabel.Location = New System.Drawing.Point(134, 25)
        Me.LineColorLabel.Name = "LineColorLabel"
        Me.LineColorLabel.Size = New System.Drawing.Size(34, 13)
        Me.LineColorLabel.TabIndex = 7
        Me.LineColorLabel.Text = "Color"
        '
        'LineStyleLabel
        '
        Me.LineStyleLabel.AutoSize = True
        Me.LineStyleLabel.Location = New System.Drawing.Point(11, 25)
        Me.LineStyleLabel.Name = "LineStyleLabel"
        Me.LineStyleLabel.Size = New System.Drawing.Size(56, 13)
        Me.LineStyleLabel.TabIndex = 6
        Me.LineStyleLabel.Text = "Line Style"
        '
        'LineTypeCombo
        '
        Me.LineTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LineTypeCombo.FormattingEnabled = True
        Me.LineTypeCombo.Location = New System.Drawing.Point(14, 45)
        Me.LineTypeCombo.Name = "LineTypeCombo"
        Me.LineTypeCombo.Size = New System.Drawing.Size(117, 21)
        Me.LineTypeCombo.TabIndex = 5
        '
        'LineColorButton
        '
        Me.LineColorButton.Location = New System.Drawing.Point(137, 45)
        Me.LineColorButton.Name = "LineColorButton"
        Me.LineColorButton.Size = New System.Drawing.Size(70, 22)
        Me.LineColorButton.TabIndex = 4
        Me.LineColorButton.UseVisualStyleBackColor = True
        '
        'LayerNameBox
        '
        Me.LayerNameBox.Location = New System.Drawing.Point(71, 13)
        Me.LayerNameBox.Name = "LayerNameBox"
        Me.LayerNameBox.ReadOnly = True
        Me.LayerNameBox.Size = New System.Drawing.Size(225, 20)
        Me.LayerNameBox.TabIndex = 1
        Me.LayerNameBox.Text = "Default"
        '
        'DataPointsTab
        '
        Me.DataPointsTab.Controls.Add(Me.DataVisibleCheck)
        Me.DataPointsTab.Controls.Add(Me.VerticalsGroup)
        Me.DataPointsTab.Controls.Add(Me.DataPointsGroup)
        Me.DataPointsTab.Location = New System.Drawing.Point(4, 22)
        Me.DataPointsTab.Name = "DataPointsTab"
        Me.DataPointsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.DataPointsTab.Size = New System.Drawing.Size(303, 255)
        Me.DataPointsTab.TabIndex = 1
        Me.DataPointsTab.Text = "Data Points"
        Me.DataPointsTab.UseVisualStyleBackColor = True
        '
        'DataVisibleCheck
        '
        Me.DataVisibleCheck.AutoSize = True
        Me.DataVisibleCheck.Location = New System.Drawing.Point(12, 15)
        Me.DataVisibleCheck.Name = "DataVisibleCheck"
        Me.DataVisibleCheck.Size = New System.Drawing.Size(118, 17)
        Me.DataVisibleCheck.TabIndex = 3
        Me.DataVisibleCheck.Text = "Show Data Points"
        Me.DataVisibleCheck.UseVisualStyleBackColor = True
        '
        'VerticalsGroup
        '
        Me.VerticalsGroup.Controls.Add(Me.VerticalWidthCombo)
        Me.VerticalsGroup.Controls.Add(Me.VerticalColorLabel)
        Me.VerticalsGroup.Controls.Add(Me.VerticalWidthLabel)
        Me.VerticalsGroup.Controls.Add(Me.VerticalColorButton)
        Me.VerticalsGroup.Controls.Add(Me.VerticalStyleLabel)
        Me.VerticalsGroup.Controls.Add(Me.VerticalStyleCombo)
        Me.VerticalsGroup.Controls.Add(Me.VerticalVertexCheck)
        Me.VerticalsGroup.Controls.Add(Me.VerticalMinCheck)
        Me.VerticalsGroup.Controls.Add(Me.VerticalMaxCheck)
        Me.VerticalsGroup.Location = New System.Drawing.Point(5, 149)
        Me.VerticalsGroup.Name = "VerticalsGroup"
        Me.VerticalsGroup.Size = New System.Drawing.Size(291, 100)
        Me.VerticalsGroup.TabIndex = 2
        Me.VerticalsGroup.TabStop = False
        Me.VerticalsGroup.Text = "Verticals at..."
        '
        'VerticalWidthCombo
        '
        Me.VerticalWidthCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.VerticalWidthCombo.FormattingEnabled = True
        Me.VerticalWidthCombo.Location = New System.Drawing.Point(129, 70)
        Me.VerticalWidthCombo.Name = "VerticalWidthCombo"
        Me.VerticalWidthCombo.Size = New System.Drawing.Size(56, 21)
        Me.VerticalWidthCombo.TabIndex = 15
        '
        'VerticalColorLabel
        '
        Me.VerticalColorLabel.AutoSize = True
        Me.VerticalColorLabel.Location = New System.Drawing.Point(210, 50)
        Me.VerticalColorLabel.Name = "VerticalColorLabel"
        Me.VerticalColorLabel.Size = New System.Drawing.Size(34, 13)
        Me.VerticalColorLabel.TabIndex = 14
        Me.VerticalColorLabel.Text = "Color"
        '
        'VerticalWidthLabel
        '
        Me.VerticalWidthLabel.AutoSize = True
        Me.VerticalWidthLabel.Location = New System.Drawing.Point(126, 50)
        Me.VerticalWidthLabel.Name = "VerticalWidthLabel"
        Me.VerticalWidthLabel.Size = New System.Drawing.Size(38, 13)
        Me.VerticalWidthLabel.TabIndex = 13
        Me.VerticalWidthLabel.Text = "Width"
        '
        'VerticalColorButton
        '
        Me.VerticalColorButton.Location = New System.Drawing.Point(213, 68)
        Me.VerticalColorButton.Name = "VerticalColorButton"
        Me.VerticalColorButton.Size = New System.Drawing.Size(52, 23)
        Me.VerticalColorButton.TabIndex = 12
        Me.VerticalColorButton.UseVisualStyleBackColor = True
        '
        'VerticalStyleLabel
        '
        Me.VerticalStyleLabel.AutoSize = True
        Me.VerticalStyleLabel.Location = New System.Drawing.Point(2, 50)
        Me.VerticalStyleLabel.Name = "VerticalStyleLabel"
        Me.VerticalStyleLabel.Size = New System.Drawing.Size(56, 13)
        Me.VerticalStyleLabel.TabIndex = 10
        Me.VerticalStyleLabel.Text = "Line Style"
        '
        'VerticalStyleCombo
        '
        Me.VerticalStyleCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.VerticalStyleCombo.FormattingEnabled = True
        Me.VerticalStyleCombo.Location = New System.Drawing.Point(5, 70)
        Me.VerticalStyleCombo.Name = "VerticalStyleCombo"
        Me.VerticalStyleCombo.Size = New System.Drawing.Size(89, 21)
        Me.VerticalStyleCombo.TabIndex = 9
        '
        'VerticalVertexCheck
        '
        Me.VerticalVertexCheck.AutoSize = True
        Me.VerticalVertexCheck.Location = New System.Drawing.Point(191, 25)
        Me.VerticalVertexCheck.Name = "VerticalVertexCheck"
        Me.VerticalVertexCheck.Size = New System.Drawing.Size(77, 17)
        Me.VerticalVertexCheck.TabIndex = 2
        Me.VerticalVertexCheck.Text = "Vertexes"
        Me.VerticalVertexCheck.UseVisualStyleBackColor = True
        '
        'VerticalMinCheck
        '
        Me.VerticalMinCheck.AutoSize = True
        Me.VerticalMinCheck.Location = New System.Drawing.Point(99, 25)
        Me.VerticalMinCheck.Name = "VerticalMinCheck"
        Me.VerticalMinCheck.Size = New System.Drawing.Size(86, 17)
        Me.VerticalMinCheck.TabIndex = 1
        Me.VerticalMinCheck.Text = "Local Min's"
        Me.VerticalMinCheck.UseVisualStyleBackColor = True
        '
        'VerticalMaxCheck
        '
        Me.VerticalMaxCheck.AutoSize = True
        Me.VerticalMaxCheck.Location = New System.Drawing.Point(4, 25)
        Me.VerticalMaxCheck.Name = "VerticalMaxCheck"
        Me.VerticalMaxCheck.Size = New System.Drawing.Size(89, 17)
        Me.VerticalMaxCheck.TabIndex = 0
        Me.VerticalMaxCheck.Text = "Local Max's"
        Me.VerticalMaxCheck.UseVisualStyleBackColor = True
        '
        'DataPointsGroup
        '
        Me.DataPointsGroup.Controls.Add(Me.PointTypeCombo)
        Me.DataPointsGroup.Controls.Add(Me.PointTypeLabel)
        Me.DataPointsGroup.Controls.Add(Me.PointLineLabel)
        Me.DataPointsGroup.Controls.Add(Me.PointFillLabel)
        Me.DataPointsGroup.Controls.Add(Me.PointLineButton)
        Me.DataPointsGroup.Controls.Add(Me.PointFillButton)
        Me.DataPointsGroup.Controls.Add(Me.PointSizeLabel)
        Me.DataPointsGroup.Controls.Add(Me.PointSizeCombo)
        Me.DataPointsGroup.Controls.Add(Me.VerticesCheck)
        Me.DataPointsGroup.Controls.Add(Me.AtMinCheck)
        Me.DataPointsGroup.Controls.Add(Me.AtMaxCheck)
        Me.DataPointsGroup.Location = New System.Drawing.Point(5, 41)
        Me.DataPointsGroup.Name = "DataPointsGroup"
        Me.DataPointsGroup.Size = New System.Drawing.Size(292, 102)
        Me.DataPointsGroup.TabIndex = 0
        Me.DataPointsGroup.TabStop = False
        Me.DataPointsGroup.Text = "Data Points"
        '
        'PointTypeCombo
        '
        Me.PointTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PointTypeCombo.FormattingEnabled = True
        Me.PointTypeCombo.Location = New System.Drawing.Point(3, 74)
        Me.PointTypeCombo.Name = "PointTypeCombo"
        Me.PointTypeCombo.Size = New System.Drawing.Size(102, 21)
        Me.PointTypeCombo.TabIndex = 16
        '
        'PointTypeLabel
        '
        Me.PointTypeLabel.AutoSize = True
        Me.PointTypeLabel.Location = New System.Drawing.Point(0, 55)
        Me.PointTypeLabel.Name = "PointTypeLabel"
        Me.PointTypeLabel.Size = New System.Drawing.Size(34, 13)
        Me.PointTypeLabel.TabIndex = 15
        Me.PointTypeLabel.Text = "Point Type:"
        '
        'PointLineLabel
        '
        Me.PointLineLabel.AutoSize = True
        Me.PointLineLabel.Location = New System.Drawing.Point(228, 55)
        Me.PointLineLabel.Name = "PointLineLabel"
        Me.PointLineLabel.Size = New System.Drawing.Size(57, 13)
        Me.PointLineLabel.TabIndex = 14
        Me.PointLineLabel.Text = "Point Line"
        '
        'PointFillLabel
        '
        Me.PointFillLabel.AutoSize = True
        Me.PointFillLabel.Location = New System.Drawing.Point(167, 55)
        Me.PointFillLabel.Name = "PointFillLabel"
        Me.PointFillLabel.Size = New System.Drawing.Size(49, 13)
        Me.PointFillLabel.TabIndex = 13
        Me.PointFillLabel.Text = "Point Fill"
        '
        'PointLineButton
        '
        Me.PointLineButton.Location = New System.Drawing.Point(228, 72)
        Me.PointLineButton.Name = "PointLineButton"
        Me.PointLineButton.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PointLineButton.Size = New System.Drawing.Size(52, 23)
        Me.PointLineButton.TabIndex = 12
        Me.PointLineButton.UseVisualStyleBackColor = True
        '
        'PointFillButton
        '
        Me.PointFillButton.Location = New System.Drawing.Point(170, 72)
        Me.PointFillButton.Name = "PointFillButton"
        Me.PointFillButton.Size = New System.Drawing.Size(52, 23)
        Me.PointFillButton.TabIndex = 11
        Me.PointFillButton.UseVisualStyleBackColor = True
        '
        'PointSizeLabel
        '
        Me.PointSizeLabel.AutoSize = True
        Me.PointSizeLabel.Location = New System.Drawing.Point(113, 55)
        Me.PointSizeLabel.Name = "PointSizeLabel"
        Me.PointSizeLabel.Size = New System.Drawing.Size(30, 13)
        Me.PointSizeLabel.TabIndex = 10
        Me.PointSizeLabel.Text = "Size"
        '
        'PointSizeCombo
        '
        Me.PointSizeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PointSizeCombo.FormattingEnabled = True
        Me.PointSizeCombo.Location = New System.Drawing.Point(116, 74)
        Me.PointSizeCombo.Name = "PointSizeCombo"
        Me.PointSizeCombo.Size = New System.Drawing.Size(48, 21)
        Me.PointSizeCombo.TabIndex = 9
        '
        'VerticesCheck
        '
        Me.VerticesCheck.AutoSize = True
        Me.VerticesCheck.Location = New System.Drawing.Point(193, 25)
        Me.VerticesCheck.Name = "VerticesCheck"
        Me.VerticesCheck.Size = New System.Drawing.Size(77, 17)
        Me.VerticesCheck.TabIndex = 2
        Me.VerticesCheck.Text = "Vertexes"
        Me.VerticesCheck.UseVisualStyleBackColor = True
        '
        'AtMinCheck
        '
        Me.AtMinCheck.AutoSize = True
        Me.AtMinCheck.Location = New System.Drawing.Point(101, 25)
        Me.AtMinCheck.Name = "AtMinCheck"
        Me.AtMinCheck.Size = New System.Drawing.Size(86, 17)
        Me.AtMinCheck.TabIndex = 1
        Me.AtMinCheck.Text = "Local Min's"
        Me.AtMinCheck.UseVisualStyleBackColor = True
        '
        'AtMaxCheck
        '
        Me.AtMaxCheck.AutoSize = True
        Me.AtMaxCheck.Location = New System.Drawing.Point(6, 25)
        Me.AtMaxCheck.Name = "AtMaxCheck"
        Me.AtMaxCheck.Size = New System.Drawing.Size(89, 17)
        Me.AtMaxCheck.TabIndex = 0
        Me.AtMaxCheck.Text = "Local Max's"
        Me.AtMaxCheck.UseVisualStyleBackColor = True
        '
        'LabelsTab
        '
        Me.LabelsTab.Controls.Add(Me.PointLabelsGroup)
        Me.LabelsTab.Location = New System.Drawing.Point(4, 22)
        Me.LabelsTab.Name = "LabelsTab"
        Me.LabelsTab.Size = New System.Drawing.Size(303, 255)
        Me.LabelsTab.TabIndex = 2
        Me.LabelsTab.Text = "Labels"
        Me.LabelsTab.UseVisualStyleBackColor = True
        '
        'PointLabelsGroup
        '
        Me.PointLabelsGroup.Controls.Add(Me.PositionGroup)
        Me.PointLabelsGroup.Controls.Add(Me.LabelLineButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelLineLabel)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackLabel)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelBackCheck)
        Me.PointLabelsGroup.Controls.Add(Me.PrecisionCombo)
        Me.PointLabelsGroup.Controls.Add(Me.PrecisionLabel)
        Me.PointLabelsGroup.Controls.Add(Me.LabelFontButton)
        Me.PointLabelsGroup.Controls.Add(Me.LabelVertexCheck)
        Me.PointLabelsGroup.Controls.Add(Me.LabelMinCheck)
        Me.PointLabelsGroup.Controls.Add(Me.LabelMaxCheck)
        Me.PointLabelsGroup.Location = New System.Drawing.Point(6, 3)
        Me.PointLabelsGroup.Name = "PointLabelsGroup"
        Me.PointLabelsGroup.Size = New System.Drawing.Size(294, 249)
        Me.PointLabelsGroup.TabIndex = 2
        Me.PointLabelsGroup.TabStop = False
        Me.PointLabelsGroup.Text = "Point Labels"
        '
        'PositionGroup
        '
        Me.PositionGroup.Controls.Add(Me.Position9Radio)
        Me.PositionGroup.Controls.Add(Me.Position8Radio)
        Me.PositionGroup.Controls.Add(Me.Position7Radio)
        Me.PositionGroup.Controls.Add(Me.Position6Radio)
        Me.PositionGroup.Controls.Add(Me.Position5Radio)
        Me.PositionGroup.Controls.Add(Me.Position4Radio)
        Me.PositionGroup.Controls.Add(Me.Position3Radio)
        Me.PositionGroup.Controls.Add(Me.Position2Radio)
        Me.PositionGroup.Controls.Add(Me.Position1Radio)
        Me.PositionGroup.Location = New System.Drawing.Point(174, 104)
        Me.PositionGroup.Name = "PositionGroup"
        Me.PositionGroup.Size = New System.Drawing.Size(99, 100)
        Me.PositionGroup.TabIndex = 31
        Me.PositionGroup.TabStop = False
        Me.PositionGroup.Text = "Label Position"
        '
        'Position9Radio
        '
        Me.Position9Radio.AutoSize = True
        Me.Position9Radio.Location = New System.Drawing.Point(74, 79)
        Me.Position9Radio.Name = "Position9Radio"
        Me.Position9Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position9Radio.TabIndex = 38
        Me.Position9Radio.TabStop = True
        Me.Position9Radio.UseVisualStyleBackColor = True
        '
        'Position8Radio
        '
        Me.Position8Radio.AutoSize = True
        Me.Position8Radio.Location = New System.Drawing.Point(44, 79)
        Me.Position8Radio.Name = "Position8Radio"
        Me.Position8Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position8Radio.TabIndex = 37
        Me.Position8Radio.TabStop = True
        Me.Position8Radio.UseVisualStyleBackColor = True
        '
        'Position7Radio
        '
        Me.Position7Radio.AutoSize = True
        Me.Position7Radio.Location = New System.Drawing.Point(14, 79)
        Me.Position7Radio.Name = "Position7Radio"
        Me.Position7Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position7Radio.TabIndex = 36
        Me.Position7Radio.TabStop = True
        Me.Position7Radio.UseVisualStyleBackColor = True
        '
        'Position6Radio
        '
        Me.Position6Radio.AutoSize = True
        Me.Position6Radio.Location = New System.Drawing.Point(74, 49)
        Me.Position6Radio.Name = "Position6Radio"
        Me.Position6Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position6Radio.TabIndex = 35
        Me.Position6Radio.TabStop = True
        Me.Position6Radio.UseVisualStyleBackColor = True
        '
        'Position5Radio
        '
        Me.Position5Radio.AutoSize = True
        Me.Position5Radio.Location = New System.Drawing.Point(44, 49)
        Me.Position5Radio.Name = "Position5Radio"
        Me.Position5Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position5Radio.TabIndex = 34
        Me.Position5Radio.TabStop = True
        Me.Position5Radio.UseVisualStyleBackColor = True
        '
        'Position4Radio
        '
        Me.Position4Radio.AutoSize = True
        Me.Position4Radio.Location = New System.Drawing.Point(14, 49)
        Me.Position4Radio.Name = "Position4Radio"
        Me.Position4Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position4Radio.TabIndex = 33
        Me.Position4Radio.TabStop = True
        Me.Position4Radio.UseVisualStyleBackColor = True
        '
        'Position3Radio
        '
        Me.Position3Radio.AutoSize = True
        Me.Position3Radio.Location = New System.Drawing.Point(74, 19)
        Me.Position3Radio.Name = "Position3Radio"
        Me.Position3Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position3Radio.TabIndex = 32
        Me.Position3Radio.TabStop = True
        Me.Position3Radio.UseVisualStyleBackColor = True
        '
        'Position2Radio
        '
        Me.Position2Radio.AutoSize = True
        Me.Position2Radio.Location = New System.Drawing.Point(44, 19)
        Me.Position2Radio.Name = "Position2Radio"
        Me.Position2Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position2Radio.TabIndex = 31
        Me.Position2Radio.TabStop = True
        Me.Position2Radio.UseVisualStyleBackColor = True
        '
        'Position1Radio
        '
        Me.Position1Radio.AutoSize = True
        Me.Position1Radio.Location = New System.Drawing.Point(14, 19)
        Me.Position1Radio.Name = "Position1Radio"
        Me.Position1Radio.Size = New System.Drawing.Size(14, 13)
        Me.Position1Radio.TabIndex = 30
        Me.Position1Radio.TabStop = True
        Me.Position1Radio.UseVisualStyleBackColor = True
        '
        'LabelLineButton
        '
        Me.LabelLineButton.Location = New System.Drawing.Point(74, 168)
        Me.LabelLineButton.Name = "LabelLineButton"
        Me.LabelLineButton.Size = New System.Drawing.Size(30, 23)
        Me.LabelLineButton.TabIndex = 20
        Me.LabelLineButton.UseVisualStyleBackColor = True
        '
        'LabelLineLabel
        '
        Me.LabelLineLabel.AutoSize = True
        Me.LabelLineLabel.Location = New System.Drawing.Point(6, 173)
        Me.LabelLineLabel.Name = "LabelLineLabel"
        Me.LabelLineLabel.Size = New System.Drawing.Size(57, 13)
        Me.LabelLineLabel.TabIndex = 19
        Me.LabelLineLabel.Text = "Point Line"
        '
        'LabelBackLabel
        '
        Me.LabelBackLabel.AutoSize = True
        Me.LabelBackLabel.Location = New System.Drawing.Point(6, 145)
        Me.LabelBackLabel.Name = "LabelBackLabel"
        Me.LabelBackLabel.Size = New System.Drawing.Size(62, 13)
        Me.LabelBackLabel.TabIndex = 18
        Me.LabelBackLabel.Text = "Point Color"
        '
        'LabelBackButton
        '
        Me.LabelBackButton.Location = New System.Drawing.Point(74, 140)
        Me.LabelBackButton.Name = "LabelBackButton"
        Me.LabelBackButton.Size = New System.Drawing.Size(30, 23)
        Me.LabelBackButton.TabIndex = 17
        Me.LabelBackButton.UseVisualStyleBackColor = True
        '
        'LabelBackCheck
        '
        Me.LabelBackCheck.AutoSize = True
        Me.LabelBackCheck.Location = New System.Drawing.Point(9, 117)
        Me.LabelBackCheck.Name = "LabelBackCheck"
        Me.LabelBackCheck.Size = New System.Drawing.Size(141, 17)
        Me.LabelBackCheck.TabIndex = 16
        Me.LabelBackCheck.Text = "At Local Min and Max's"
        Me.LabelBackCheck.UseVisualStyleBackColor = True
        '
        'PrecisionCombo
        '
        Me.PrecisionCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PrecisionCombo.FormattingEnabled = True
        Me.PrecisionCombo.Location = New System.Drawing.Point(210, 66)
        Me.PrecisionCombo.Name = "PrecisionCombo"
        Me.PrecisionCombo.Size = New System.Drawing.Size(63, 21)
        Me.PrecisionCombo.TabIndex = 15
        '
        'PrecisionLabel
        '
        Me.PrecisionLabel.AutoSize = True
        Me.PrecisionLabel.Location = New System.Drawing.Point(111, 69)
        Me.PrecisionLabel.Name = "PrecisionLabel"
        Me.PrecisionLabel.Size = New System.Drawing.Size(93, 13)
        Me.PrecisionLabel.TabIndex = 14
        Me.PrecisionLabel.Text = "Label Line Position"
        '
        'LabelFontButton
        '
        Me.LabelFontButton.Location = New System.Drawing.Point(9, 55)
        Me.LabelFontButton.Name = "LabelFontButton"
        Me.LabelFontButton.Size = New System.Drawing.Size(80, 40)
        Me.LabelFontButton.TabIndex = 11
        Me.LabelFontButton.Text = "Font"
        Me.LabelFontButton.UseVisualStyleBackColor = True
        '
        'LabelVertexCheck
        '
        Me.LabelVertexCheck.AutoSize = True
        Me.LabelVertexCheck.Location = New System.Drawing.Point(196, 29)
        Me.LabelVertexCheck.Name = "LabelVertexCheck"
        Me.LabelVertexCheck.Size = New System.Drawing.Size(77, 17)
        Me.LabelVertexCheck.TabIndex = 2
        Me.LabelVertexCheck.Text = "Vertexes"
        Me.LabelVertexCheck.UseVisualStyleBackColor = True
        '
        'LabelMinCheck
        '
        Me.LabelMinCheck.AutoSize = True
        Me.LabelMinCheck.Location = New System.Drawing.Point(104, 29)
        Me.LabelMinCheck.Name = "LabelMinCheck"
        Me.LabelMinCheck.Size = New System.Drawing.Size(86, 17)
        Me.LabelMinCheck.TabIndex = 1
        Me.LabelMinCheck.Text = "Local Min's"
        Me.LabelMinCheck.UseVisualStyleBackColor = True
        '
        'LabelMaxCheck
        '
        Me.LabelMaxCheck.AutoSize = True
        Me.LabelMaxCheck.Location = New System.Drawing.Point(9, 29)
        Me.LabelMaxCheck.Name = "LabelMaxCheck"
        Me.LabelMaxCheck.Size = New System.Drawing.Size(89, 17)
        Me.LabelMaxCheck.TabIndex = 0
        Me.LabelMaxCheck.Text = "Local Max's"
        Me.LabelMaxCheck.UseVisualStyleBackColor = True
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(174, 286)
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.Size = New System.Drawing.Size(67, 23)
        Me.ApplyButton.TabIndex = 3
        Me.ApplyButton.Text = "Apply"
        '
        'CloseButton
        '
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(247, 286)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(67, 23)
        Me.CloseButton.TabIndex = 4
        Me.CloseButton.Text = "Close"
        '
        'LabelFontDialog
        '
        Me.LabelFontDialog.ShowColor = True
        '
        'frmETS_ProfileOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(315, 312)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.OptionsTab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_ProfileOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Edit Profile Symbology"
        Me.OptionsTab.ResumeLayout(False)
        Me.GeneralTab.ResumeLayout(False)
        Me.GeneralTab.PerformLayout()
        Me.FillGroup.ResumeLayout(False)
        Me.FillGroup.PerformLayout()
        Me.LineGroup.ResumeLayout(False)
        Me.LineGroup.PerformLayout()
        Me.DataPointsTab.ResumeLayout(False)
        Me.DataPointsTab.PerformLayout()
        Me.VerticalsGroup.ResumeLayout(False)
        Me.VerticalsGroup.PerformLayout()
        Me.DataPointsGroup.ResumeLayout(False)
        Me.DataPointsGroup.PerformLayout()
        Me.LabelsTab.ResumeLayout(False)
        Me.PointLabelsGroup.ResumeLayout(False)
        Me.PointLabelsGroup.PerformLayout()
        Me.PositionGroup.ResumeLayout(False)
        Me.PositionGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OptionsTab As System.Windows.Forms.TabControl
    Friend WithEvents GeneralTab As System.Windows.Forms.TabPage
    Friend WithEvents LineGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LineColorButton As System.Windows.Forms.Button
    Friend WithEvents LayerNameBox As System.Windows.Forms.TextBox
    Friend WithEvents DataPointsTab As System.Windows.Forms.TabPage
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents LineStyleLabel As System.Windows.Forms.Label
    Friend WithEvents LineTypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LineColorLabel As System.Windows.Forms.Label
    Friend WithEvents FillGroup As System.Windows.Forms.GroupBox
    Friend WithEvents TransparencyLabel As System.Windows.Forms.Label
    Friend WithEvents TransparencyCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FillColorLabel As System.Windows.Forms.Label
    Friend WithEvents FillTypeLabel As System.Windows.Forms.Label
    Friend WithEvents FillTypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FillColorButton As System.Windows.Forms.Button
    Friend WithEvents LineWidthLabel As System.Windows.Forms.Label
    Friend WithEvents LineThicknessCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ColorPicker As System.Windows.Forms.ColorDialog
    Friend WithEvents HatchCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FillColor2Button As System.Windows.Forms.Button
    Friend WithEvents FillColor2Label As System.Windows.Forms.Label
    Friend WithEvents GradientLabel As System.Windows.Forms.Label
    Friend WithEvents GradientCombo As System.Windows.Forms.ComboBox
    Friend WithEvents HatchLabel As System.Windows.Forms.Label
    Friend WithEvents DataPointsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents VerticesCheck As System.Windows.Forms.CheckBox
    Friend WithEvents AtMinCheck As System.Windows.Forms.CheckBox
    Friend WithEvents AtMaxCheck As System.Windows.Forms.CheckBox
    Friend WithEvents PointLineLabel As System.Windows.Forms.Label
    Friend WithEvents PointFillLabel As System.Windows.Forms.Label
    Friend WithEvents PointLineButton As System.Windows.Forms.Button
    Friend WithEvents PointFillButton As System.Windows.Forms.Button
    Friend WithEvents PointSizeLabel As System.Windows.Forms.Label
    Friend WithEvents PointSizeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LabelFontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents VerticalsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents VerticalColorLabel As System.Windows.Forms.Label
    Friend WithEvents VerticalWidthLabel As System.Windows.Forms.Label
    Friend WithEvents VerticalColorButton As System.Windows.Forms.Button
    Friend WithEvents VerticalStyleLabel As System.Windows.Forms.Label
    Friend WithEvents VerticalStyleCombo As System.Windows.Forms.ComboBox
    Friend WithEvents VerticalVertexCheck As System.Windows.Forms.CheckBox
    Friend WithEvents VerticalMinCheck As System.Windows.Forms.CheckBox
    Friend WithEvents VerticalMaxCheck As System.Windows.Forms.CheckBox
    Friend WithEvents VerticalWidthCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PointTypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PointTypeLabel As System.Windows.Forms.Label
    Friend WithEvents LabelsTab As System.Windows.Forms.TabPage
    Friend WithEvents PointLabelsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LabelLineButton As System.Windows.Forms.Button
    Friend WithEvents LabelLineLabel As System.Windows.Forms.Label
    Friend WithEvents LabelBackLabel As System.Windows.Forms.Label
    Friend WithEvents LabelBackButton As System.Windows.Forms.Button
    Friend WithEvents LabelBackCheck As System.Windows.Forms.CheckBox
    Friend WithEvents PrecisionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PrecisionLabel As System.Windows.Forms.Label
    Friend WithEvents LabelFontButton As System.Windows.Forms.Button
    Friend WithEvents LabelVertexCheck As System.Windows.Forms.CheckBox
    Friend WithEvents LabelMinCheck As System.Windows.Forms.CheckBox
    Friend WithEvents LabelMaxCheck As System.Windows.Forms.CheckBox
    Friend WithEvents PositionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Position9Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position8Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position7Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position6Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position5Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position4Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position3Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position2Radio As System.Windows.Forms.RadioButton
    Friend WithEvents Position1Radio As System.Windows.Forms.RadioButton
    Friend WithEvents DataVisibleCheck As System.Windows.Forms.CheckBox
End Class
End Namespace
