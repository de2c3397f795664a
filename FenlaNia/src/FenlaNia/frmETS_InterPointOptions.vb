' A Windows Forms dialog for editing the point and label symbology of one inter profile and for
' choosing which surface profile it follows. The caller builds it with the owning profile form and
' then calls initInterPointProperties, which fills the combo boxes and copies the symbology values
' into the controls. The color and font buttons keep the picked values in their own colors and
' font until Apply copies every control back onto the same symbology object, rebinds the surface
' if it changed, and asks the profile form to redraw. Errors during initialization and apply are
' written to the log rather than raised.
Imports RasterTools

Namespace FenlaNia
Public Class frmETS_InterPointOptions
    ''' <summary>
    ''' The symbology being edited, set by initInterPointProperties; applyProperties writes into it
    ''' and uses its Name as the key into ColProfiles, so Apply before init fails and is only
    ''' logged.
    ''' </summary>
    Public workProfile As ZalsaZo.profileSymbology
    ''' <summary>
    ''' Owning profile form, used to reach the cControl collections and to trigger the symbol redraw
    ''' after Apply.
    ''' </summary>
    Private frmProf As frmETS_Profile

    Public Sub New(ByRef mainForm As frmETS_Profile)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        frmProf = mainForm
    End Sub

    ''' <summary>
    ''' Must run after construction and before Apply; each call appends the combo box items again,
    ''' so calling it twice lists every type, size and surface twice.
    ''' </summary>
    Public Sub initInterPointProperties(ByRef pProfileSym As ZalsaZo.profileSymbology)

        Try
            workProfile = pProfileSym

            ' The lists are filled first so that setting Text below can match an existing item.
            Call initComboBoxes()
            LayerNameTextBox.Text = pProfileSym.Name
            PointTypeComboBox.Text = pProfileSym.symbol.Type.ToString
            PointSizeComboBox.Text = pProfileSym.symbol.Size.ToString
            PointLineButton.BackColor = pProfileSym.symbol.Border.color
            PointFillButton.BackColor = pProfileSym.symbol.Fill.pColor

            LayerOptionRadio.Checked = pProfileSym.layerSymbol

            LabelFontButton.Font = pProfileSym.symbol.labelFont
            LabelFontButton.ForeColor = pProfileSym.symbol.labelColor
            LabelBackCheckBox.Checked = pProfileSym.symbol.labelBackDisplay
            LabelBackButton.BackColor = pProfileSym.symbol.labelBackground
            LabelLineButton.BackColor = pProfileSym.symbol.labelBorder
            ' labelVisible is numeric, so any nonzero value checks the box; Apply writes back 8 or
            ' 0, turning a stored 1 into 8.
            LabelsCheckBox.Checked = CBool(pProfileSym.symbol.labelVisible)
            ' Positions 1 to 9 each map to one radio button; any other value leaves the radios as
            ' the designer set them.
            Select Case pProfileSym.symbol.labelPosition
                Case 1 : Position1Radio.Checked = True
                Case 2 : Position2Radio.Checked = True
                Case 3 : Position3Radio.Checked = True
                Case 4 : Position4Radio.Checked = True
                Case 5 : Position5Radio.Checked = True
                Case 6 : Position6Radio.Checked = True
                Case 7 : Position7Radio.Checked = True
                Case 8 : Position8Radio.Checked = True
                Case 9 : Position9Radio.Checked = True
            End Select

            ' The surface choices are the names of every layer whose type is InterProfile.
            For Each profile As ZalsaZo.layerDef In frmProf.cControl.colNames
                If profile.pType = ZalsaZo.profileType.InterProfile Then
                    Me.SurfaceComboBox.Items.Add(profile.pName)
                End If
            Next


            Dim interProfile As ZalsaZo.pInter
            ' The inter profile is found by the symbology name; if that key holds no pInter the
            ' cast throws and is logged, after every other control has already been filled.
            interProfile = CType(frmProf.cControl.ColProfiles.Item(pProfileSym.Name), ZalsaZo.pInter)
            Me.SurfaceComboBox.Text = interProfile.Surface

        Catch ex As Exception
            Dim pMsg, pTitle As String
            pMsg = "Error Initializing Point Properties: " & ex.Message & ArcGisHelpers.ET_GetVerString()
            pTitle = Me.Name & " (initInterPointProperties)"
            ' Write Log Entry
            LogFile.ET_WriteLogEntry(pMsg, pTitle, False)
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' Each picker seeds the shared ColorDialog with the button's current color and accepts any
    ''' result other than Cancel; the choice lives only on the button until Apply.
    ''' </summary>
    Private Sub PointFillButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PointFillButton.Click

        Try
            ColorDialog.Color = Me.PointFillButton.BackColor
            If ColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                Me.PointFillButton.BackColor = ColorDialog.Color
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub PointLineButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PointLineButton.Click

        Try
            ColorDialog.Color = Me.PointLineButton.BackColor
            If ColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                Me.PointLineButton.BackColor = ColorDialog.Color
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The font and its color are both kept on LabelFontButton, which applyProperties reads as the
    ''' label font and label color.
    ''' </summary>
    Private Sub LabelFontButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelFontButton.Click

        Try
            Me.FontDialog.Font = LabelFontButton.Font
            Me.FontDialog.Color = LabelFontButton.ForeColor
            If FontDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                LabelFontButton.Font = FontDialog.Font
                LabelFontButton.ForeColor = FontDialog.Color
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The background is also painted onto the font button so it previews the label text on its
    ''' background.
    ''' </summary>
    Private Sub LabelBackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelBackButton.Click

        Try
            Me.ColorDialog.Color = LabelBackButton.BackColor
            If Me.ColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                LabelBackButton.BackColor = Me.ColorDialog.Color
                LabelFontButton.BackColor = Me.ColorDialog.Color
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LabelLineButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelLineButton.Click

        Try
            Me.ColorDialog.Color = Me.LabelLineButton.BackColor
            If Me.ColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                LabelLineButton.BackColor = Me.ColorDialog.Color
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Apply leaves the dialog open, so several edits can be applied in turn.
    ''' </summary>
    Private Sub ApplyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click

        Try
            Call applyProperties()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click

        Try
            ' The result is Cancel even after Apply, although applied changes have already been
            ' written to the symbology.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub applyProperties()

        Try

            workProfile.symbol.Type = StyleParser.getSymbolType(PointTypeComboBox.Text)
            ' Size is read from SelectedItem rather than Text; with nothing selected this throws,
            ' the rest of apply is skipped and the error is logged.
            workProfile.symbol.Size = CType(PointSizeComboBox.SelectedItem.ToString, Integer)
            workProfile.symbol.Fill.pColor = PointFillButton.BackColor
            workProfile.symbol.Border.color = PointLineButton.BackColor

            workProfile.layerSymbol = LayerOptionRadio.Checked

            workProfile.symbol.labelFont = LabelFontButton.Font
            workProfile.symbol.labelColor = LabelFontButton.ForeColor
            workProfile.symbol.labelBackDisplay = LabelBackCheckBox.Checked
            workProfile.symbol.labelBackground = LabelBackButton.BackColor
            workProfile.symbol.labelBorder = LabelLineButton.BackColor
            ' Visibility is stored as the number 8 when labels are shown and 0 when hidden.
            If LabelsCheckBox.Checked Then
                workProfile.symbol.labelVisible = 8
            Else
                workProfile.symbol.labelVisible = 0
            End If

            ' The first checked radio wins; if none is checked the stored position is left
            ' unchanged.
            If Position1Radio.Checked Then
                workProfile.symbol.labelPosition = 1
            ElseIf Position2Radio.Checked Then
                workProfile.symbol.labelPosition = 2
            ElseIf Position3Radio.Checked Then
                workProfile.symbol.labelPosition = 3
            ElseIf Position4Radio.Checked Then
                workProfile.symbol.labelPosition = 4
            ElseIf Position5Radio.Checked Then
                workProfile.symbol.labelPosition = 5
            ElseIf Position6Radio.Checked Then
                workProfile.symbol.labelPosition = 6
            ElseIf Position7Radio.Checked Then
                workProfile.symbol.labelPosition = 7
            ElseIf Position8Radio.Checked Then
                workProfile.symbol.labelPosition = 8
            ElseIf Position9Radio.Checked Then
                workProfile.symbol.labelPosition = 9
            End If

            ' Updating Surface
            Dim interP As ZalsaZo.pInter
            interP = CType(frmProf.cControl.ColProfiles.Item(workProfile.Name), ZalsaZo.pInter)
            ' The surface is rebound only when the chosen name differs from the stored one, so an
            ' unchanged dialog skips the recalculation.
            If interP.Surface <> SurfaceComboBox.Text Then
                ' Only update if surface was changed
                interP.Surface = SurfaceComboBox.Text
                Dim surfaceP As ZalsaZo.Profile
                ' The new surface name must be a key in ColProfiles; Update_Inter_Symbol then
                ' adjusts the inter profile to that surface.
                surfaceP = CType(frmProf.cControl.ColProfiles.Item(interP.Surface), ZalsaZo.Profile)
                ' Update profile properties for new surface
                ProfileGenerator.Update_Inter_Symbol(interP, surfaceP)
            End If

            ' Update Profile Symbology
            frmProf.updateProfileSymbol(workProfile.Name, False)

        Catch ex As Exception
            ' Error Performing Apply
            Dim pMsg, pTitle As String
            ' The message has no space after the colon, unlike the other log messages in this
            ' form.
            pMsg = "Error Performing Apply:" & ex.Message & ArcGisHelpers.ET_GetVerString()
            pTitle = Me.Name & " (applyProperties)"
            LogFile.ET_WriteLogEntry(pMsg, pTitle, False)
        End Try

    End Sub
    ''' <summary>
    ''' The seven point style names and sizes 1 to 10 are added as strings, so a stored size of 4
    ''' matches the item "4"; a size outside 1 to 10 has no matching item.
    ''' </summary>
    Private Sub initComboBoxes()

        Try

            PointTypeComboBox.Items.Add(STYLE_POINT_COVERFRONT)
            PointTypeComboBox.Items.Add(STYLE_POINT_SQUARE)
            PointTypeComboBox.Items.Add(STYLE_POINT_LEFTUP)
            PointTypeComboBox.Items.Add(STYLE_POINT_CROSS)
            PointTypeComboBox.Items.Add(STYLE_POINT_CROSSCIRCLE)
            PointTypeComboBox.Items.Add(STYLE_POINT_DIAMOND)
            PointTypeComboBox.Items.Add(STYLE_POINT_ARROWUP)

            Dim i As Integer
            For i = 1 To 10
                PointSizeComboBox.Items.Add(i.ToString)
            Next

        Catch ex As Exception
            Dim pMsg, pTitle As String
            pMsg = "Error Initializing Overview Dialog Boxes: " & ex.Message & ArcGisHelpers.ET_GetVerString()
            pTitle = Me.Name & " (initComboBoxes)"
            ' Write Log Entry
            LogFile.ET_WriteLogEntry(pMsg, pTitle, False)
            Exit Sub
        End Try

    End Sub

End Class
End Namespace
