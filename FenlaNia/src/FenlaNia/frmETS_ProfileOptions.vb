' Loads one profile symbology into a settings form for its line, fill, data points, labels,
' verticals and label position, lets the user edit it, and writes the result back into workProfile
' when Apply is pressed. The caller passes the main profile form to the constructor and must then
' call initProfileProperties before the form is used, because that call sets workProfile and fills
' every list. Color and font dialogs only repaint the buttons, which serve as the edit buffer.
' Apply copies all controls into workProfile through profilesetProperties and asks the main
' profile form to redraw. Close only dismisses the form, so changes made since the last Apply are
' not written.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Holds two pieces of shared state: workProfile is read by initProfileProperties and written by
''' profilesetProperties, and lProfileForm receives the redraw request after each Apply.
''' </summary>
Public Class frmETS_ProfileOptions
    'This variable will pass the profile symbol set to the main component
    Public workProfile As ZalsaZo.profileSymbology

    'This is the main profile form, passed here to update in the general map.
    Private lProfileForm As frmETS_Profile

    'Constructor to generate the component.
    Public Sub New(ByRef mainForm As frmETS_Profile)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lProfileForm = mainForm
    End Sub

    'Function to initialize the profile symbol in the component.
    Public Sub initProfileProperties(ByRef pProfileSym As ZalsaZo.profileSymbology)
        ' Any exception while loading is logged with the init method tag, and the controls set
        ' before the failure keep their new values.
        Try
            ' The symbology is stored first so that a later Apply writes into workProfile even if
            ' loading fails further down.
            workProfile = pProfileSym
            ' The lists must be filled before the SelectedItem assignments below, since
            ' SelectedItem can only pick an existing item. Each call appends every list again, so
            ' a second call on the same form would show each entry twice.
            initListBoxes()

            ' The name set here is not read back by Apply; the redraw request uses
            ' workProfile.Name instead.
            LayerNameBox.Text = pProfileSym.Name
            'General Line Information
            LineTypeCombo.Text = pProfileSym.line.style.ToString
            ' Each color button's BackColor holds its current color until Apply copies it into the
            ' symbology.
            LineColorButton.BackColor = pProfileSym.line.color
            ' A width outside 1 to 10 selects nothing here, and Apply then keeps the stored width.
            LineThicknessCombo.SelectedItem = pProfileSym.line.width.ToString
            'Fill Information
            FillTypeCombo.Text = pProfileSym.fill.pType.ToString
            FillColorButton.BackColor = pProfileSym.fill.pColor
            FillColor2Button.BackColor = pProfileSym.fill.pColor2
            TransparencyCombo.Text = pProfileSym.fill.pTransparency.ToString
            HatchCombo.Text = pProfileSym.fill.pHatch.ToString
            GradientCombo.Text = pProfileSym.fill.pGradientMode.ToString
            'Datapoint information
            DataVisibleCheck.Checked = pProfileSym.symbol.visible
            ' Visibility is stored as bit flags: 4 for the maximum, 2 for the minimum and 1 for
            ' the vertices. For example, pointVisible 5 gives 5 And 4 = 4 (checked), 5 And 2 = 0
            ' (unchecked) and 5 And 1 = 1 (checked).
            AtMaxCheck.Checked = ((pProfileSym.symbol.pointVisible And 4) = 4)
            AtMinCheck.Checked = ((pProfileSym.symbol.pointVisible And 2) = 2)
            VerticesCheck.Checked = ((pProfileSym.symbol.pointVisible And 1) = 1)
            'Datapoints symbols
            PointTypeCombo.Text = pProfileSym.symbol.Type.ToString
            ' Setting Text to a value that matches one of the items "1" to "10" also selects that
            ' item, and Apply later reads SelectedItem.
            PointSizeCombo.Text = pProfileSym.symbol.Size.ToString
            PointFillButton.BackColor = pProfileSym.symbol.Fill.pColor
            PointLineButton.BackColor = pProfileSym.symbol.Border.color
            'DataPoints Labels
            LabelMaxCheck.Checked = ((pProfileSym.symbol.labelVisible And 4) = 4)
            ' Label visibility uses the same bit layout as point visibility: 4 maximum, 2 minimum,
            ' 1 vertex.
            LabelMinCheck.Checked = ((pProfileSym.symbol.labelVisible And 2) = 2)
            LabelVertexCheck.Checked = ((pProfileSym.symbol.labelVisible And 1) = 1)
            ' The font button previews the label font and color, and Apply reads both back from
            ' it.
            LabelFontButton.Font = pProfileSym.symbol.labelFont
            LabelFontButton.ForeColor = pProfileSym.symbol.labelColor
            ' Only precisions 0 to 5 exist in the list. Any other stored value leaves no
            ' selection, and Apply then fails when it converts SelectedItem.
            PrecisionCombo.SelectedItem = pProfileSym.symbol.labelPrecision.ToString
            LabelBackCheck.Checked = pProfileSym.symbol.labelBackDisplay
            LabelBackButton.BackColor = pProfileSym.symbol.labelBackground
            LabelLineButton.BackColor = pProfileSym.symbol.labelBorder
            'Verticals settings
            VerticalMaxCheck.Checked = ((pProfileSym.symbol.verticalVisible And 4) = 4)
            ' Vertical visibility follows the same 4, 2, 1 bit layout.
            VerticalMinCheck.Checked = ((pProfileSym.symbol.verticalVisible And 2) = 2)
            VerticalVertexCheck.Checked = ((pProfileSym.symbol.verticalVisible And 1) = 1)
            VerticalStyleCombo.SelectedItem = pProfileSym.symbol.Vertical.style.ToString
            ' A width outside 1 to 10 selects nothing, and Apply then keeps the stored vertical
            ' width.
            VerticalWidthCombo.SelectedItem = pProfileSym.symbol.Vertical.width.ToString
            VerticalColorButton.BackColor = pProfileSym.symbol.Vertical.color
            'Position
            Select Case pProfileSym.symbol.labelPosition
                ' Positions 1 to 9 each map to one radio button. Any other value checks none here,
                ' and Apply then keeps the stored position unless the user picks one.
                Case 1
                    Position1Radio.Checked = True
                    Exit Select
                Case 2
                    Position2Radio.Checked = True
                    Exit Select
                Case 3
                    Position3Radio.Checked = True
                    Exit Select
                Case 4
                    Position4Radio.Checked = True
                    Exit Select
                Case 5
                    Position5Radio.Checked = True
                    Exit Select
                Case 6
                    Position6Radio.Checked = True
                    Exit Select
                Case 7
                    Position7Radio.Checked = True
                    Exit Select
                Case 8
                    Position8Radio.Checked = True
                    Exit Select
                Case 9
                    Position9Radio.Checked = True
                    Exit Select
            End Select

        Catch ex As Exception
            ' Builds the log text from the general error text, the exception message and the
            ' version string, then logs it under the form name plus the init method tag.
            Dim msg As String = ETS_ErrorMsgs.ETS_GeneralError & ex.Message + ArcGisHelpers.ET_GetVerString()
            LogFile.ET_WriteLogEntry(msg, Me.Name & ETS_ErrorMsgs.ETS_OptFormMethod.init, False)
        End Try

    End Sub

    'Actions
    Private Sub btnLineColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineColorButton.Click
        Try
            ' Opens the picker on the current button color. The chosen color is kept only on the
            ' button until Apply writes it to the line.
            ColorPicker.Color = Me.LineColorButton.BackColor
            'If view is canceled, then move on
            If ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            'Otherwise change the color in the line symbol.
            Me.LineColorButton.BackColor = ColorPicker.Color
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnFillColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FillColorButton.Click
        Try
            ' Same pattern as the line color: the button holds the chosen fill color until Apply.
            ColorPicker.Color = Me.FillColorButton.BackColor
            'If view is canceled, then move on
            If ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            'Otherwise change the color in the fill symbol.
            Me.FillColorButton.BackColor = ColorPicker.Color
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnFillColor2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FillColor2Button.Click
        Try
            ' Uses the inverted test, but the effect matches the other color buttons: the button
            ' keeps its color on Cancel.
            ColorPicker.Color = Me.FillColor2Button.BackColor
            'If view is canceled, then move on
            If ColorPicker.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                'Otherwise change the color in the fill symbol.
                Me.FillColor2Button.BackColor = ColorPicker.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    'Point Fill information
    Private Sub cmbFillType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FillTypeCombo.SelectedIndexChanged
        ' Shows only the fill controls that the chosen fill type uses. The handler can also run
        ' during initProfileProperties when setting FillTypeCombo.Text selects a list item.
        Try
            ' The cases compare against the same values added to FillTypeCombo in initListBoxes.
            ' Any other text matches no case and leaves visibility unchanged.
            Select Case FillTypeCombo.Text
                Case MyApp.ETS_FillSymbol.none
                    ' No fill: every color, transparency, hatch and gradient control is hidden.
                    FillColorLabel.Visible = False
                    FillColorButton.Visible = False
                    FillColor2Label.Visible = False
                    FillColor2Button.Visible = False
                    TransparencyLabel.Visible = False
                    TransparencyCombo.Visible = False
                    HatchLabel.Visible = False
                    HatchCombo.Visible = False
                    GradientLabel.Visible = False
                    GradientCombo.Visible = False
                    Exit Select
                Case MyApp.ETS_FillSymbol.solid
                    ' Solid fill shows a single color and the transparency.
                    FillColorLabel.Visible = True
                    FillColorLabel.Text = "Color"
                    FillColorButton.Visible = True
                    FillColor2Label.Visible = False
                    FillColor2Button.Visible = False
                    TransparencyLabel.Visible = True
                    TransparencyCombo.Visible = True
                    HatchLabel.Visible = False
                    HatchCombo.Visible = False
                    GradientLabel.Visible = False
                    GradientCombo.Visible = False
                    Exit Select
                Case MyApp.ETS_FillSymbol.gradient
                    FillColorLabel.Visible = True
                    FillColorLabel.Text = "Color"
                    ' Gradient shows both colors plus the gradient direction list.
                    FillColor2Label.Text = "Point Color"
                    FillColorButton.Visible = True
                    FillColor2Label.Visible = True
                    FillColor2Button.Visible = True
                    TransparencyLabel.Visible = True
                    TransparencyCombo.Visible = True
                    HatchLabel.Visible = False
                    HatchCombo.Visible = False
                    GradientLabel.Visible = True
                    GradientCombo.Visible = True
                    Exit Select
                Case MyApp.ETS_FillSymbol.hatched
                    FillColorLabel.Visible = True
                    ' Hatched shows both colors and the hatch list, and relabels the first color
                    ' with the line color caption.
                    FillColorLabel.Text = MyApp.ETS_Lang.propertyLabel_lineColor
                    FillColor2Label.Text = "Precision"
                    FillColorButton.Visible = True
                    FillColor2Label.Visible = True
                    FillColor2Button.Visible = True
                    TransparencyLabel.Visible = True
                    TransparencyCombo.Visible = True
                    HatchLabel.Visible = True
                    HatchCombo.Visible = True
                    GradientLabel.Visible = False
                    GradientCombo.Visible = False
                    Exit Select
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnPointFill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PointFillButton.Click
        Try
            ' Same picker pattern, for the data point fill color.
            ColorPicker.Color = Me.PointFillButton.BackColor
            'If view is canceled, then move on
            If ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            'Otherwise change the color in the point symbol.
            Me.PointFillButton.BackColor = ColorPicker.Color
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnPointLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PointLineButton.Click
        Try
            ' Same picker pattern, for the data point border color.
            ColorPicker.Color = Me.PointLineButton.BackColor
            'If view is canceled, then move on
            If ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            'Otherwise change the color in the point symbol.
            Me.PointLineButton.BackColor = ColorPicker.Color
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnLabelFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelFontButton.Click
        Try
            'Make the dialog box reflect current setting.
            LabelFontDialog.Font = Me.LabelFontButton.Font
            ' The dialog starts from the font and color currently previewed on the button.
            LabelFontDialog.Color = Me.LabelFontButton.ForeColor
            'If view is canceled, then move on
            If LabelFontDialog.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            'Otherwise change the font to the label
            Me.LabelFontButton.Font = LabelFontDialog.Font
            ' The button's ForeColor carries the label text color that Apply stores as labelColor.
            Me.LabelFontButton.ForeColor = LabelFontDialog.Color
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnLabelBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelBackButton.Click
        Try
            ColorPicker.Color = Me.LabelBackButton.BackColor
            'If view is canceled, then move on
            If ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            'Otherwise change the background color of the label.
            Me.LabelBackButton.BackColor = ColorPicker.Color
            ' The font button also takes the background color, so its preview shows the label text
            ' on its background. Apply reads only LabelBackButton for the stored value.
            Me.LabelFontButton.BackColor = ColorPicker.Color
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnLabelLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelLineButton.Click
        Try
            ' Same picker pattern, for the label border color.
            ColorPicker.Color = Me.LabelLineButton.BackColor
            'If view is canceled, then move on
            If ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            'Otherwise change the border color of the label.
            Me.LabelLineButton.BackColor = ColorPicker.Color
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnVertColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerticalColorButton.Click
        Try
            ' Same picker pattern as the second fill color, for the vertical line color.
            ColorPicker.Color = Me.VerticalColorButton.BackColor
            'If view is canceled, then move on
            If ColorPicker.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                'Otherwise change the color of the verticals.
                Me.VerticalColorButton.BackColor = ColorPicker.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        Try
            ' Applying leaves the form open, so the user can apply several times.
            profilesetProperties()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            'Close window.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub profilesetProperties()
        Try
            'Overwrites the properties currently set by the settings done in the form.
            'general line
            workProfile.line.style = StyleParser.getDashStyle(Me.LineTypeCombo.Text)
            workProfile.line.color = Me.LineColorButton.BackColor
            ' SelectedItem is Nothing when initProfileProperties found no matching width; the
            ' stored width is then kept.
            If Me.LineThicknessCombo.SelectedItem IsNot Nothing Then
                ' A selected width is always one of the items "1" to "10", so CInt cannot fail
                ' here.
                workProfile.line.width = CInt(Me.LineThicknessCombo.SelectedItem.ToString)
            End If
            'general fill
            workProfile.fill.pType = StyleParser.getFillStyle(Me.FillTypeCombo.Text)
            workProfile.fill.pColor = Me.FillColorButton.BackColor
            workProfile.fill.pColor2 = Me.FillColor2Button.BackColor
            ' The transparency is read from Text, not SelectedItem. Text that is not a number
            ' raises, and the Catch below then skips every later assignment and the redraw.
            workProfile.fill.pTransparency = CInt(Me.TransparencyCombo.Text)
            workProfile.fill.pHatch = StyleParser.getHatchStyle(Me.HatchCombo.Text)
            workProfile.fill.pGradientMode = StyleParser.getGradientStyle(Me.GradientCombo.Text)

            'symbol
            workProfile.symbol.visible = Me.DataVisibleCheck.Checked
            ' In VB, CInt(True) is -1 and CInt(False) is 0, so multiplying by -4, -2 and -1
            ' rebuilds the 4, 2, 1 flags. For example, maximum and vertices checked gives 4 + 0 +
            ' 1 = 5.
            workProfile.symbol.pointVisible = (CInt(Me.AtMaxCheck.Checked) * -4) + (CInt(Me.AtMinCheck.Checked) * -2) + (CInt(Me.VerticesCheck.Checked) * -1)
            workProfile.symbol.Type = StyleParser.getSymbolType(Me.PointTypeCombo.Text)
            ' With no selected size, SelectedItem is Nothing and this line raises, which skips the
            ' rest of the method.
            workProfile.symbol.Size = CInt(Me.PointSizeCombo.SelectedItem.ToString)
            workProfile.symbol.Fill.pColor = PointFillButton.BackColor
            workProfile.symbol.Border.color = PointLineButton.BackColor

            'labels
            workProfile.symbol.labelVisible = (CInt(Me.LabelMaxCheck.Checked) * -4) + (CInt(Me.LabelMinCheck.Checked) * -2) + (CInt(Me.LabelVertexCheck.Checked) * -1)
            workProfile.symbol.labelFont = Me.LabelFontButton.Font
            workProfile.symbol.labelColor = Me.LabelFontButton.ForeColor
            ' Same rule as the size: an unmatched precision from loading leaves SelectedItem
            ' Nothing, and the conversion raises here.
            workProfile.symbol.labelPrecision = CInt(Me.PrecisionCombo.SelectedItem.ToString)
            workProfile.symbol.labelBackDisplay = Me.LabelBackCheck.Checked
            workProfile.symbol.labelBackground = Me.LabelBackButton.BackColor
            workProfile.symbol.labelBorder = Me.LabelLineButton.BackColor

            'verticals
            workProfile.symbol.verticalVisible = (CInt(Me.VerticalMaxCheck.Checked) * -4) + (CInt(Me.VerticalMinCheck.Checked) * -2) + (CInt(Me.VerticalVertexCheck.Checked) * -1)
            workProfile.symbol.Vertical.style = StyleParser.getDashStyle(Me.VerticalStyleCombo.Text)
            ' The guard keeps the stored vertical width when nothing was selected at load time.
            If Me.VerticalWidthCombo.SelectedItem IsNot Nothing Then
                workProfile.symbol.Vertical.width = CInt(Me.VerticalWidthCombo.SelectedItem.ToString)
            End If
            workProfile.symbol.Vertical.color = Me.VerticalColorButton.BackColor

            'position
            If Me.Position1Radio.Checked = True Then
                workProfile.symbol.labelPosition = 1
            ElseIf Me.Position2Radio.Checked Then
                workProfile.symbol.labelPosition = 2
            ElseIf Me.Position3Radio.Checked Then
                workProfile.symbol.labelPosition = 3
            ElseIf Me.Position4Radio.Checked Then
                workProfile.symbol.labelPosition = 4
            ElseIf Me.Position5Radio.Checked Then
                workProfile.symbol.labelPosition = 5
            ElseIf Me.Position6Radio.Checked Then
                workProfile.symbol.labelPosition = 6
            ElseIf Me.Position7Radio.Checked Then
                workProfile.symbol.labelPosition = 7
            ElseIf Me.Position8Radio.Checked Then
                workProfile.symbol.labelPosition = 8
            ElseIf Me.Position9Radio.Checked Then
                workProfile.symbol.labelPosition = 9
            End If

            ' The redraw request runs last, so it only sees a fully updated workProfile. An
            ' earlier exception skips it entirely.
            lProfileForm.updateProfileSymbol(workProfile.Name, False)

        Catch ex As Exception
            ' Failures are logged under the profile method tag. Assignments made before the
            ' failure stay in workProfile.
            Dim msg As String = ETS_ErrorMsgs.ETS_GeneralError & ex.Message + ArcGisHelpers.ET_GetVerString()
            LogFile.ET_WriteLogEntry(msg, Me.Name & ETS_ErrorMsgs.ETS_OptFormMethod.profile, False)
        End Try

    End Sub

    'Form Sub-methods
    Private Sub initListBoxes()
        'Populate dashstyle comboboxes
        Try
            ' The same display strings are later parsed by StyleParser.getDashStyle, so list text
            ' and parser must stay in step.
            LineTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Solid)
            LineTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Small_Dash)
            LineTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Dash_Dot)
            LineTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Dash_Dot_Dot)
            LineTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Dotted)
            ' Line widths offered are 1 to 10, which bounds the values Apply can store.
            For index As Integer = 1 To 10
                LineThicknessCombo.Items.Add(index.ToString)
            Next

            'Populate fill and hatch comboboxes
            FillTypeCombo.Items.Add(MyApp.ETS_FillSymbol.none)
            ' The fill items are the same values the fill type handler compares against.
            FillTypeCombo.Items.Add(MyApp.ETS_FillSymbol.solid)
            FillTypeCombo.Items.Add(MyApp.ETS_FillSymbol.gradient)
            FillTypeCombo.Items.Add(MyApp.ETS_FillSymbol.hatched)
            ' Transparency items run from 0 to 100.
            For index As Integer = 0 To 100
                TransparencyCombo.Items.Add(index.ToString)
            Next
            HatchCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_cross)
            HatchCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_diagonalCross)
            HatchCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_backwardDiagonal)
            HatchCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_forwardDiagonal)
            HatchCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_horizontal)
            HatchCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_vertical)
            ' The gradient list reuses four of the hatch direction captions and offers no cross
            ' styles.
            GradientCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_horizontal)
            GradientCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_vertical)
            GradientCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_backwardDiagonal)
            GradientCombo.Items.Add(MyApp.ETS_Lang.propertyFillStyle_forwardDiagonal)

            'Populate Points
            PointTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_HalfCircle)
            PointTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_QuarterCircle)
            PointTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Equilateral)
            PointTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Square)
            PointTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_NorthArrow)
            PointTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Rectangle)
            PointTypeCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Circle)
            ' Point sizes offered are 1 to 10.
            For Index As Integer = 1 To 10
                PointSizeCombo.Items.Add(Index.ToString)
            Next

            ' Label precision items run from 0 to 5.
            For Index As Integer = 0 To 5
                PrecisionCombo.Items.Add(Index.ToString)
            Next

            'Populate the verticals and the point verticals
            VerticalStyleCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Solid)
            VerticalStyleCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Small_Dash)
            VerticalStyleCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Dash_Dot)
            VerticalStyleCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Dash_Dot_Dot)
            VerticalStyleCombo.Items.Add(MyApp.ETS_Lang.PropertyLabel_Dotted)
            For Index As Integer = 1 To 10
                VerticalWidthCombo.Items.Add(Index.ToString)
            Next
        Catch ex As Exception
            Dim msg As String = ETS_ErrorMsgs.ETS_GeneralError & ex.Message + ArcGisHelpers.ET_GetVerString()
            ' On failure the lists may be only partly filled, and the error is logged under the
            ' list initialization tag.
            LogFile.ET_WriteLogEntry(msg, Me.Name & ETS_ErrorMsgs.ETS_OptFormMethod.initList, False)
        End Try
    End Sub
End Class
End Namespace
