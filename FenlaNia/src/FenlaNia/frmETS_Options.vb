' Lets the user edit the profile chart's appearance and sampling options, working directly on the
' shared AppSettingsModule.Settings object and the owning profile form held in cProc. After
' construction the caller must run initChartProperties, which fills the pick lists through
' setStandardControls and then copies each setting, plus live values from cProc.cControl, into the
' controls. While the dialog is open, colours and fonts live only in the buttons' BackColor,
' ForeColor and Font, and the radio handlers refill the scale and base boxes. Apply runs
' szalsaZoChartSettings, which writes every control back into the settings and calls
' cProc.updateChartSettings with a redraw flag that is set only when the sampling inputs changed.
' Close leaves without writing anything, but settings already applied stay applied.
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' There is no private copy of the settings, so whatever Apply writes is what any other reader of
''' AppSettingsModule.Settings sees from then on.
''' </summary>
Public Class frmETS_Options
    ''' <summary>
    ''' The owning profile form is set once in the constructor and never replaced. It supplies live
    ''' chart figures through cControl and receives updates through updateChartSettings, so every
    ''' method that uses it needs the constructor to have run with a non-null form.
    ''' </summary>
    Dim cProc As frmETS_Profile
    ''' <summary>
    ''' Create a new instance of this form to set all custom settings
    ''' </summary>
    ''' <param name="mainForm">The main form created for profile display</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef mainForm As frmETS_Profile)
        ' This call is required by the designer.
        InitializeComponent()
        ' store reference to main form
        cProc = mainForm
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' Set the values of options from the chart control (global)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub initChartProperties()
        ' If any step throws, loading stops there and the exception is logged. Controls after that
        ' point keep whatever the designer gave them, and a later Apply would write those values
        ' back.
        Try
            ' fill the combo boxes
            setStandardControls()
            ' default display options for profile display
            TitleCheckBox.Checked = AppSettingsModule.Settings.TitleVisible
            ' The combo lists are filled first so that a stored text matching an item selects it.
            ' Selecting a fill type this way raises SelectedIndexChanged, and that handler shows
            ' the matching colour, hatch and gradient controls before the user sees the form.
            TitleTextBox.Text = AppSettingsModule.Settings.TitleText
            TitleBackCheckBox.Checked = AppSettingsModule.Settings.TitleBackDisplay
            TitleBackButton.BackColor = AppSettingsModule.Settings.TitleBackColor
            TitleLineButton.BackColor = AppSettingsModule.Settings.TitleBackLineColor
            ' The title font button is painted with the title background colour so it previews the
            ' title text as it will appear. btnTitleBack_Click keeps the two in step.
            TitleFontButton.BackColor = AppSettingsModule.Settings.TitleBackColor
            TitleFontButton.ForeColor = AppSettingsModule.Settings.TitleColor
            TitleFontButton.Font = AppSettingsModule.Settings.TitleFont
            ' control background fill
            FillTypeComboBox.Text = AppSettingsModule.Settings.ControlFillType
            FillColorButton.BackColor = AppSettingsModule.Settings.ControlFillColor
            FillColor2Button.BackColor = AppSettingsModule.Settings.ControlFillColor2
            HatchComboBox.Text = AppSettingsModule.Settings.ControlFillHatchStyle
            GradientComboBox.Text = AppSettingsModule.Settings.ControlFillGradientStyle
            ' chart line and fill settings
            ChartLineStyleComboBox.Text = AppSettingsModule.Settings.ChartLineStyle
            ChartLineColorButton.BackColor = AppSettingsModule.Settings.ChartLineColor
            ' Widths are stored as integers and shown as the strings "1" to "5". A stored width
            ' outside that range matches no list item and appears only as text.
            ChartLineWidthComboBox.Text = AppSettingsModule.Settings.ChartLineWidth.ToString
            ChartFillTypeComboBox.Text = AppSettingsModule.Settings.ChartFillType
            ChartFillColorButton.BackColor = AppSettingsModule.Settings.ChartFillColor
            ChartFillColor2Button.BackColor = AppSettingsModule.Settings.ChartFillColor2
            ChartHatchComboBox.Text = AppSettingsModule.Settings.ChartFillHatchStyle
            ChartGradientComboBox.Text = AppSettingsModule.Settings.ChartFillGradientStyle
            ' settings for the axis titles
            AxisXFontButton.Font = AppSettingsModule.Settings.AxisXFont
            AxisYFontButton.Font = AppSettingsModule.Settings.AxisYFont
            AxisXFontButton.ForeColor = AppSettingsModule.Settings.AxisXFontColor
            AxisYFontButton.ForeColor = AppSettingsModule.Settings.AxisYFontColor
            ' settings for the axis ticks, grids
            MajorXTickColorButton.BackColor = AppSettingsModule.Settings.XmajorTickColor
            ' Tick lengths go into free text boxes, not lists, so any stored integer is shown as
            ' is. The KeyPress handlers at the end of the class limit what can be typed.
            MajorXTickLengthTextBox.Text = AppSettingsModule.Settings.XmajorTickLength.ToString
            MajorXTickWidthComboBox.Text = AppSettingsModule.Settings.XmajorTickWidth.ToString
            MajorXTickVisibleCheckBox.Checked = AppSettingsModule.Settings.XmajorTickVisible
            MinorXTickColorButton.BackColor = AppSettingsModule.Settings.XminorTickColor
            MinorXTickLengthTextBox.Text = AppSettingsModule.Settings.XminorTickLength.ToString
            MinorXTickWidthComboBox.Text = AppSettingsModule.Settings.XminorTickWidth.ToString
            MinorXTickVisibleCheckBox.Checked = AppSettingsModule.Settings.XminorTickVisible
            MajorYTickColorButton.BackColor = AppSettingsModule.Settings.YmajorTickColor
            MajorYTickLengthTextBox.Text = AppSettingsModule.Settings.YmajorTickLength.ToString
            MajorYTickWidthComboBox.Text = AppSettingsModule.Settings.YmajorTickWidth.ToString
            MajorYTickVisibleCheckBox.Checked = AppSettingsModule.Settings.YmajorTickVisible
            MinorYTickColorButton.BackColor = AppSettingsModule.Settings.YminorTickColor
            MinorYTickLengthTextBox.Text = AppSettingsModule.Settings.YminorTickLength.ToString
            MinorYTickWidthComboBox.Text = AppSettingsModule.Settings.YminorTickWidth.ToString
            MinorYTickVisibleCheckBox.Checked = AppSettingsModule.Settings.YminorTickVisible
            MajorXColorButton.BackColor = AppSettingsModule.Settings.XmajorGridColor
            MajorXStyleComboBox.Text = AppSettingsModule.Settings.XmajorGridStyle
            MajorXWidthComboBox.Text = AppSettingsModule.Settings.XmajorGridWidth.ToString
            MajorXVisibleCheckBox.Checked = AppSettingsModule.Settings.XmajorGridVisible
            MinorXColorButton.BackColor = AppSettingsModule.Settings.XminorGridColor
            MinorXStyleComboBox.Text = AppSettingsModule.Settings.XminorGridStyle
            MinorXWidthComboBox.Text = AppSettingsModule.Settings.XminorGridWidth.ToString
            MinorXVisibleCheckBox.Checked = AppSettingsModule.Settings.XminorGridVisible
            MajorYColorButton.BackColor = AppSettingsModule.Settings.YmajorGridColor
            MajorYStyleComboBox.Text = AppSettingsModule.Settings.YmajorGridStyle
            MajorYWidthComboBox.Text = AppSettingsModule.Settings.YmajorGridWidth.ToString
            MajorYVisibleCheckBox.Checked = AppSettingsModule.Settings.YmajorGridVisible
            MinorYColorButton.BackColor = AppSettingsModule.Settings.YminorGridColor
            MinorYStyleComboBox.Text = AppSettingsModule.Settings.YminorGridStyle
            MinorYWidthComboBox.Text = AppSettingsModule.Settings.YminorGridWidth.ToString
            MinorYVisibleCheckBox.Checked = AppSettingsModule.Settings.YminorGridVisible
            ' ---------------- set z scaling and base ---------------
            If AppSettingsModule.Settings.ZScaleAuto = True Then
                ' auto scale
                AutoZScaleRadio.Checked = True
                ' Checking the auto radio can already have fired rdAuto_CheckedChanged, which
                ' writes its own computed ratio. This line then replaces that with the chart's
                ' current zScale rounded to whole units, for example 12.6 shows as "13".
                ZScaleTextBox.Text = cProc.cControl.zScale.ToString("0")
                ' In auto mode the box only displays the value. szalsaZoChartSettings does not
                ' store it as the user scale.
                ZScaleTextBox.ReadOnly = True
            Else
                ' user defined scale
                UserZScaleRadio.Checked = True
                ' Here the stored user scale is shown without a format string, unlike the
                ' rdAuto_CheckedChanged path, which formats it with gcVertFormat.
                ZScaleTextBox.Text = AppSettingsModule.Settings.UserZScale.ToString
                ZScaleTextBox.ReadOnly = False
            End If
            If AppSettingsModule.Settings.ChartBaseAuto = True Then
                ' automatic base
                AutoBaseRadio.Checked = True
                ChartBaseTextBox.Text = cProc.cControl.chartPane.chartBase.ToString
                ChartBaseTextBox.ReadOnly = True
            Else
                ' user defined base
                UserBaseRadio.Checked = True
                ' The stored manual base is shown as it is. ChartBaseTextBox is also what
                ' szalsaZoChartSettings reads back in both modes.
                ChartBaseTextBox.Text = AppSettingsModule.Settings.ChartBase.ToString
                ChartBaseTextBox.ReadOnly = False
            End If
            ' The elevation range is shown rounded to whole units, for example 101.7 shows as
            ' "102". It gives the user the span to weigh when entering a manual base or scale.
            MinElevationLabel.Text = "Min Elevation: " & cProc.cControl.minHeight.ToString("0")
            MaxElevationLabel.Text = "Max Elevation: " & cProc.cControl.maxHeight.ToString("0")
            ' ---------------- current chart base ---------------
            If AutoBaseRadio.Checked = True Then
                ' This rewrites the automatic base with two decimals, for example 123.456 becomes
                ' "123.46". Because the box is saved as ChartBase on Apply, the rounded value is
                ' what gets stored.
                ChartBaseTextBox.Text = cProc.cControl.chartPane.chartBase.ToString("0.00")
            End If
            ' These two values are compared against the stored settings on Apply, and only a
            ' difference in them makes the chart redraw.
            SampleDistanceTextBox.Text = AppSettingsModule.Settings.SampleDistance.ToString
            SampleCheckBox.Checked = AppSettingsModule.Settings.TinUseSample

        Catch ex As Exception
            ' set error string and write to log file
            Dim strMsg As String = gEtsErrStrs.ET_ErrShortDescrip & ex.Message & ArcGisHelpers.ET_GetVerString()
            ' The log entry names the form and the method, so the same message text from different
            ' methods can still be told apart.
            Dim strProc As String = Me.Name & ".initChartProperties"

            ' write the message to the log file
            LogFile.ET_WriteLogEntry(strMsg, strProc, False)
        End Try
    End Sub
    ''' <summary>
    ''' Allow user to change the title background color
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnTitleBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TitleBackButton.Click
        ' The dialog opens at the button's current colour, and any result other than Cancel is
        ' taken as acceptance. If the dialog throws, the exception is swallowed and the colour is
        ' left unchanged.
        Try
            ' need to launch the color dialog
            OptionColorDialog.Color = TitleBackButton.BackColor

            ' return the selected color
            If OptionColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                ' update the color object
                TitleBackButton.BackColor = OptionColorDialog.Color
                ' The font button's background is kept the same as the title background so its
                ' preview stays accurate. szalsaZoChartSettings reads only TitleBackButton for the
                ' stored colour.
                TitleFontButton.BackColor = OptionColorDialog.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only the button's own BackColor changes, and that is where szalsaZoChartSettings reads
    ''' TitleBackLineColor from.
    ''' </summary>
    Private Sub btnTitleLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TitleLineButton.Click
        Try
            ' need to launch the color dialog
            OptionColorDialog.Color = TitleLineButton.BackColor

            ' return the selected color
            If OptionColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                ' update the color object
                TitleLineButton.BackColor = OptionColorDialog.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves the title font button and both axis font buttons. Each button's Font and
    ''' ForeColor are the only store of the chosen font and colour until szalsaZoChartSettings
    ''' reads them back.
    ''' </summary>
    Private Sub btnXFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TitleFontButton.Click, AxisXFontButton.Click, AxisYFontButton.Click
        Try
            ' Only Button controls are wired to this handler, and the sender tells which of the
            ' three font settings is being edited.
            Dim btn As Button = CType(sender, Button)
            ' need to launch the fontdialog
            OptionFontDialog.Font = btn.Font
            ' The dialog starts from the button's current font and colour, so cancelling or
            ' reopening does not lose what was chosen earlier.
            OptionFontDialog.Color = btn.ForeColor
            ' allow the user to alter the font and color
            If OptionFontDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                ' The chosen font and colour are stored straight on the button, which both
                ' previews them and holds them until Apply reads them back.
                btn.Font = OptionFontDialog.Font
                btn.ForeColor = OptionFontDialog.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This works as a visibility table. None hides every fill control. Solid shows one colour.
    ''' Hatch shows a fore and back colour plus the hatch list. Gradient shows two colours plus the
    ''' gradient list. Text matching none of the four leaves the layout as it was.
    ''' </summary>
    Private Sub cmbFillType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FillTypeComboBox.SelectedIndexChanged
        Try
            ' The comparisons use the same constants that setStandardControls puts in the list, so
            ' selecting an item always matches one branch.
            If FillTypeComboBox.Text = gcbNone Then
                FillColorLabel.Visible = False
                FillColorButton.Visible = False
                FillColor2Label.Visible = False
                FillColor2Button.Visible = False
                HatchLabel.Visible = False
                HatchComboBox.Visible = False
                GradientLabel.Visible = False
                GradientComboBox.Visible = False
            ElseIf FillTypeComboBox.Text = gcbSolid Then
                FillColorLabel.Visible = True
                ' The labels are renamed per mode because the same two colour buttons mean
                ' different things under hatch and gradient fills.
                FillColorLabel.Text = "Color"
                FillColorButton.Visible = True
                FillColor2Label.Visible = False
                FillColor2Button.Visible = False
                HatchLabel.Visible = False
                HatchComboBox.Visible = False
                GradientLabel.Visible = False
                GradientComboBox.Visible = False
            ElseIf FillTypeComboBox.Text = gcbHatch Then
                FillColorLabel.Visible = True
                FillColorLabel.Text = "Color"
                FillColor2Label.Text = "Back Color"
                FillColorButton.Visible = True
                FillColor2Label.Visible = True
                FillColor2Button.Visible = True
                HatchLabel.Visible = True
                HatchComboBox.Visible = True
                GradientLabel.Visible = False
                GradientComboBox.Visible = False
            ElseIf FillTypeComboBox.Text = gcbGradient Then
                FillColorLabel.Visible = True
                FillColorLabel.Text = "Fill Color"
                FillColor2Label.Text = "Fill Color2"
                FillColorButton.Visible = True
                FillColor2Label.Visible = True
                FillColor2Button.Visible = True
                HatchLabel.Visible = False
                HatchComboBox.Visible = False
                GradientLabel.Visible = True
                GradientComboBox.Visible = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This mirrors the control-background handler for the chart's own fill controls. A change to
    ''' one branch table probably needs the same change here to keep the two panels consistent.
    ''' </summary>
    Private Sub cmbChartFillType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartFillTypeComboBox.SelectedIndexChanged
        Try
            ' Hiding a control does not clear its value, so a hidden colour or style is still
            ' written back to the settings on Apply.
            If ChartFillTypeComboBox.Text = gcbNone Then
                ChartFillColorLabel.Visible = False
                ChartFillColorButton.Visible = False
                ChartFillColor2Label.Visible = False
                ChartFillColor2Button.Visible = False
                ChartHatchLabel.Visible = False
                ChartHatchComboBox.Visible = False
                ChartGradientLabel.Visible = False
                ChartGradientComboBox.Visible = False
            ElseIf ChartFillTypeComboBox.Text = gcbSolid Then
                ChartFillColorLabel.Visible = True
                ChartFillColorLabel.Text = "Color"
                ChartFillColorButton.Visible = True
                ChartFillColor2Label.Visible = False
                ChartFillColor2Button.Visible = False
                ChartHatchLabel.Visible = False
                ChartHatchComboBox.Visible = False
                ChartGradientLabel.Visible = False
                ChartGradientComboBox.Visible = False
            ElseIf ChartFillTypeComboBox.Text = gcbHatch Then
                ChartFillColorLabel.Visible = True
                ChartFillColorLabel.Text = "Color"
                ChartFillColor2Label.Text = "Back Color"
                ChartFillColorButton.Visible = True
                ChartFillColor2Label.Visible = True
                ChartFillColor2Button.Visible = True
                ChartHatchLabel.Visible = True
                ChartHatchComboBox.Visible = True
                ChartGradientLabel.Visible = False
                ChartGradientComboBox.Visible = False
            ElseIf ChartFillTypeComboBox.Text = gcbGradient Then
                ChartFillColorLabel.Visible = True
                ChartFillColorLabel.Text = "Fill Color"
                ChartFillColor2Label.Text = "Fill Color2"
                ChartFillColorButton.Visible = True
                ChartFillColor2Label.Visible = True
                ChartFillColor2Button.Visible = True
                ChartHatchLabel.Visible = False
                ChartHatchComboBox.Visible = False
                ChartGradientLabel.Visible = True
                ChartGradientComboBox.Visible = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shared by every colour button except the title back and title line buttons. The button's
    ''' BackColor holds the chosen colour, and szalsaZoChartSettings reads it from there.
    ''' </summary>
    Private Sub btnFillColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FillColor2Button.Click, FillColorButton.Click, MinorYColorButton.Click, MajorYColorButton.Click, MinorXColorButton.Click, MajorXColorButton.Click, MinorYTickColorButton.Click, MajorYTickColorButton.Click, MinorXTickColorButton.Click, MajorXTickColorButton.Click, ChartLineColorButton.Click, ChartFillColor2Button.Click, ChartFillColorButton.Click
        ' Every wired sender is a Button, so the cast picks out which colour setting is being
        ' edited.
        Try
            Dim btn As Button = CType(sender, Button)
            ' need to launch the color dialog
            OptionColorDialog.Color = btn.BackColor
            ' allow the user to alter the color
            If OptionColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                ' Cancel keeps the old colour. Otherwise the button's BackColor becomes the only
                ' record of the new colour until Apply.
                btn.BackColor = OptionColorDialog.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Apply is also the form's AcceptButton, so Enter applies too, and the dialog stays open.
    ''' Errors are logged inside szalsaZoChartSettings.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        ' Nothing is saved until this runs. Choices made in the dialog only change the controls
        ' themselves.
        Try
            ' The form stays open, so the user can apply again after further edits.
            szalsaZoChartSettings()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Close does not undo earlier Apply calls, because those have already written into the shared
    ''' settings.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            ' The Cancel result tells a caller using ShowDialog that the form was dismissed rather
            ' than accepted.
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Controls are copied into the settings in order. The CInt, CDbl and CSng conversions throw on
    ''' empty or non-numeric text, which stops the copy part way: fields before the failure are
    ''' already written, later ones keep their old values, updateChartSettings is not called, and
    ''' the error is logged.
    ''' </summary>
    Private Sub szalsaZoChartSettings()
        Try
            ' store current settings from form
            AppSettingsModule.Settings.ControlFillType = FillTypeComboBox.Text
            AppSettingsModule.Settings.ControlFillColor = FillColorButton.BackColor
            AppSettingsModule.Settings.ControlFillColor2 = FillColor2Button.BackColor
            AppSettingsModule.Settings.ControlFillGradientStyle = GradientComboBox.Text
            AppSettingsModule.Settings.ControlFillHatchStyle = HatchComboBox.Text
            AppSettingsModule.Settings.TitleText = TitleTextBox.Text
            AppSettingsModule.Settings.TitleFont = TitleFontButton.Font
            AppSettingsModule.Settings.TitleColor = TitleFontButton.ForeColor
            AppSettingsModule.Settings.TitleBackColor = TitleBackButton.BackColor
            AppSettingsModule.Settings.TitleBackLineColor = TitleLineButton.BackColor
            AppSettingsModule.Settings.TitleBackDisplay = TitleBackCheckBox.Checked
            AppSettingsModule.Settings.TitleVisible = TitleCheckBox.Checked
            ' chart line and fill settings
            AppSettingsModule.Settings.ChartLineStyle = ChartLineStyleComboBox.Text
            AppSettingsModule.Settings.ChartLineColor = ChartLineColorButton.BackColor
            ' CInt rounds halves to even, for example "2.5" becomes 2 and "3.5" becomes 4. List
            ' items are whole numbers, so only typed text can produce such values.
            AppSettingsModule.Settings.ChartLineWidth = CInt(ChartLineWidthComboBox.Text)
            AppSettingsModule.Settings.ChartFillType = ChartFillTypeComboBox.Text
            AppSettingsModule.Settings.ChartFillColor = ChartFillColorButton.BackColor
            AppSettingsModule.Settings.ChartFillColor2 = ChartFillColor2Button.BackColor
            AppSettingsModule.Settings.ChartFillHatchStyle = ChartHatchComboBox.Text
            AppSettingsModule.Settings.ChartFillGradientStyle = ChartGradientComboBox.Text
            ' axis fonts
            AppSettingsModule.Settings.AxisXFont = AxisXFontButton.Font
            AppSettingsModule.Settings.AxisXFontColor = AxisXFontButton.ForeColor
            AppSettingsModule.Settings.AxisYFont = AxisYFontButton.Font
            AppSettingsModule.Settings.AxisYFontColor = AxisYFontButton.ForeColor
            ' axis ticks, grids
            AppSettingsModule.Settings.XmajorTickColor = MajorXTickColorButton.BackColor
            ' The tick lengths come from free text, so an empty box stops the whole apply at this
            ' point, as described above.
            AppSettingsModule.Settings.XmajorTickLength = CInt(MajorXTickLengthTextBox.Text)
            AppSettingsModule.Settings.XmajorTickWidth = CInt(MajorXTickWidthComboBox.Text)
            AppSettingsModule.Settings.XmajorTickVisible = MajorXTickVisibleCheckBox.Checked
            AppSettingsModule.Settings.XminorTickColor = MinorXTickColorButton.BackColor
            AppSettingsModule.Settings.XminorTickLength = CInt(MinorXTickLengthTextBox.Text)
            AppSettingsModule.Settings.XminorTickWidth = CInt(MinorXTickWidthComboBox.Text)
            AppSettingsModule.Settings.XminorTickVisible = MinorXTickVisibleCheckBox.Checked
            AppSettingsModule.Settings.YmajorTickColor = MajorYTickColorButton.BackColor
            AppSettingsModule.Settings.YmajorTickLength = CInt(MajorYTickLengthTextBox.Text)
            AppSettingsModule.Settings.YmajorTickWidth = CInt(MajorYTickWidthComboBox.Text)
            AppSettingsModule.Settings.YmajorTickVisible = MajorYTickVisibleCheckBox.Checked
            AppSettingsModule.Settings.YminorTickColor = MinorYTickColorButton.BackColor
            AppSettingsModule.Settings.YminorTickLength = CInt(MinorYTickLengthTextBox.Text)
            AppSettingsModule.Settings.YminorTickWidth = CInt(MinorYTickWidthComboBox.Text)
            AppSettingsModule.Settings.YminorTickVisible = MinorYTickVisibleCheckBox.Checked
            AppSettingsModule.Settings.XmajorGridColor = MajorXColorButton.BackColor
            AppSettingsModule.Settings.XmajorGridStyle = MajorXStyleComboBox.Text
            AppSettingsModule.Settings.XmajorGridWidth = CInt(MajorXWidthComboBox.Text)
            AppSettingsModule.Settings.XmajorGridVisible = MajorXVisibleCheckBox.Checked
            AppSettingsModule.Settings.XminorGridColor = MinorXColorButton.BackColor
            AppSettingsModule.Settings.XminorGridStyle = MinorXStyleComboBox.Text
            AppSettingsModule.Settings.XminorGridWidth = CInt(MinorXWidthComboBox.Text)
            AppSettingsModule.Settings.XminorGridVisible = MinorXVisibleCheckBox.Checked
            AppSettingsModule.Settings.YmajorGridColor = MajorYColorButton.BackColor
            AppSettingsModule.Settings.YmajorGridStyle = MajorYStyleComboBox.Text
            AppSettingsModule.Settings.YmajorGridWidth = CInt(MajorYWidthComboBox.Text)
            AppSettingsModule.Settings.YmajorGridVisible = MajorYVisibleCheckBox.Checked
            AppSettingsModule.Settings.YminorGridColor = MinorYColorButton.BackColor
            AppSettingsModule.Settings.YminorGridStyle = MinorYStyleComboBox.Text
            AppSettingsModule.Settings.YminorGridWidth = CInt(MinorYWidthComboBox.Text)
            AppSettingsModule.Settings.YminorGridVisible = MinorYVisibleCheckBox.Checked
            ' z and base settings
            AppSettingsModule.Settings.ZScaleAuto = AutoZScaleRadio.Checked
            ' In auto mode the box holds the computed ratio, so skipping this keeps the user's own
            ' scale for when they switch back.
            If UserZScaleRadio.Checked = True Then
                ' user scale setting
                AppSettingsModule.Settings.UserZScale = CDbl(ZScaleTextBox.Text)
            End If
            ' Unlike the z scale, the base box is saved as ChartBase in both modes. In auto mode
            ' that stores the automatic base shown in the box, for example "123.46".
            AppSettingsModule.Settings.ChartBaseAuto = AutoBaseRadio.Checked
            ' set manual base setting
            AppSettingsModule.Settings.ChartBase = CSng(ChartBaseTextBox.Text)
            ' chart update needed?
            Dim bNeedRedraw As Boolean = False
            ' check for sample distance change
            If CDbl(SampleDistanceTextBox.Text) <> AppSettingsModule.Settings.SampleDistance Then
                ' if changed
                AppSettingsModule.Settings.SampleDistance = CDbl(SampleDistanceTextBox.Text)
                ' Only the sampling inputs set the flag. Every appearance change passes False.
                bNeedRedraw = True
            End If
            ' check for use sample update
            If SampleCheckBox.Checked <> AppSettingsModule.Settings.TinUseSample Then
                ' if changed
                AppSettingsModule.Settings.TinUseSample = SampleCheckBox.Checked
                ' A changed checkbox forces the redraw even when the distance stays the same.
                bNeedRedraw = True
            End If
            ' update the profile chart control
            cProc.updateChartSettings(bNeedRedraw)

        Catch ex As Exception
            ' set error string and write to log file
            Dim strMsg As String = gEtsErrStrs.ET_ErrShortDescrip & ex.Message & ArcGisHelpers.ET_GetVerString()
            ' The log entry names this method, so a failed conversion during Apply can be traced
            ' here.
            Dim strProc As String = Me.Name & ".szalsaZoChartSettings"

            ' write the message to the log file
            LogFile.ET_WriteLogEntry(strMsg, strProc, False)
        End Try
    End Sub
    ''' <summary>
    ''' Items are appended, never cleared first, so a second call to initChartProperties would list
    ''' every entry twice.
    ''' </summary>
    Private Sub setStandardControls()
        Try
            Dim nIndex As Integer = 0
            ' --------------- set default items to combo boxes --------------
            ' control background fill type items
            nIndex = FillTypeComboBox.Items.Add(gcbNone)
            nIndex = FillTypeComboBox.Items.Add(gcbSolid)
            nIndex = FillTypeComboBox.Items.Add(gcbHatch)
            nIndex = FillTypeComboBox.Items.Add(gcbGradient)
            ' hatch style items
            nIndex = HatchComboBox.Items.Add(gcbBackwardDiagonal)
            nIndex = HatchComboBox.Items.Add(gcbCross)
            nIndex = HatchComboBox.Items.Add(gcbHorizontal)
            nIndex = HatchComboBox.Items.Add(gcbVertical)
            nIndex = HatchComboBox.Items.Add(gcbForwardDiagonal)
            nIndex = HatchComboBox.Items.Add(gcbDiagonalCross)
            ' gradient style items
            nIndex = GradientComboBox.Items.Add(gcbBackwardDiagonal)
            nIndex = GradientComboBox.Items.Add(gcbForwardDiagonal)
            nIndex = GradientComboBox.Items.Add(gcbHorizontal)
            nIndex = GradientComboBox.Items.Add(gcbVertical)
            ' line style for the chart line
            nIndex = ChartLineStyleComboBox.Items.Add(gcbSolid)
            nIndex = ChartLineStyleComboBox.Items.Add(gcbDash)
            nIndex = ChartLineStyleComboBox.Items.Add(gcbDashDot)
            nIndex = ChartLineStyleComboBox.Items.Add(gcbDot)
            nIndex = ChartLineStyleComboBox.Items.Add(gcbDashDotDot)
            ' chart fill type items
            nIndex = ChartFillTypeComboBox.Items.Add(gcbNone)
            nIndex = ChartFillTypeComboBox.Items.Add(gcbSolid)
            nIndex = ChartFillTypeComboBox.Items.Add(gcbHatch)
            nIndex = ChartFillTypeComboBox.Items.Add(gcbGradient)
            ' chart hatch style items
            nIndex = ChartHatchComboBox.Items.Add(gcbBackwardDiagonal)
            nIndex = ChartHatchComboBox.Items.Add(gcbCross)
            nIndex = ChartHatchComboBox.Items.Add(gcbHorizontal)
            nIndex = ChartHatchComboBox.Items.Add(gcbVertical)
            nIndex = ChartHatchComboBox.Items.Add(gcbForwardDiagonal)
            nIndex = ChartHatchComboBox.Items.Add(gcbDiagonalCross)
            ' chart gradient style items
            nIndex = ChartGradientComboBox.Items.Add(gcbBackwardDiagonal)
            nIndex = ChartGradientComboBox.Items.Add(gcbForwardDiagonal)
            nIndex = ChartGradientComboBox.Items.Add(gcbHorizontal)
            nIndex = ChartGradientComboBox.Items.Add(gcbVertical)
            ' major X grid line style
            nIndex = MajorXStyleComboBox.Items.Add(gcbSolid)
            nIndex = MajorXStyleComboBox.Items.Add(gcbDash)
            nIndex = MajorXStyleComboBox.Items.Add(gcbDashDot)
            nIndex = MajorXStyleComboBox.Items.Add(gcbDot)
            nIndex = MajorXStyleComboBox.Items.Add(gcbDashDotDot)
            ' minor X
            nIndex = MinorXStyleComboBox.Items.Add(gcbSolid)
            nIndex = MinorXStyleComboBox.Items.Add(gcbDash)
            nIndex = MinorXStyleComboBox.Items.Add(gcbDashDot)
            nIndex = MinorXStyleComboBox.Items.Add(gcbDot)
            nIndex = MinorXStyleComboBox.Items.Add(gcbDashDotDot)
            ' major Y
            nIndex = MajorYStyleComboBox.Items.Add(gcbSolid)
            nIndex = MajorYStyleComboBox.Items.Add(gcbDash)
            nIndex = MajorYStyleComboBox.Items.Add(gcbDashDot)
            nIndex = MajorYStyleComboBox.Items.Add(gcbDot)
            nIndex = MajorYStyleComboBox.Items.Add(gcbDashDotDot)
            ' minor Y
            nIndex = MinorYStyleComboBox.Items.Add(gcbSolid)
            nIndex = MinorYStyleComboBox.Items.Add(gcbDash)
            nIndex = MinorYStyleComboBox.Items.Add(gcbDashDot)
            nIndex = MinorYStyleComboBox.Items.Add(gcbDot)
            nIndex = MinorYStyleComboBox.Items.Add(gcbDashDotDot)
            ' width for line thickness
            Dim x As Integer
            ' Each width list gets the items "1" through "5". These are the strings
            ' initChartProperties matches against the stored widths' ToString.
            For x = 1 To 5
                nIndex = ChartLineWidthComboBox.Items.Add(x.ToString)
                nIndex = MajorXTickWidthComboBox.Items.Add(x.ToString)
                nIndex = MinorXTickWidthComboBox.Items.Add(x.ToString)
                nIndex = MajorYTickWidthComboBox.Items.Add(x.ToString)
                nIndex = MinorYTickWidthComboBox.Items.Add(x.ToString)
                nIndex = MajorXWidthComboBox.Items.Add(x.ToString)
                nIndex = MinorXWidthComboBox.Items.Add(x.ToString)
                nIndex = MajorYWidthComboBox.Items.Add(x.ToString)
                nIndex = MinorYWidthComboBox.Items.Add(x.ToString)
            Next
        Catch ex As Exception
            ' set error string and write to log file
            Dim strMsg As String = gEtsErrStrs.ET_ErrShortDescrip & ex.Message & ArcGisHelpers.ET_GetVerString()
            Dim strProc As String = Me.Name & ".setStandardControls"

            ' write the message to the log file
            LogFile.ET_WriteLogEntry(strMsg, strProc, False)
        End Try
    End Sub
    ''' <summary>
    ''' Only the auto radio is handled. Choosing the user radio unchecks this one, assuming they
    ''' share a group, and that change lands in the Else branch.
    ''' </summary>
    Private Sub rdAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoZScaleRadio.CheckedChanged
        Try
            If AutoZScaleRadio.Checked = True Then
                ' switch to auto z scale
                Dim dWidthRatio As Double = cProc.cControl.chartPane.paneWidth / cProc.cControl.chartPane.xMax
                Dim dHeightRatio As Double = cProc.cControl.chartPane.paneHeight / (cProc.cControl.chartPane.yMax - cProc.cControl.chartPane.yMin)
                Dim dhValue As Double = dHeightRatio / dWidthRatio
                ZScaleTextBox.Text = dhValue.ToString(gcVertFormat)
                ' The computed ratio is only displayed. If an exception occurs, it is swallowed
                ' and the box is left as it was.
                ZScaleTextBox.ReadOnly = True
            Else
                ' switch to user defined z scale
                ZScaleTextBox.Text = AppSettingsModule.Settings.UserZScale.ToString(gcVertFormat)
                ' Switching back to user mode restores the stored user scale, not what the box
                ' held while in auto mode.
                ZScaleTextBox.ReadOnly = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub rdAutoBase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoBaseRadio.CheckedChanged
        Try
            If AutoBaseRadio.Checked = True Then
                ' switch to automatic base
                ChartBaseTextBox.Text = cProc.cControl.chartPane.yMin.ToString
                ChartBaseTextBox.ReadOnly = True
            Else
                ' switch to user defined base
                ChartBaseTextBox.Text = AppSettingsModule.Settings.ChartBase.ToString
                ' Switching to manual restores the stored base. Whatever the box holds is what
                ' Apply saves.
                ChartBaseTextBox.ReadOnly = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This handler serves the minor Y tick length box. Setting Handled to True drops the typed
    ''' character, and the helper's result decides that. Pasted text does not pass through KeyPress.
    ''' </summary>
    Private Sub txtTitleXAxis_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinorYTickLengthTextBox.KeyPress
        Try
            Dim cControl As TextBox = CType(sender, TextBox)
            ' only allow enter numeric entries
            e.Handled = ArcGisHelpers.ET_AllowOnlyNumericKeyPress(cControl, e.KeyChar, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This handler serves the major Y tick length box and uses the same helper call as the other
    ''' length boxes.
    ''' </summary>
    Private Sub txtScale_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MajorYTickLengthTextBox.KeyPress
        Try
            Dim cControl As TextBox = CType(sender, TextBox)
            ' only allow enter numeric entries
            e.Handled = ArcGisHelpers.ET_AllowOnlyNumericKeyPress(cControl, e.KeyChar, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This handler serves the minor X tick length box, so its text is limited the same way before
    ''' CInt reads it on Apply.
    ''' </summary>
    Private Sub txtMajorX_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinorXTickLengthTextBox.KeyPress
        Try
            Dim cControl As TextBox = CType(sender, TextBox)
            ' only allow enter numeric entries
            e.Handled = ArcGisHelpers.ET_AllowOnlyNumericKeyPress(cControl, e.KeyChar, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This handler serves the major X tick length box.
    ''' </summary>
    Private Sub txtMinorX_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MajorXTickLengthTextBox.KeyPress
        Try
            Dim cControl As TextBox = CType(sender, TextBox)
            ' only allow enter numeric entries
            e.Handled = ArcGisHelpers.ET_AllowOnlyNumericKeyPress(cControl, e.KeyChar, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only keystrokes are filtered here. An empty box still reaches CSng on Apply.
    ''' </summary>
    Private Sub txtChartBase_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ChartBaseTextBox.KeyPress
        Try
            Dim cControl As TextBox = CType(sender, TextBox)
            ' only allow enter numeric entries
            e.Handled = ArcGisHelpers.ET_AllowOnlyNumericKeyPress(cControl, e.KeyChar, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Typing has a visible effect only in user mode, because the box is read-only while auto scale
    ''' is selected.
    ''' </summary>
    Private Sub txtZScale_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ZScaleTextBox.KeyPress
        Try
            Dim cControl As TextBox = CType(sender, TextBox)
            ' only allow enter numeric entries
            e.Handled = ArcGisHelpers.ET_AllowOnlyNumericKeyPress(cControl, e.KeyChar, False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This filters the sample distance box, whose value on Apply decides whether the chart is
    ''' redrawn.
    ''' </summary>
    Private Sub txtDistance_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SampleDistanceTextBox.KeyPress
        Try
            Dim cControl As TextBox = CType(sender, TextBox)
            ' only allow enter numeric entries
            e.Handled = ArcGisHelpers.ET_AllowOnlyNumericKeyPress(cControl, e.KeyChar, False)
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
