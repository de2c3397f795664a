Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_Options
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETS_Options))
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.OptionsTabs = New System.Windows.Forms.TabControl()
        Me.GeneralTab = New System.Windows.Forms.TabPage()
        Me.ChartGroup = New System.Windows.Forms.GroupBox()
        Me.ChartLineWidthLabel = New System.Windows.Forms.Label()
        Me.ChartLineWidthComboBox = New System.Windows.Forms.ComboBox()
        Me.ChartLineColorLabel = New System.Windows.Forms.Label()
        Me.ChartLineStyleLabel = New System.Windows.Forms.Label()
        Me.ChartLineStyleComboBox = New System.Windows.Forms.ComboBox()
        Me.ChartLineColorButton = New System.Windows.Forms.Button()
        Me.ChartGradientLabel = New System.Windows.Forms.Label()
        Me.ChartGradientComboBox = New System.Windows.Forms.ComboBox()
        Me.ChartHatchLabel = New System.Windows.Forms.Label()
        Me.ChartFillColor2Label = New System.Windows.Forms.Label()
        Me.ChartFillColor2Button = New System.Windows.Forms.Button()
        Me.ChartHatchComboBox = New System.Windows.Forms.ComboBox()
        Me.ChartFillColorLabel = New System.Windows.Forms.Label()
        Me.ChartFillTypeLabel = New System.Windows.Forms.Label()
        Me.ChartFillTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.ChartFillColorButton = New System.Windows.Forms.Button()
        Me.BackgroundGroup = New System.Windows.Forms.GroupBox()
        Me.GradientLabel = New System.Windows.Forms.Label()
        Me.GradientComboBox = New System.Windows.Forms.ComboBox()
        Me.HatchLabel = New System.Windows.Forms.Label()
        Me.FillColor2Label = New System.Windows.Forms.Label()
        Me.FillColor2Button = New System.Windows.Forms.Button()
        Me.HatchComboBox = New System.Windows.Forms.ComboBox()
        Me.FillColorLabel = New System.Windows.Forms.Label()
        Me.FillTypeLabel = New System.Windows.Forms.Label()
        Me.FillTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.FillColorButton = New System.Windows.Forms.Button()
        Me.TitleGroup = New System.Windows.Forms.GroupBox()
        Me.TitleLineButton = New System.Windows.Forms.Button()
        Me.TitleLineLabel = New System.Windows.Forms.Label()
        Me.TitleBackLabel = New System.Windows.Forms.Label()
        Me.TitleBackButton = New System.Windows.Forms.Button()
        Me.TitleFontButton = New System.Windows.Forms.Button()
        Me.TitleBackCheckBox = New System.Windows.Forms.CheckBox()
        Me.TitleTextBox = New System.Windows.Forms.TextBox()
        Me.TitleCheckBox = New System.Windows.Forms.CheckBox()
        Me.AxisSettingsTab = New System.Windows.Forms.TabPage()
        Me.TickLinesGroup = New System.Windows.Forms.GroupBox()
        Me.MinorYTickLengthTextBox = New System.Windows.Forms.TextBox()
        Me.MajorYTickLengthTextBox = New System.Windows.Forms.TextBox()
        Me.MinorXTickLengthTextBox = New System.Windows.Forms.TextBox()
        Me.MajorXTickLengthTextBox = New System.Windows.Forms.TextBox()
        Me.MinorXTickVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.MajorYTickVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.MinorYTickVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.MinorXTickWidthComboBox = New System.Windows.Forms.ComboBox()
        Me.MajorYTickWidthComboBox = New System.Windows.Forms.ComboBox()
        Me.MinorYTickWidthComboBox = New System.Windows.Forms.ComboBox()
        Me.MinorYTickColorButton = New System.Windows.Forms.Button()
        Me.MajorYTickColorButton = New System.Windows.Forms.Button()
        Me.MinorXTickColorButton = New System.Windows.Forms.Button()
        Me.MajorXTickVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.MajorXTickWidthComboBox = New System.Windows.Forms.ComboBox()
        Me.MajorXTickColorButton = New System.Windows.Forms.Button()
        Me.TickVisibleLabel = New System.Windows.Forms.Label()
        Me.TickWidthLabel = New System.Windows.Forms.Label()
        Me.TickLengthLabel = New System.Windows.Forms.Label()
        Me.TickColorLabel = New System.Windows.Forms.Label()
        Me.MinorYTickLabel = New System.Windows.Forms.Label()
        Me.MajorYTickLabel = New System.Windows.Forms.Label()
        Me.MinorXTickLabel = New System.Windows.Forms.Label()
        Me.MajorXTickLabel = New System.Windows.Forms.Label()
        Me.GridLinesGroup = New System.Windows.Forms.GroupBox()
        Me.MinorXVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.MajorYVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.MinorYVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.MinorXWidthComboBox = New System.Windows.Forms.ComboBox()
        Me.MajorYWidthComboBox = New System.Windows.Forms.ComboBox()
        Me.MinorYWidthComboBox = New System.Windows.Forms.ComboBox()
        Me.MinorYStyleComboBox = New System.Windows.Forms.ComboBox()
        Me.MajorYStyleComboBox = New System.Windows.Forms.ComboBox()
        Me.MinorXStyleComboBox = New System.Windows.Forms.ComboBox()
        Me.MinorYColorButton = New System.Windows.Forms.Button()
        Me.MajorYColorButton = New System.Windows.Forms.Button()
        Me.MinorXColorButton = New System.Windows.Forms.Button()
        Me.MajorXVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.MajorXWidthComboBox = New System.Windows.Forms.ComboBox()
        Me.MajorXStyleComboBox = New System.Windows.Forms.ComboBox()
        Me.MajorXColorButton = New System.Windows.Forms.Button()
        Me.GridVisibleLabel = New System.Windows.Forms.Label()
        Me.GridWidthLabel = New System.Windows.Forms.Label()
        Me.GridLineStyleLabel = New System.Windows.Forms.Label()
        Me.GridColorLabel = New System.Windows.Forms.Label()
        Me.MinorYGridLabel = New System.Windows.Forms.Label()
        Me.MajorYGridLabel = New System.Windows.Forms.Label()
        Me.MinorXGridLabel = New System.Windows.Forms.Label()
        Me.MajorXGridLabel = New System.Windows.Forms.Label()
        Me.AxisYFontButton = New System.Windows.Forms.Button()
        Me.AxisYFontLabel = New System.Windows.Forms.Label()
        Me.AxisXFontButton = New System.Windows.Forms.Button()
        Me.AxisXFontLabel = New System.Windows.Forms.Label()
        Me.DataDisplayTab = New System.Windows.Forms.TabPage()
        Me.SampleGroup = New System.Windows.Forms.GroupBox()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.SampleCheckBox = New System.Windows.Forms.CheckBox()
        Me.SampleDistanceLabel = New System.Windows.Forms.Label()
        Me.SampleDistanceTextBox = New System.Windows.Forms.TextBox()
        Me.BaseGroup = New System.Windows.Forms.GroupBox()
        Me.UserBaseRadio = New System.Windows.Forms.RadioButton()
        Me.AutoBaseRadio = New System.Windows.Forms.RadioButton()
        Me.MaxElevationLabel = New System.Windows.Forms.Label()
        Me.MinElevationLabel = New System.Windows.Forms.Label()
        Me.ChartBaseTextBox = New System.Windows.Forms.TextBox()
        Me.ZScaleGroup = New System.Windows.Forms.GroupBox()
        Me.ZScaleTextBox = New System.Windows.Forms.TextBox()
        Me.UserZScaleRadio = New System.Windows.Forms.RadioButton()
        Me.AutoZScaleRadio = New System.Windows.Forms.RadioButton()
        Me.OptionFontDialog = New System.Windows.Forms.FontDialog()
        Me.OptionColorDialog = New System.Windows.Forms.ColorDialog()
        Me.OptionsTabs.SuspendLayout()
        Me.GeneralTab.SuspendLayout()
        Me.ChartGroup.SuspendLayout()
        Me.BackgroundGroup.SuspendLayout()
        Me.TitleGroup.SuspendLayout()
        Me.AxisSettingsTab.SuspendLayout()
        Me.TickLinesGroup.SuspendLayout()
        Me.GridLinesGroup.SuspendLayout()
        Me.DataDisplayTab.SuspendLayout()
        Me.SampleGroup.SuspendLayout()
        Me.BaseGroup.SuspendLayout()
        Me.ZScaleGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(216, 336)
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.Size = New System.Drawing.Size(67, 23)
        Me.ApplyButton.TabIndex = 0
        Me.ApplyButton.Text = "Apply"
        '
        'CloseButton
        '
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(289, 336)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(67, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "Close"
        '
        'OptionsTabs
        '
        Me.OptionsTabs.Controls.Add(Me.GeneralTab)
        Me.OptionsTabs.Controls.Add(Me.AxisSettingsTab)
        Me.OptionsTabs.Controls.Add(Me.DataDisplayTab)
        Me.OptionsTabs.Location = New System.Drawing.Point(3, 3)
        Me.OptionsTabs.Name = "OptionsTabs"
        Me.OptionsTabs.SelectedIndex = 0
        Me.OptionsTabs.Size = New System.Drawing.Size(357, 331)
        Me.OptionsTabs.TabIndex = 1
        '
        'GeneralTab
        '
        Me.GeneralTab.Controls.Add(Me.ChartGroup)
        Me.GeneralTab.Controls.Add(Me.BackgroundGroup)
        Me.GeneralTab.Controls.Add(Me.TitleGroup)
        Me.GeneralTab.Location = New System.Drawing.Point(4, 22)
        Me.GeneralTab.Name = "GeneralTab"
        Me.GeneralTab.Padding = New System.Windows.Forms.Padding(3)
        Me.GeneralTab.Size = New System.Drawing.Size(349, 305)
        Me.GeneralTab.TabIndex = 0
        Me.GeneralTab.Text = "General"
        Me.GeneralTab.UseVisualStyleBackColor = True
        '
        'ChartGroup
        '
        Me.ChartGroup.Controls.Add(Me.ChartLineWidthLabel)
        Me.ChartGroup.Controls.Add(Me.ChartLineWidthComboBox)
        Me.ChartGroup.Controls.Add(Me.ChartLineColorLabel)
        Me.ChartGroup.Controls.Add(Me.ChartLineStyleLabel)
        Me.ChartGroup.Controls.Add(Me.ChartLineStyleComboBox)
        Me.ChartGroup.Controls.Add(Me.ChartLineColorButton)
        Me.ChartGroup.Controls.Add(Me.ChartGradientLabel)
        Me.ChartGroup.Controls.Add(Me.ChartGradientComboBox)
        Me.ChartGroup.Controls.Add(Me.ChartHatchLabel)
        Me.ChartGroup.Controls.Add(Me.ChartFillColor2Label)
        Me.ChartGroup.Controls.Add(Me.ChartFillColor2Button)
        Me.ChartGroup.Controls.Add(Me.ChartHatchComboBox)
        Me.ChartGroup.Controls.Add(Me.ChartFillColorLabel)
        Me.ChartGroup.Controls.Add(Me.ChartFillTypeLabel)
        Me.ChartGroup.Controls.Add(Me.ChartFillTypeComboBox)
        Me.ChartGroup.Controls.Add(Me.ChartFillColorButton)
        Me.ChartGroup.Location = New System.Drawing.Point(5, 190)
        Me.ChartGroup.Name = "ChartGroup"
        Me.ChartGroup.Size = New System.Drawing.Size(340, 109)
        Me.ChartGroup.TabIndex = 3
        Me.ChartGroup.TabStop = False
        Me.ChartGroup.Text = "Chart Fill Options"
        '
        'ChartLineWidthLabel
        '
        Me.ChartLineWidthLabel.AutoSize = True
        Me.ChartLineWidthLabel.Location = New System.Drawing.Point(231, 19)
        Me.ChartLineWidthLabel.Name = "ChartLineWidthLabel"
        Me.ChartLineWidthLabel.Size = New System.Drawing.Size(61, 13)
        Me.ChartLineWidthLabel.TabIndex = 33
        Me.ChartLineWidthLabel.Text = "Line Width"
        '
        'ChartLineWidthComboBox
        '
        Me.ChartLineWidthComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ChartLineWidthComboBox.FormattingEnabled = True
        Me.ChartLineWidthComboBox.Location = New System.Drawing.Point(234, 36)
        Me.ChartLineWidthComboBox.Name = "ChartLineWidthComboBox"
        Me.ChartLineWidthComboBox.Size = New System.Drawing.Size(94, 21)
        Me.ChartLineWidthComboBox.TabIndex = 32
        '
        'ChartLineColorLabel
        '
        Me.ChartLineColorLabel.AutoSize = True
        Me.ChartLineColorLabel.Location = New System.Drawing.Point(119, 19)
        Me.ChartLineColorLabel.Name = "ChartLineColorLabel"
        Me.ChartLineColorLabel.Size = New System.Drawing.Size(34, 13)
        Me.ChartLineColorLabel.TabIndex = 31
        Me.ChartLineColorLabel.Text = "Color"
        '
        'ChartLineStyleLabel
        '
        Me.ChartLineStyleLabel.AutoSize = True
        Me.ChartLineStyleLabel.Location = New System.Drawing.Point(6, 19)
        Me.ChartLineStyleLabel.Name = "ChartLineStyleLabel"
        Me.ChartLineStyleLabel.Size = New System.Drawing.Size(56, 13)
        Me.ChartLineStyleLabel.TabIndex = 30
        Me.ChartLineStyleLabel.Text = "Line Style"
        '
        'ChartLineStyleComboBox
        '
        Me.ChartLineStyleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ChartLineStyleComboBox.FormattingEnabled = True
        Me.ChartLineStyleComboBox.Location = New System.Drawing.Point(9, 36)
        Me.ChartLineStyleComboBox.Name = "ChartLineStyleComboBox"
        Me.ChartLineStyleComboBox.Size = New System.Drawing.Size(99, 21)
        Me.ChartLineStyleComboBox.TabIndex = 29
        '
        'ChartLineColorButton
        '
        Me.ChartLineColorButton.Location = New System.Drawing.Point(122, 36)
        Me.ChartLineColorButton.Name = "ChartLineColorButton"
        Me.ChartLineColorButton.Size = New System.Drawing.Size(50, 22)
        Me.ChartLineColorButton.TabIndex = 28
        Me.ChartLineColorButton.UseVisualStyleBackColor = True
        '
        'ChartGradientLabel
        '
        Me.ChartGradientLabel.AutoSize = True
        Me.ChartGradientLabel.Location = New System.Drawing.Point(237, 60)
        Me.ChartGradientLabel.Name = "ChartGradientLabel"
        Me.ChartGradientLabel.Size = New System.Drawing.Size(76, 13)
        Me.ChartGradientLabel.TabIndex = 27
        Me.ChartGradientLabel.Text = "Gradient Style"
        '
        'ChartGradientComboBox
        '
        Me.ChartGradientComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ChartGradientComboBox.FormattingEnabled = True
        Me.ChartGradientComboBox.Location = New System.Drawing.Point(234, 78)
        Me.ChartGradientComboBox.Name = "ChartGradientComboBox"
        Me.ChartGradientComboBox.Size = New System.Drawing.Size(94, 21)
        Me.ChartGradientComboBox.TabIndex = 26
        '
        'ChartHatchLabel
        '
        Me.ChartHatchLabel.AutoSize = True
        Me.ChartHatchLabel.Location = New System.Drawing.Point(237, 60)
        Me.ChartHatchLabel.Name = "ChartHatchLabel"
        Me.ChartHatchLabel.Size = New System.Drawing.Size(65, 13)
        Me.ChartHatchLabel.TabIndex = 25
        Me.ChartHatchLabel.Text = "Hatch Style"
        '
        'ChartFillColor2Label
        '
        Me.ChartFillColor2Label.AutoSize = True
        Me.ChartFillColor2Label.Location = New System.Drawing.Point(175, 60)
        Me.ChartFillColor2Label.Name = "ChartFillColor2Label"
        Me.ChartFillColor2Label.Size = New System.Drawing.Size(56, 13)
        Me.ChartFillColor2Label.TabIndex = 24
        Me.ChartFillColor2Label.Text = "Fill Color2"
        '
        'ChartFillColor2Button
        '
        Me.ChartFillColor2Button.Location = New System.Drawing.Point(178, 78)
        Me.ChartFillColor2Button.Name = "ChartFillColor2Button"
        Me.ChartFillColor2Button.Size = New System.Drawing.Size(50, 22)
        Me.ChartFillColor2Button.TabIndex = 23
        Me.ChartFillColor2Button.UseVisualStyleBackColor = True
        '
        'ChartHatchComboBox
        '
        Me.ChartHatchComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ChartHatchComboBox.FormattingEnabled = True
        Me.ChartHatchComboBox.Location = New System.Drawing.Point(234, 78)
        Me.ChartHatchComboBox.Name = "ChartHatchComboBox"
        Me.ChartHatchComboBox.Size = New System.Drawing.Size(94, 21)
        Me.ChartHatchComboBox.TabIndex = 22
        '
        'ChartFillColorLabel
        '
        Me.ChartFillColorLabel.AutoSize = True
        Me.ChartFillColorLabel.Location = New System.Drawing.Point(119, 60)
        Me.ChartFillColorLabel.Name = "ChartFillColorLabel"
        Me.ChartFillColorLabel.Size = New System.Drawing.Size(34, 13)
        Me.ChartFillColorLabel.TabIndex = 19
        Me.ChartFillColorLabel.Text = "Color"
        '
        'ChartFillTypeLabel
        '
        Me.ChartFillTypeLabel.AutoSize = True
        Me.ChartFillTypeLabel.Location = New System.Drawing.Point(6, 60)
        Me.ChartFillTypeLabel.Name = "ChartFillTypeLabel"
        Me.ChartFillTypeLabel.Size = New System.Drawing.Size(48, 13)
        Me.ChartFillTypeLabel.TabIndex = 18
        Me.ChartFillTypeLabel.Text = "Fill Type"
        '
        'ChartFillTypeComboBox
        '
        Me.ChartFillTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ChartFillTypeComboBox.FormattingEnabled = True
        Me.ChartFillTypeComboBox.Location = New System.Drawing.Point(9, 78)
        Me.ChartFillTypeComboBox.Name = "ChartFillTypeComboBox"
        Me.ChartFillTypeComboBox.Size = New System.Drawing.Size(99, 21)
        Me.ChartFillTypeComboBox.TabIndex = 17
        '
        'ChartFillColorButton
        '
        Me.ChartFillColorButton.Location = New System.Drawing.Point(122, 78)
        Me.ChartFillColorButton.Name = "ChartFillColorButton"
        Me.ChartFillColorButton.Size = New System.Drawing.Size(50, 22)
        Me.ChartFillColorButton.TabIndex = 16
        Me.ChartFillColorButton.UseVisualStyleBackColor = True
        '
        'BackgroundGroup
        '
        Me.BackgroundGroup.Controls.Add(Me.GradientLabel)
        Me.BackgroundGroup.Controls.Add(Me.GradientComboBox)
        Me.BackgroundGroup.Controls.Add(Me.HatchLabel)
        Me.BackgroundGroup.Controls.Add(Me.FillColor2Label)
        Me.BackgroundGroup.Controls.Add(Me.FillColor2Button)
        Me.BackgroundGroup.Controls.Add(Me.HatchComboBox)
        Me.BackgroundGroup.Controls.Add(Me.FillColorLabel)
        Me.BackgroundGroup.Controls.Add(Me.FillTypeLabel)
        Me.BackgroundGroup.Controls.Add(Me.FillTypeComboBox)
        Me.BackgroundGroup.Controls.Add(Me.FillColorButton)
        Me.BackgroundGroup.Location = New System.Drawing.Point(5, 110)
        Me.BackgroundGroup.Name = "BackgroundGroup"
        Me.BackgroundGroup.Size = New System.Drawing.Size(340, 76)
        Me.BackgroundGroup.TabIndex = 1
        Me.BackgroundGroup.TabStop = False
        Me.BackgroundGroup.Text = "Background"
        '
        'GradientLabel
        '
        Me.GradientLabel.AutoSize = True
        Me.GradientLabel.Location = New System.Drawing.Point(237, 22)
        Me.GradientLabel.Name = "GradientLabel"
        Me.GradientLabel.Size = New System.Drawing.Size(76, 13)
        Me.GradientLabel.TabIndex = 27
        Me.GradientLabel.Text = "Gradient Style"
        '
        'GradientComboBox
        '
        Me.GradientComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GradientComboBox.FormattingEnabled = True
        Me.GradientComboBox.Location = New System.Drawing.Point(234, 40)
        Me.GradientComboBox.Name = "GradientComboBox"
        Me.GradientComboBox.Size = New System.Drawing.Size(94, 21)
        Me.GradientComboBox.TabIndex = 26
        '
        'HatchLabel
        '
        Me.HatchLabel.AutoSize = True
        Me.HatchLabel.Location = New System.Drawing.Point(237, 22)
        Me.HatchLabel.Name = "HatchLabel"
        Me.HatchLabel.Size = New System.Drawing.Size(65, 13)
        Me.HatchLabel.TabIndex = 25
        Me.HatchLabel.Text = "Hatch Style"
        '
        'FillColor2Label
        '
        Me.FillColor2Label.AutoSize = True
        Me.FillColor2Label.Location = New System.Drawing.Point(175, 22)
        Me.FillColor2Label.Name = "FillColor2Label"
        Me.FillColor2Label.Size = New System.Drawing.Size(56, 13)
        Me.FillColor2Label.TabIndex = 24
        Me.FillColor2Label.Text = "Fill Color2"
        '
        'FillColor2Button
        '
        Me.FillColor2Button.Location = New System.Drawing.Point(178, 40)
        Me.FillColor2Button.Name = "FillColor2Button"
        Me.FillColor2Button.Size = New System.Drawing.Size(50, 22)
        Me.FillColor2Button.TabIndex = 23
        Me.FillColor2Button.UseVisualStyleBackColor = True
        '
        'HatchComboBox
        '
        Me.HatchComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HatchComboBox.FormattingEnabled = True
        Me.HatchComboBox.Location = New System.Drawing.Point(234, 40)
        Me.HatchComboBox.Name = "HatchComboBox"
        Me.HatchComboBox.Size = New System.Drawing.Size(94, 21)
        Me.HatchComboBox.TabIndex = 22
        '
        'FillColorLabel
        '
        Me.FillColorLabel.AutoSize = True
        Me.FillColorLabel.Location = New System.Drawing.Point(119, 22)
        Me.FillColorLabel.Name = "FillColorLabel"
        Me.FillColorLabel.Size = New System.Drawing.Size(34, 13)
        Me.FillColorLabel.TabIndex = 19
        Me.FillColorLabel.Text = "Color"
        '
        'FillTypeLabel
        '
        Me.FillTypeLabel.AutoSize = True
        Me.FillTypeLabel.Location = New System.Drawing.Point(6, 22)
        Me.FillTypeLabel.Name = "FillTypeLabel"
        Me.FillTypeLabel.Size = New System.Drawing.Size(48, 13)
        Me.FillTypeLabel.TabIndex = 18
        Me.FillTypeLabel.Text = "Fill Type"
        '
        'FillTypeComboBox
        '
        Me.FillTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FillTypeComboBox.FormattingEnabled = True
        Me.FillTypeComboBox.Location = New System.Drawing.Point(9, 41)
        Me.FillTypeComboBox.Name = "FillTypeComboBox"
        Me.FillTypeComboBox.Size = New System.Drawing.Size(99, 21)
        Me.FillTypeComboBox.TabIndex = 17
        '
        'FillColorButton
        '
        Me.FillColorButton.Location = New System.Drawing.Point(122, 40)
        Me.FillColorButton.Name = "FillColorButton"
        Me.FillColorButton.Size = New System.Drawing.Size(50, 22)
        Me.FillColorButton.TabIndex = 16
        Me.FillColorButton.UseVisualStyleBackColor = True
        '
        'TitleGroup
        '
        Me.TitleGroup.Controls.Add(Me.TitleLineButton)
        Me.TitleGroup.Controls.Add(Me.TitleLineLabel)
        Me.TitleGroup.Controls.Add(Me.TitleBackLabel)
        Me.TitleGroup.Controls.Add(Me.TitleBackButton)
        Me.TitleGroup.Controls.Add(Me.TitleFontButton)
        Me.TitleGroup.Controls.Add(Me.TitleBackCheckBox)
        Me.TitleGroup.Controls.Add(Me.TitleTextBox)
        Me.TitleGroup.Controls.Add(Me.TitleCheckBox)
        Me.TitleGroup.Location = New System.Drawing.Point(5, 5)
        Me.TitleGroup.Name = "TitleGroup"
        Me.TitleGroup.Size = New System.Drawing.Size(340, 100)
        Me.TitleGroup.TabIndex = 0
        Me.TitleGroup.TabStop = False
        Me.TitleGroup.Text = "Title"
        '
        'TitleLineButton
        '
        Me.TitleLineButton.Location = New System.Drawing.Point(293, 69)
        Me.TitleLineButton.Name = "TitleLineButton"
        Me.TitleLineButton.Size = New System.Drawing.Size(37, 22)
        Me.TitleLineButton.TabIndex = 7
        Me.TitleLineButton.UseVisualStyleBackColor = True
        '
        'TitleLineLabel
        '
        Me.TitleLineLabel.AutoSize = True
        Me.TitleLineLabel.Location = New System.Drawing.Point(230, 74)
        Me.TitleLineLabel.Name = "TitleLineLabel"
        Me.TitleLineLabel.Size = New System.Drawing.Size(57, 13)
        Me.TitleLineLabel.TabIndex = 6
        Me.TitleLineLabel.Text = "Line Color"
        '
        'TitleBackLabel
        '
        Me.TitleBackLabel.AutoSize = True
        Me.TitleBackLabel.Location = New System.Drawing.Point(119, 74)
        Me.TitleBackLabel.Name = "TitleBackLabel"
        Me.TitleBackLabel.Size = New System.Drawing.Size(62, 13)
        Me.TitleBackLabel.TabIndex = 5
        Me.TitleBackLabel.Text = "Back Color"
        '
        'TitleBackButton
        '
        Me.TitleBackButton.Location = New System.Drawing.Point(187, 69)
        Me.TitleBackButton.Name = "TitleBackButton"
        Me.TitleBackButton.Size = New System.Drawing.Size(37, 22)
        Me.TitleBackButton.TabIndex = 4
        Me.TitleBackButton.UseVisualStyleBackColor = True
        '
        'TitleFontButton
        '
        Me.TitleFontButton.Location = New System.Drawing.Point(7, 43)
        Me.TitleFontButton.Name = "TitleFontButton"
        Me.TitleFontButton.Size = New System.Drawing.Size(85, 53)
        Me.TitleFontButton.TabIndex = 3
        Me.TitleFontButton.Text = "Font"
        Me.TitleFontButton.UseVisualStyleBackColor = True
        '
        'TitleBackCheckBox
        '
        Me.TitleBackCheckBox.AutoSize = True
        Me.TitleBackCheckBox.Location = New System.Drawing.Point(122, 46)
        Me.TitleBackCheckBox.Name = "TitleBackCheckBox"
        Me.TitleBackCheckBox.Size = New System.Drawing.Size(107, 17)
        Me.TitleBackCheckBox.TabIndex = 2
        Me.TitleBackCheckBox.Text = "Display Solid Fill"
        Me.TitleBackCheckBox.UseVisualStyleBackColor = True
        '
        'TitleTextBox
        '
        Me.TitleTextBox.Location = New System.Drawing.Point(122, 20)
        Me.TitleTextBox.Name = "TitleTextBox"
        Me.TitleTextBox.Size = New System.Drawing.Size(212, 20)
        Me.TitleTextBox.TabIndex = 1
        Me.TitleTextBox.Text = "Title"
        '
        'TitleCheckBox
        '
        Me.TitleCheckBox.AutoSize = True
        Me.TitleCheckBox.Location = New System.Drawing.Point(7, 20)
        Me.TitleCheckBox.Name = "TitleCheckBox"
        Me.TitleCheckBox.Size = New System.Drawing.Size(76, 17)
        Me.TitleCheckBox.TabIndex = 0
        Me.TitleCheckBox.Text = "Visibility"
        Me.TitleCheckBox.UseVisualStyleBackColor = True
        '
        'AxisSettingsTab
        '
        Me.AxisSettingsTab.Controls.Add(Me.TickLinesGroup)
        Me.AxisSettingsTab.Controls.Add(Me.GridLinesGroup)
        Me.AxisSettingsTab.Controls.Add(Me.AxisYFontButton)
        Me.AxisSettingsTab.Controls.Add(Me.AxisYFontLabel)
        Me.AxisSettingsTab.Controls.Add(Me.AxisXFontButton)
        Me.AxisSettingsTab.Controls.Add(Me.AxisXFontLabel)
        Me.AxisSettingsTab.Location = New System.Drawing.Point(4, 22)
        Me.AxisSettingsTab.Name = "AxisSettingsTab"
        Me.AxisSettingsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.AxisSettingsTab.Size = New System.Drawing.Size(349, 305)
        Me.AxisSettingsTab.TabIndex = 1
        Me.AxisSettingsTab.Text = "Axis Settings"
        Me.AxisSettingsTab.UseVisualStyleBackColor = True
        '
        'TickLinesGroup
        '
        Me.TickLinesGroup.Controls.Add(Me.MinorYTickLengthTextBox)
        Me.TickLinesGroup.Controls.Add(Me.MajorYTickLengthTextBox)
        Me.TickLinesGroup.Controls.Add(Me.MinorXTickLengthTextBox)
        Me.TickLinesGroup.Controls.Add(Me.MajorXTickLengthTextBox)
        Me.TickLinesGroup.Controls.Add(Me.MinorXTickVisibleCheckBox)
        Me.TickLinesGroup.Controls.Add(Me.MajorYTickVisibleCheckBox)
        Me.TickLinesGroup.Controls.Add(Me.MinorYTickVisibleCheckBox)
        Me.TickLinesGroup.Controls.Add(Me.MinorXTickWidthComboBox)
        Me.TickLinesGroup.Controls.Add(Me.MajorYTickWidthComboBox)
        Me.TickLinesGroup.Controls.Add(Me.MinorYTickWidthComboBox)
        Me.TickLinesGroup.Controls.Add(Me.MinorYTickColorButton)
        Me.TickLinesGroup.Controls.Add(Me.MajorYTickColorButton)
        Me.TickLinesGroup.Controls.Add(Me.MinorXTickColorButton)
        Me.TickLinesGroup.Controls.Add(Me.MajorXTickVisibleCheckBox)
        Me.TickLinesGroup.Controls.Add(Me.MajorXTickWidthComboBox)
        Me.TickLinesGroup.Controls.Add(Me.MajorXTickColorButton)
        Me.TickLinesGroup.Controls.Add(Me.TickVisibleLabel)
        Me.TickLinesGroup.Controls.Add(Me.TickWidthLabel)
        Me.TickLinesGroup.Controls.Add(Me.TickLengthLabel)
        Me.TickLinesGroup.Controls.Add(Me.TickColorLabel)
        Me.TickLinesGroup.Controls.Add(Me.MinorYTickLabel)
        Me.TickLinesGroup.Controls.Add(Me.MajorYTickLabel)
        Me.TickLinesGroup.Controls.Add(Me.MinorXTickLabel)
        Me.TickLinesGroup.Controls.Add(Me.MajorXTickLabel)
        Me.TickLinesGroup.Location = New System.Drawing.Point(5, 57)
        Me.TickLinesGroup.Name = "TickLinesGroup"
        Me.TickLinesGroup.Size = New System.Drawing.Size(340, 118)
        Me.TickLinesGroup.TabIndex = 45
        Me.TickLinesGroup.TabStop = False
        Me.TickLinesGroup.Text = "Tick Lines"
        '
        'MinorYTickLengthTextBox
        '
        Me.MinorYTickLengthTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinorYTickLengthTextBox.Location = New System.Drawing.Point(136, 92)
        Me.MinorYTickLengthTextBox.Name = "MinorYTickLengthTextBox"
        Me.MinorYTickLengthTextBox.Size = New System.Drawing.Size(75, 18)
        Me.MinorYTickLengthTextBox.TabIndex = 70
        '
        'MajorYTickLengthTextBox
        '
        Me.MajorYTickLengthTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MajorYTickLengthTextBox.Location = New System.Drawing.Point(136, 72)
        Me.MajorYTickLengthTextBox.Name = "MajorYTickLengthTextBox"
        Me.MajorYTickLengthTextBox.Size = New System.Drawing.Size(75, 18)
        Me.MajorYTickLengthTextBox.TabIndex = 69
        '
        'MinorXTickLengthTextBox
        '
        Me.MinorXTickLengthTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinorXTickLengthTextBox.Location = New System.Drawing.Point(136, 52)
        Me.MinorXTickLengthTextBox.Name = "MinorXTickLengthTextBox"
        Me.MinorXTickLengthTextBox.Size = New System.Drawing.Size(75, 18)
        Me.MinorXTickLengthTextBox.TabIndex = 68
        '
        'MajorXTickLengthTextBox
        '
        Me.MajorXTickLengthTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MajorXTickLengthTextBox.Location = New System.Drawing.Point(136, 32)
        Me.MajorXTickLengthTextBox.Name = "MajorXTickLengthTextBox"
        Me.MajorXTickLengthTextBox.Size = New System.Drawing.Size(75, 18)
        Me.MajorXTickLengthTextBox.TabIndex = 67
        '
        'MinorXTickVisibleCheckBox
        '
        Me.MinorXTickVisibleCheckBox.AutoSize = True
        Me.MinorXTickVisibleCheckBox.Location = New System.Drawing.Point(309, 55)
        Me.MinorXTickVisibleCheckBox.Name = "MinorXTickVisibleCheckBox"
        Me.MinorXTickVisibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.MinorXTickVisibleCheckBox.TabIndex = 66
        Me.MinorXTickVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'MajorYTickVisibleCheckBox
        '
        Me.MajorYTickVisibleCheckBox.AutoSize = True
        Me.MajorYTickVisibleCheckBox.Location = New System.Drawing.Point(309, 74)
        Me.MajorYTickVisibleCheckBox.Name = "MajorYTickVisibleCheckBox"
        Me.MajorYTickVisibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.MajorYTickVisibleCheckBox.TabIndex = 65
        Me.MajorYTickVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'MinorYTickVisibleCheckBox
        '
        Me.MinorYTickVisibleCheckBox.AutoSize = True
        Me.MinorYTickVisibleCheckBox.Location = New System.Drawing.Point(309, 94)
        Me.MinorYTickVisibleCheckBox.Name = "MinorYTickVisibleCheckBox"
        Me.MinorYTickVisibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.MinorYTickVisibleCheckBox.TabIndex = 64
        Me.MinorYTickVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'MinorXTickWidthComboBox
        '
        Me.MinorXTickWidthComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinorXTickWidthComboBox.FormattingEnabled = True
        Me.MinorXTickWidthComboBox.Location = New System.Drawing.Point(217, 52)
        Me.MinorXTickWidthComboBox.Name = "MinorXTickWidthComboBox"
        Me.MinorXTickWidthComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MinorXTickWidthComboBox.TabIndex = 63
        '
        'MajorYTickWidthComboBox
        '
        Me.MajorYTickWidthComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MajorYTickWidthComboBox.FormattingEnabled = True
        Me.MajorYTickWidthComboBox.Location = New System.Drawing.Point(217, 72)
        Me.MajorYTickWidthComboBox.Name = "MajorYTickWidthComboBox"
        Me.MajorYTickWidthComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MajorYTickWidthComboBox.TabIndex = 62
        '
        'MinorYTickWidthComboBox
        '
        Me.MinorYTickWidthComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinorYTickWidthComboBox.FormattingEnabled = True
        Me.MinorYTickWidthComboBox.Location = New System.Drawing.Point(217, 92)
        Me.MinorYTickWidthComboBox.Name = "MinorYTickWidthComboBox"
        Me.MinorYTickWidthComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MinorYTickWidthComboBox.TabIndex = 61
        '
        'MinorYTickColorButton
        '
        Me.MinorYTickColorButton.Location = New System.Drawing.Point(70, 92)
        Me.MinorYTickColorButton.Name = "MinorYTickColorButton"
        Me.MinorYTickColorButton.Size = New System.Drawing.Size(60, 19)
        Me.MinorYTickColorButton.TabIndex = 57
        Me.MinorYTickColorButton.UseVisualStyleBackColor = True
        '
        'MajorYTickColorButton
        '
        Me.MajorYTickColorButton.Location = New System.Drawing.Point(70, 72)
        Me.MajorYTickColorButton.Name = "MajorYTickColorButton"
        Me.MajorYTickColorButton.Size = New System.Drawing.Size(60, 19)
        Me.MajorYTickColorButton.TabIndex = 56
        Me.MajorYTickColorButton.UseVisualStyleBackColor = True
        '
        'MinorXTickColorButton
        '
        Me.MinorXTickColorButton.Location = New System.Drawing.Point(70, 52)
        Me.MinorXTickColorButton.Name = "MinorXTickColorButton"
        Me.MinorXTickColorButton.Size = New System.Drawing.Size(60, 19)
        Me.MinorXTickColorButton.TabIndex = 55
        Me.MinorXTickColorButton.UseVisualStyleBackColor = True
        '
        'MajorXTickVisibleCheckBox
        '
        Me.MajorXTickVisibleCheckBox.AutoSize = True
        Me.MajorXTickVisibleCheckBox.Location = New System.Drawing.Point(309, 35)
        Me.MajorXTickVisibleCheckBox.Name = "MajorXTickVisibleCheckBox"
        Me.MajorXTickVisibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.MajorXTickVisibleCheckBox.TabIndex = 54
        Me.MajorXTickVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'MajorXTickWidthComboBox
        '
        Me.MajorXTickWidthComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MajorXTickWidthComboBox.FormattingEnabled = True
        Me.MajorXTickWidthComboBox.Location = New System.Drawing.Point(217, 32)
        Me.MajorXTickWidthComboBox.Name = "MajorXTickWidthComboBox"
        Me.MajorXTickWidthComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MajorXTickWidthComboBox.TabIndex = 53
        '
        'MajorXTickColorButton
        '
        Me.MajorXTickColorButton.Location = New System.Drawing.Point(70, 32)
        Me.MajorXTickColorButton.Name = "MajorXTickColorButton"
        Me.MajorXTickColorButton.Size = New System.Drawing.Size(60, 19)
        Me.MajorXTickColorButton.TabIndex = 51
        Me.MajorXTickColorButton.UseVisualStyleBackColor = True
        '
        'TickVisibleLabel
        '
        Me.TickVisibleLabel.AutoSize = True
        Me.TickVisibleLabel.Location = New System.Drawing.Point(297, 14)
        Me.TickVisibleLabel.Name = "TickVisibleLabel"
        Me.TickVisibleLabel.Size = New System.Drawing.Size(37, 13)
        Me.TickVisibleLabel.TabIndex = 50
        Me.TickVisibleLabel.Text = "Visible"
        '
        'TickWidthLabel
        '
        Me.TickWidthLabel.AutoSize = True
        Me.TickWidthLabel.Location = New System.Drawing.Point(217, 14)
        Me.TickWidthLabel.Name = "TickWidthLabel"
        Me.TickWidthLabel.Size = New System.Drawing.Size(35, 13)
        Me.TickWidthLabel.TabIndex = 49
        Me.TickWidthLabel.Text = "Width"
        '
        'TickLengthLabel
        '
        Me.TickLengthLabel.AutoSize = True
        Me.TickLengthLabel.Location = New System.Drawing.Point(142, 14)
        Me.TickLengthLabel.Name = "TickLengthLabel"
        Me.TickLengthLabel.Size = New System.Drawing.Size(40, 13)
        Me.TickLengthLabel.TabIndex = 48
        Me.TickLengthLabel.Text = "Length"
        '
        'TickColorLabel
        '
        Me.TickColorLabel.AutoSize = True
        Me.TickColorLabel.Location = New System.Drawing.Point(67, 14)
        Me.TickColorLabel.Name = "TickColorLabel"
        Me.TickColorLabel.Size = New System.Drawing.Size(31, 13)
        Me.TickColorLabel.TabIndex = 47
        Me.TickColorLabel.Text = "Color"
        '
        'MinorYTickLabel
        '
        Me.MinorYTickLabel.AutoSize = True
        Me.MinorYTickLabel.Location = New System.Drawing.Point(4, 95)
        Me.MinorYTickLabel.Name = "MinorYTickLabel"
        Me.MinorYTickLabel.Size = New System.Drawing.Size(46, 13)
        Me.MinorYTickLabel.TabIndex = 46
        Me.MinorYTickLabel.Text = "Minor Y"
        '
        'MajorYTickLabel
        '
        Me.MajorYTickLabel.AutoSize = True
        Me.MajorYTickLabel.Location = New System.Drawing.Point(4, 75)
        Me.MajorYTickLabel.Name = "MajorYTickLabel"
        Me.MajorYTickLabel.Size = New System.Drawing.Size(46, 13)
        Me.MajorYTickLabel.TabIndex = 45
        Me.MajorYTickLabel.Text = "Major Y"
        '
        'MinorXTickLabel
        '
        Me.MinorXTickLabel.AutoSize = True
        Me.MinorXTickLabel.Location = New System.Drawing.Point(4, 55)
        Me.MinorXTickLabel.Name = "MinorXTickLabel"
        Me.MinorXTickLabel.Size = New System.Drawing.Size(46, 13)
        Me.MinorXTickLabel.TabIndex = 44
        Me.MinorXTickLabel.Text = "Minor X"
        '
        'MajorXTickLabel
        '
        Me.MajorXTickLabel.AutoSize = True
        Me.MajorXTickLabel.Location = New System.Drawing.Point(4, 35)
        Me.MajorXTickLabel.Name = "MajorXTickLabel"
        Me.MajorXTickLabel.Size = New System.Drawing.Size(46, 13)
        Me.MajorXTickLabel.TabIndex = 43
        Me.MajorXTickLabel.Text = "Major X"
        '
        'GridLinesGroup
        '
        Me.GridLinesGroup.Controls.Add(Me.MinorXVisibleCheckBox)
        Me.GridLinesGroup.Controls.Add(Me.MajorYVisibleCheckBox)
        Me.GridLinesGroup.Controls.Add(Me.MinorYVisibleCheckBox)
        Me.GridLinesGroup.Controls.Add(Me.MinorXWidthComboBox)
        Me.GridLinesGroup.Controls.Add(Me.MajorYWidthComboBox)
        Me.GridLinesGroup.Controls.Add(Me.MinorYWidthComboBox)
        Me.GridLinesGroup.Controls.Add(Me.MinorYStyleComboBox)
        Me.GridLinesGroup.Controls.Add(Me.MajorYStyleComboBox)
        Me.GridLinesGroup.Controls.Add(Me.MinorXStyleComboBox)
        Me.GridLinesGroup.Controls.Add(Me.MinorYColorButton)
        Me.GridLinesGroup.Controls.Add(Me.MajorYColorButton)
        Me.GridLinesGroup.Controls.Add(Me.MinorXColorButton)
        Me.GridLinesGroup.Controls.Add(Me.MajorXVisibleCheckBox)
        Me.GridLinesGroup.Controls.Add(Me.MajorXWidthComboBox)
        Me.GridLinesGroup.Controls.Add(Me.MajorXStyleComboBox)
        Me.GridLinesGroup.Controls.Add(Me.MajorXColorButton)
        Me.GridLinesGroup.Controls.Add(Me.GridVisibleLabel)
        Me.GridLinesGroup.Controls.Add(Me.GridWidthLabel)
        Me.GridLinesGroup.Controls.Add(Me.GridLineStyleLabel)
        Me.GridLinesGroup.Controls.Add(Me.GridColorLabel)
        Me.GridLinesGroup.Controls.Add(Me.MinorYGridLabel)
        Me.GridLinesGroup.Controls.Add(Me.MajorYGridLabel)
        Me.GridLinesGroup.Controls.Add(Me.MinorXGridLabel)
        Me.GridLinesGroup.Controls.Add(Me.MajorXGridLabel)
        Me.GridLinesGroup.Location = New System.Drawing.Point(5, 181)
        Me.GridLinesGroup.Name = "GridLinesGroup"
        Me.GridLinesGroup.Size = New System.Drawing.Size(340, 118)
        Me.GridLinesGroup.TabIndex = 43
        Me.GridLinesGroup.TabStop = False
        Me.GridLinesGroup.Text = "Grid Lines"
        '
        'MinorXVisibleCheckBox
        '
        Me.MinorXVisibleCheckBox.AutoSize = True
        Me.MinorXVisibleCheckBox.Location = New System.Drawing.Point(309, 54)
        Me.MinorXVisibleCheckBox.Name = "MinorXVisibleCheckBox"
        Me.MinorXVisibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.MinorXVisibleCheckBox.TabIndex = 66
        Me.MinorXVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'MajorYVisibleCheckBox
        '
        Me.MajorYVisibleCheckBox.AutoSize = True
        Me.MajorYVisibleCheckBox.Location = New System.Drawing.Point(309, 74)
        Me.MajorYVisibleCheckBox.Name = "MajorYVisibleCheckBox"
        Me.MajorYVisibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.MajorYVisibleCheckBox.TabIndex = 65
        Me.MajorYVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'MinorYVisibleCheckBox
        '
        Me.MinorYVisibleCheckBox.AutoSize = True
        Me.MinorYVisibleCheckBox.Location = New System.Drawing.Point(309, 94)
        Me.MinorYVisibleCheckBox.Name = "MinorYVisibleCheckBox"
        Me.MinorYVisibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.MinorYVisibleCheckBox.TabIndex = 64
        Me.MinorYVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'MinorXWidthComboBox
        '
        Me.MinorXWidthComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinorXWidthComboBox.FormattingEnabled = True
        Me.MinorXWidthComboBox.Location = New System.Drawing.Point(217, 52)
        Me.MinorXWidthComboBox.Name = "MinorXWidthComboBox"
        Me.MinorXWidthComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MinorXWidthComboBox.TabIndex = 63
        '
        'MajorYWidthComboBox
        '
        Me.MajorYWidthComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MajorYWidthComboBox.FormattingEnabled = True
        Me.MajorYWidthComboBox.Location = New System.Drawing.Point(217, 72)
        Me.MajorYWidthComboBox.Name = "MajorYWidthComboBox"
        Me.MajorYWidthComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MajorYWidthComboBox.TabIndex = 62
        '
        'MinorYWidthComboBox
        '
        Me.MinorYWidthComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinorYWidthComboBox.FormattingEnabled = True
        Me.MinorYWidthComboBox.Location = New System.Drawing.Point(217, 92)
        Me.MinorYWidthComboBox.Name = "MinorYWidthComboBox"
        Me.MinorYWidthComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MinorYWidthComboBox.TabIndex = 61
        '
        'MinorYStyleComboBox
        '
        Me.MinorYStyleComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinorYStyleComboBox.FormattingEnabled = True
        Me.MinorYStyleComboBox.Location = New System.Drawing.Point(136, 92)
        Me.MinorYStyleComboBox.Name = "MinorYStyleComboBox"
        Me.MinorYStyleComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MinorYStyleComboBox.TabIndex = 60
        '
        'MajorYStyleComboBox
        '
        Me.MajorYStyleComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MajorYStyleComboBox.FormattingEnabled = True
        Me.MajorYStyleComboBox.Location = New System.Drawing.Point(136, 72)
        Me.MajorYStyleComboBox.Name = "MajorYStyleComboBox"
        Me.MajorYStyleComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MajorYStyleComboBox.TabIndex = 59
        '
        'MinorXStyleComboBox
        '
        Me.MinorXStyleComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinorXStyleComboBox.FormattingEnabled = True
        Me.MinorXStyleComboBox.Location = New System.Drawing.Point(136, 53)
        Me.MinorXStyleComboBox.Name = "MinorXStyleComboBox"
        Me.MinorXStyleComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MinorXStyleComboBox.TabIndex = 58
        '
        'MinorYColorButton
        '
        Me.MinorYColorButton.Location = New System.Drawing.Point(70, 92)
        Me.MinorYColorButton.Name = "MinorYColorButton"
        Me.MinorYColorButton.Size = New System.Drawing.Size(60, 19)
        Me.MinorYColorButton.TabIndex = 57
        Me.MinorYColorButton.UseVisualStyleBackColor = True
        '
        'MajorYColorButton
        '
        Me.MajorYColorButton.Location = New System.Drawing.Point(70, 72)
        Me.MajorYColorButton.Name = "MajorYColorButton"
        Me.MajorYColorButton.Size = New System.Drawing.Size(60, 19)
        Me.MajorYColorButton.TabIndex = 56
        Me.MajorYColorButton.UseVisualStyleBackColor = True
        '
        'MinorXColorButton
        '
        Me.MinorXColorButton.Location = New System.Drawing.Point(70, 52)
        Me.MinorXColorButton.Name = "MinorXColorButton"
        Me.MinorXColorButton.Size = New System.Drawing.Size(60, 19)
        Me.MinorXColorButton.TabIndex = 55
        Me.MinorXColorButton.UseVisualStyleBackColor = True
        '
        'MajorXVisibleCheckBox
        '
        Me.MajorXVisibleCheckBox.AutoSize = True
        Me.MajorXVisibleCheckBox.Location = New System.Drawing.Point(309, 35)
        Me.MajorXVisibleCheckBox.Name = "MajorXVisibleCheckBox"
        Me.MajorXVisibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.MajorXVisibleCheckBox.TabIndex = 54
        Me.MajorXVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'MajorXWidthComboBox
        '
        Me.MajorXWidthComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MajorXWidthComboBox.FormattingEnabled = True
        Me.MajorXWidthComboBox.Location = New System.Drawing.Point(217, 32)
        Me.MajorXWidthComboBox.Name = "MajorXWidthComboBox"
        Me.MajorXWidthComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MajorXWidthComboBox.TabIndex = 53
        '
        'MajorXStyleComboBox
        '
        Me.MajorXStyleComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MajorXStyleComboBox.FormattingEnabled = True
        Me.MajorXStyleComboBox.Location = New System.Drawing.Point(136, 33)
        Me.MajorXStyleComboBox.Name = "MajorXStyleComboBox"
        Me.MajorXStyleComboBox.Size = New System.Drawing.Size(75, 20)
        Me.MajorXStyleComboBox.TabIndex = 52
        '
        'MajorXColorButton
        '
        Me.MajorXColorButton.Location = New System.Drawing.Point(70, 32)
        Me.MajorXColorButton.Name = "MajorXColorButton"
        Me.MajorXColorButton.Size = New System.Drawing.Size(60, 19)
        Me.MajorXColorButton.TabIndex = 51
        Me.MajorXColorButton.UseVisualStyleBackColor = True
        '
        'GridVisibleLabel
        '
        Me.GridVisibleLabel.AutoSize = True
        Me.GridVisibleLabel.Location = New System.Drawing.Point(297, 14)
        Me.GridVisibleLabel.Name = "GridVisibleLabel"
        Me.GridVisibleLabel.Size = New System.Drawing.Size(37, 13)
        Me.GridVisibleLabel.TabIndex = 50
        Me.GridVisibleLabel.Text = "Visible"
        '
        'GridWidthLabel
        '
        Me.GridWidthLabel.AutoSize = True
        Me.GridWidthLabel.Location = New System.Drawing.Point(217, 14)
        Me.GridWidthLabel.Name = "GridWidthLabel"
        Me.GridWidthLabel.Size = New System.Drawing.Size(35, 13)
        Me.GridWidthLabel.TabIndex = 49
        Me.GridWidthLabel.Text = "Width"
        '
        'GridLineStyleLabel
        '
        Me.GridLineStyleLabel.AutoSize = True
        Me.GridLineStyleLabel.Location = New System.Drawing.Point(142, 14)
        Me.GridLineStyleLabel.Name = "GridLineStyleLabel"
        Me.GridLineStyleLabel.Size = New System.Drawing.Size(53, 13)
        Me.GridLineStyleLabel.TabIndex = 48
        Me.GridLineStyleLabel.Text = "Line Style"
        '
        'GridColorLabel
        '
        Me.GridColorLabel.AutoSize = True
        Me.GridColorLabel.Location = New System.Drawing.Point(67, 14)
        Me.GridColorLabel.Name = "GridColorLabel"
        Me.GridColorLabel.Size = New System.Drawing.Size(31, 13)
        Me.GridColorLabel.TabIndex = 47
        Me.GridColorLabel.Text = "Color"
        '
        'MinorYGridLabel
        '
        Me.MinorYGridLabel.AutoSize = True
        Me.MinorYGridLabel.Location = New System.Drawing.Point(4, 95)
        Me.MinorYGridLabel.Name = "MinorYGridLabel"
        Me.MinorYGridLabel.Size = New System.Drawing.Size(46, 13)
        Me.MinorYGridLabel.TabIndex = 46
        Me.MinorYGridLabel.Text = "Minor Y"
        '
        'MajorYGridLabel
        '
        Me.MajorYGridLabel.AutoSize = True
        Me.MajorYGridLabel.Location = New System.Drawing.Point(4, 75)
        Me.MajorYGridLabel.Name = "MajorYGridLabel"
        Me.MajorYGridLabel.Size = New System.Drawing.Size(46, 13)
        Me.MajorYGridLabel.TabIndex = 45
        Me.MajorYGridLabel.Text = "Major Y"
        '
        'MinorXGridLabel
        '
        Me.MinorXGridLabel.AutoSize = True
        Me.MinorXGridLabel.Location = New System.Drawing.Point(4, 55)
        Me.MinorXGridLabel.Name = "MinorXGridLabel"
        Me.MinorXGridLabel.Size = New System.Drawing.Size(46, 13)
        Me.MinorXGridLabel.TabIndex = 44
        Me.MinorXGridLabel.Text = "Minor X"
        '
        'MajorXGridLabel
        '
        Me.MajorXGridLabel.AutoSize = True
        Me.MajorXGridLabel.Location = New System.Drawing.Point(4, 35)
        Me.MajorXGridLabel.Name = "MajorXGridLabel"
        Me.MajorXGridLabel.Size = New System.Drawing.Size(46, 13)
        Me.MajorXGridLabel.TabIndex = 43
        Me.MajorXGridLabel.Text = "Major X"
        '
        'AxisYFontButton
        '
        Me.AxisYFontButton.Location = New System.Drawing.Point(249, 16)
        Me.AxisYFontButton.Name = "AxisYFontButton"
        Me.AxisYFontButton.Size = New System.Drawing.Size(80, 35)
        Me.AxisYFontButton.TabIndex = 17
        Me.AxisYFontButton.Text = "Font"
        Me.AxisYFontButton.UseVisualStyleBackColor = True
        '
        'AxisYFontLabel
        '
        Me.AxisYFontLabel.AutoSize = True
        Me.AxisYFontLabel.Location = New System.Drawing.Point(180, 27)
        Me.AxisYFontLabel.Name = "AxisYFontLabel"
        Me.AxisYFontLabel.Size = New System.Drawing.Size(63, 13)
        Me.AxisYFontLabel.TabIndex = 16
        Me.AxisYFontLabel.Text = "Y Axis Font"
        '
        'AxisXFontButton
        '
        Me.AxisXFontButton.Location = New System.Drawing.Point(85, 16)
        Me.AxisXFontButton.Name = "AxisXFontButton"
        Me.AxisXFontButton.Size = New System.Drawing.Size(80, 35)
        Me.AxisXFontButton.TabIndex = 15
        Me.AxisXFontButton.Text = "Font"
        Me.AxisXFontButton.UseVisualStyleBackColor = True
        '
        'AxisXFontLabel
        '
        Me.AxisXFontLabel.AutoSize = True
        Me.AxisXFontLabel.Location = New System.Drawing.Point(16, 27)
        Me.AxisXFontLabel.Name = "AxisXFontLabel"
        Me.AxisXFontLabel.Size = New System.Drawing.Size(63, 13)
        Me.AxisXFontLabel.TabIndex = 14
        Me.AxisXFontLabel.Text = "X Axis Font"
        '
        'DataDisplayTab
        '
        Me.DataDisplayTab.Controls.Add(Me.SampleGroup)
        Me.DataDisplayTab.Controls.Add(Me.BaseGroup)
        Me.DataDisplayTab.Controls.Add(Me.ZScaleGroup)
        Me.DataDisplayTab.Location = New System.Drawing.Point(4, 22)
        Me.DataDisplayTab.Name = "DataDisplayTab"
        Me.DataDisplayTab.Size = New System.Drawing.Size(349, 305)
        Me.DataDisplayTab.TabIndex = 2
        Me.DataDisplayTab.Text = "Data Display"
        Me.DataDisplayTab.UseVisualStyleBackColor = True
        '
        'SampleGroup
        '
        Me.SampleGroup.Controls.Add(Me.NoteLabel)
        Me.SampleGroup.Controls.Add(Me.SampleCheckBox)
        Me.SampleGroup.Controls.Add(Me.SampleDistanceLabel)
        Me.SampleGroup.Controls.Add(Me.SampleDistanceTextBox)
        Me.SampleGroup.Location = New System.Drawing.Point(6, 142)
        Me.SampleGroup.Name = "SampleGroup"
        Me.SampleGroup.Size = New System.Drawing.Size(339, 160)
        Me.SampleGroup.TabIndex = 2
        Me.SampleGroup.TabStop = False
        Me.SampleGroup.Text = "Sample Points"
        '
        'NoteLabel
        '
        Me.NoteLabel.Location = New System.Drawing.Point(6, 72)
        Me.NoteLabel.Name = "NoteLabel"
        Me.NoteLabel.Size = New System.Drawing.Size(327, 76)
        Me.NoteLabel.TabIndex = 18
        Me.NoteLabel.Text = resources.GetString("Label7.Text")
        '
        'SampleCheckBox
        '
        Me.SampleCheckBox.AutoSize = True
        Me.SampleCheckBox.Location = New System.Drawing.Point(24, 48)
        Me.SampleCheckBox.Name = "SampleCheckBox"
        Me.SampleCheckBox.Size = New System.Drawing.Size(169, 17)
        Me.SampleCheckBox.TabIndex = 17
        Me.SampleCheckBox.Text = "Use Sample Points for TINs"
        Me.SampleCheckBox.UseVisualStyleBackColor = True
        '
        'SampleDistanceLabel
        '
        Me.SampleDistanceLabel.AutoSize = True
        Me.SampleDistanceLabel.Location = New System.Drawing.Point(21, 22)
        Me.SampleDistanceLabel.Name = "SampleDistanceLabel"
        Me.SampleDistanceLabel.Size = New System.Drawing.Size(90, 13)
        Me.SampleDistanceLabel.TabIndex = 16
        Me.SampleDistanceLabel.Text = "Sample Distance"
        '
        'SampleDistanceTextBox
        '
        Me.SampleDistanceTextBox.Location = New System.Drawing.Point(233, 19)
        Me.SampleDistanceTextBox.Name = "SampleDistanceTextBox"
        Me.SampleDistanceTextBox.Size = New System.Drawing.Size(100, 20)
        Me.SampleDistanceTextBox.TabIndex = 15
        '
        'BaseGroup
        '
        Me.BaseGroup.Controls.Add(Me.UserBaseRadio)
        Me.BaseGroup.Controls.Add(Me.AutoBaseRadio)
        Me.BaseGroup.Controls.Add(Me.MaxElevationLabel)
        Me.BaseGroup.Controls.Add(Me.MinElevationLabel)
        Me.BaseGroup.Controls.Add(Me.ChartBaseTextBox)
        Me.BaseGroup.Location = New System.Drawing.Point(5, 63)
        Me.BaseGroup.Name = "BaseGroup"
        Me.BaseGroup.Size = New System.Drawing.Size(340, 72)
        Me.BaseGroup.TabIndex = 1
        Me.BaseGroup.TabStop = False
        Me.BaseGroup.Text = "Set Profile Base"
        '
        'UserBaseRadio
        '
        Me.UserBaseRadio.AutoSize = True
        Me.UserBaseRadio.Location = New System.Drawing.Point(117, 44)
        Me.UserBaseRadio.Name = "UserBaseRadio"
        Me.UserBaseRadio.Size = New System.Drawing.Size(93, 17)
        Me.UserBaseRadio.TabIndex = 7
        Me.UserBaseRadio.TabStop = True
        Me.UserBaseRadio.Text = "User Defined"
        Me.UserBaseRadio.UseVisualStyleBackColor = True
        '
        'AutoBaseRadio
        '
        Me.AutoBaseRadio.AutoSize = True
        Me.AutoBaseRadio.Location = New System.Drawing.Point(25, 44)
        Me.AutoBaseRadio.Name = "AutoBaseRadio"
        Me.AutoBaseRadio.Size = New System.Drawing.Size(72, 17)
        Me.AutoBaseRadio.TabIndex = 6
        Me.AutoBaseRadio.TabStop = True
        Me.AutoBaseRadio.Text = "Automatic"
        Me.AutoBaseRadio.UseVisualStyleBackColor = True
        '
        'MaxElevationLabel
        '
        Me.MaxElevationLabel.AutoSize = True
        Me.MaxElevationLabel.Location = New System.Drawing.Point(196, 23)
        Me.MaxElevationLabel.Name = "MaxElevationLabel"
        Me.MaxElevationLabel.Size = New System.Drawing.Size(77, 13)
        Me.MaxElevationLabel.TabIndex = 4
        Me.MaxElevationLabel.Text = "Max Elevation"
        '
        'MinElevationLabel
        '
        Me.MinElevationLabel.AutoSize = True
        Me.MinElevationLabel.Location = New System.Drawing.Point(22, 23)
        Me.MinElevationLabel.Name = "MinElevationLabel"
        Me.MinElevationLabel.Size = New System.Drawing.Size(74, 13)
        Me.MinElevationLabel.TabIndex = 3
        Me.MinElevationLabel.Text = "Min Elevation"
        '
        'ChartBaseTextBox
        '
        Me.ChartBaseTextBox.Location = New System.Drawing.Point(234, 44)
        Me.ChartBaseTextBox.Name = "ChartBaseTextBox"
        Me.ChartBaseTextBox.Size = New System.Drawing.Size(100, 20)
        Me.ChartBaseTextBox.TabIndex = 2
        '
        'ZScaleGroup
        '
        Me.ZScaleGroup.Controls.Add(Me.ZScaleTextBox)
        Me.ZScaleGroup.Controls.Add(Me.UserZScaleRadio)
        Me.ZScaleGroup.Controls.Add(Me.AutoZScaleRadio)
        Me.ZScaleGroup.Location = New System.Drawing.Point(5, 5)
        Me.ZScaleGroup.Name = "ZScaleGroup"
        Me.ZScaleGroup.Size = New System.Drawing.Size(340, 54)
        Me.ZScaleGroup.TabIndex = 0
        Me.ZScaleGroup.TabStop = False
        Me.ZScaleGroup.Text = "Z Scale"
        '
        'ZScaleTextBox
        '
        Me.ZScaleTextBox.Location = New System.Drawing.Point(234, 19)
        Me.ZScaleTextBox.Name = "ZScaleTextBox"
        Me.ZScaleTextBox.Size = New System.Drawing.Size(100, 20)
        Me.ZScaleTextBox.TabIndex = 2
        '
        'UserZScaleRadio
        '
        Me.UserZScaleRadio.AutoSize = True
        Me.UserZScaleRadio.Location = New System.Drawing.Point(117, 20)
        Me.UserZScaleRadio.Name = "UserZScaleRadio"
        Me.UserZScaleRadio.Size = New System.Drawing.Size(93, 17)
        Me.UserZScaleRadio.TabIndex = 1
        Me.UserZScaleRadio.TabStop = True
        Me.UserZScaleRadio.Text = "User Defined"
        Me.UserZScaleRadio.UseVisualStyleBackColor = True
        '
        'AutoZScaleRadio
        '
        Me.AutoZScaleRadio.AutoSize = True
        Me.AutoZScaleRadio.Location = New System.Drawing.Point(25, 20)
        Me.AutoZScaleRadio.Name = "AutoZScaleRadio"
        Me.AutoZScaleRadio.Size = New System.Drawing.Size(72, 17)
        Me.AutoZScaleRadio.TabIndex = 0
        Me.AutoZScaleRadio.TabStop = True
        Me.AutoZScaleRadio.Text = "Automatic"
        Me.AutoZScaleRadio.UseVisualStyleBackColor = True
        '
        'OptionFontDialog
        '
        Me.OptionFontDialog.ShowApply = True
        Me.OptionFontDialog.ShowColor = True
        '
        'frmETS_Options
        '
        Me.AcceptButton = Me.ApplyButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(360, 363)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.OptionsTabs)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETS_Options"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Options"
        Me.OptionsTabs.ResumeLayout(False)
        Me.GeneralTab.ResumeLayout(False)
        Me.ChartGroup.ResumeLayout(False)
        Me.ChartGroup.PerformLayout()
        Me.BackgroundGroup.ResumeLayout(False)
        Me.BackgroundGroup.PerformLayout()
        Me.TitleGroup.ResumeLayout(False)
        Me.TitleGroup.PerformLayout()
        Me.AxisSettingsTab.ResumeLayout(False)
        Me.AxisSettingsTab.PerformLayout()
        Me.TickLinesGroup.ResumeLayout(False)
        Me.TickLinesGroup.PerformLayout()
        Me.GridLinesGroup.ResumeLayout(False)
        Me.GridLinesGroup.PerformLayout()
        Me.DataDisplayTab.ResumeLayout(False)
        Me.SampleGroup.ResumeLayout(False)
        Me.SampleGroup.PerformLayout()
        Me.BaseGroup.ResumeLayout(False)
        Me.BaseGroup.PerformLayout()
        Me.ZScaleGroup.ResumeLayout(False)
        Me.ZScaleGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OptionsTabs As System.Windows.Forms.TabControl
    Friend WithEvents GeneralTab As System.Windows.Forms.TabPage
    Friend WithEvents AxisSettingsTab As System.Windows.Forms.TabPage
    Friend WithEvents TitleGroup As System.Windows.Forms.GroupBox
    Friend WithEvents TitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TitleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TitleBackCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TitleFontButton As System.Windows.Forms.Button
    Friend WithEvents OptionFontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents TitleBackButton As System.Windows.Forms.Button
    Friend WithEvents DataDisplayTab As System.Windows.Forms.TabPage
    Friend WithEvents TitleLineLabel As System.Windows.Forms.Label
    Friend WithEvents TitleBackLabel As System.Windows.Forms.Label
    Friend WithEvents BackgroundGroup As System.Windows.Forms.GroupBox
    Friend WithEvents TitleLineButton As System.Windows.Forms.Button
    Friend WithEvents GradientLabel As System.Windows.Forms.Label
    Friend WithEvents GradientComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents HatchLabel As System.Windows.Forms.Label
    Friend WithEvents FillColor2Label As System.Windows.Forms.Label
    Friend WithEvents FillColor2Button As System.Windows.Forms.Button
    Friend WithEvents HatchComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FillColorLabel As System.Windows.Forms.Label
    Friend WithEvents FillTypeLabel As System.Windows.Forms.Label
    Friend WithEvents FillTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FillColorButton As System.Windows.Forms.Button
    Friend WithEvents OptionColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents AxisXFontLabel As System.Windows.Forms.Label
    Friend WithEvents AxisXFontButton As System.Windows.Forms.Button
    Friend WithEvents AxisYFontLabel As System.Windows.Forms.Label
    Friend WithEvents AxisYFontButton As System.Windows.Forms.Button
    Friend WithEvents GridLinesGroup As System.Windows.Forms.GroupBox
    Friend WithEvents MinorXVisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MajorYVisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MinorYVisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MinorXWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MajorYWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MinorYWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MinorYStyleComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MajorYStyleComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MinorXStyleComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MinorYColorButton As System.Windows.Forms.Button
    Friend WithEvents MajorYColorButton As System.Windows.Forms.Button
    Friend WithEvents MinorXColorButton As System.Windows.Forms.Button
    Friend WithEvents MajorXVisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MajorXWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MajorXStyleComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MajorXColorButton As System.Windows.Forms.Button
    Friend WithEvents GridVisibleLabel As System.Windows.Forms.Label
    Friend WithEvents GridWidthLabel As System.Windows.Forms.Label
    Friend WithEvents GridLineStyleLabel As System.Windows.Forms.Label
    Friend WithEvents GridColorLabel As System.Windows.Forms.Label
    Friend WithEvents MinorYGridLabel As System.Windows.Forms.Label
    Friend WithEvents MajorYGridLabel As System.Windows.Forms.Label
    Friend WithEvents MinorXGridLabel As System.Windows.Forms.Label
    Friend WithEvents MajorXGridLabel As System.Windows.Forms.Label
    Friend WithEvents TickLinesGroup As System.Windows.Forms.GroupBox
    Friend WithEvents MinorYTickLengthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MajorYTickLengthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MinorXTickLengthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MajorXTickLengthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MinorXTickVisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MajorYTickVisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MinorYTickVisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MinorXTickWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MajorYTickWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MinorYTickWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MinorYTickColorButton As System.Windows.Forms.Button
    Friend WithEvents MajorYTickColorButton As System.Windows.Forms.Button
    Friend WithEvents MinorXTickColorButton As System.Windows.Forms.Button
    Friend WithEvents MajorXTickVisibleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MajorXTickWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MajorXTickColorButton As System.Windows.Forms.Button
    Friend WithEvents TickVisibleLabel As System.Windows.Forms.Label
    Friend WithEvents TickWidthLabel As System.Windows.Forms.Label
    Friend WithEvents TickLengthLabel As System.Windows.Forms.Label
    Friend WithEvents TickColorLabel As System.Windows.Forms.Label
    Friend WithEvents MinorYTickLabel As System.Windows.Forms.Label
    Friend WithEvents MajorYTickLabel As System.Windows.Forms.Label
    Friend WithEvents MinorXTickLabel As System.Windows.Forms.Label
    Friend WithEvents MajorXTickLabel As System.Windows.Forms.Label
    Friend WithEvents ChartGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ChartLineWidthLabel As System.Windows.Forms.Label
    Friend WithEvents ChartLineWidthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ChartLineColorLabel As System.Windows.Forms.Label
    Friend WithEvents ChartLineStyleLabel As System.Windows.Forms.Label
    Friend WithEvents ChartLineStyleComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ChartLineColorButton As System.Windows.Forms.Button
    Friend WithEvents ChartGradientLabel As System.Windows.Forms.Label
    Friend WithEvents ChartGradientComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ChartHatchLabel As System.Windows.Forms.Label
    Friend WithEvents ChartFillColor2Label As System.Windows.Forms.Label
    Friend WithEvents ChartFillColor2Button As System.Windows.Forms.Button
    Friend WithEvents ChartHatchComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ChartFillColorLabel As System.Windows.Forms.Label
    Friend WithEvents ChartFillTypeLabel As System.Windows.Forms.Label
    Friend WithEvents ChartFillTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ChartFillColorButton As System.Windows.Forms.Button
    Friend WithEvents BaseGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ChartBaseTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ZScaleGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ZScaleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UserZScaleRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AutoZScaleRadio As System.Windows.Forms.RadioButton
    Friend WithEvents MaxElevationLabel As System.Windows.Forms.Label
    Friend WithEvents MinElevationLabel As System.Windows.Forms.Label
    Friend WithEvents UserBaseRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AutoBaseRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SampleGroup As System.Windows.Forms.GroupBox
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents SampleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SampleDistanceLabel As System.Windows.Forms.Label
    Friend WithEvents SampleDistanceTextBox As System.Windows.Forms.TextBox
End Class
End Namespace
