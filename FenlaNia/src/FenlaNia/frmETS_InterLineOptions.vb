' A dialog for editing one profile's line and label symbology and the surface the profile is
' measured against. initInterLineProperties must run first: it keeps the symbology in workProfile,
' fills the drop-down lists, copies the symbology into the controls, and lists the surface layers
' from the owning profile form's cControl. The color and font handlers only change the controls.
' Nothing reaches workProfile until Apply runs applyColorEnd, which copies the controls back,
' recomputes the profile points if the surface changed, and asks the profile form to redraw.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Display
Imports System.Type
Imports System.Math
Imports System.Exception


Imports ESRI.ArcGIS.ArcMapUI
Imports RasterTools


Namespace FenlaNia
Public Class frmETS_InterLineOptions
    ''' <summary>
    ''' The symbology being edited. It is set by initInterLineProperties, and applyColorEnd writes
    ''' every control value back into it.
    ''' </summary>
    Public workProfile As ZalsaZo.profileSymbology
    Dim profileForm As frmETS_Profile

    ''' <summary>
    ''' Keeps the main form so the dialog can read its cControl collections and call
    ''' updateProfileSymbol on it.
    ''' </summary>
    Public Sub New(ByRef mainForm As frmETS_Profile)

        ' This call is required by the designer.
        InitializeComponent()
        Me.profileForm = mainForm

    End Sub

    Public Sub initInterLineProperties(ByRef pProfileSym As ZalsaZo.profileSymbology)
        Dim i, j As Integer
        Dim pInterProf As ZalsaZo.pInter
        Dim pLayerDef As ZalsaZo.layerDef

        Try
            workProfile = pProfileSym
            'set up the combo boxes with data
            Call setComboBoxes()

            LayerNameTextBox.Text = pProfileSym.Name
            LineTypeCombo.Text = pProfileSym.line.style.ToString
            ' An entry is selected only when the width text equals one of the "1" to "10" items
            ' that setComboBoxes adds.
            LineThicknessCombo.SelectedItem = pProfileSym.line.width.ToString
            LineColorButton.BackColor = pProfileSym.line.color
            If pProfileSym.layerSymbol = True Then
                LayerOption.Checked = pProfileSym.layerSymbol
                LineColorButton.Visible = False
                LineColorButton.Enabled = False
            Else
                UserOption.Checked = True
                LineColorButton.Visible = True
                LineColorButton.Enabled = True
            End If

            LayerOption.Checked = pProfileSym.layerSymbol
            'points
            LabelFontButton.Font = pProfileSym.symbol.labelFont
            LabelFontButton.ForeColor = pProfileSym.symbol.labelColor
            LabelBackCheck.Checked = pProfileSym.symbol.labelBackDisplay
            LabelBackButton.BackColor = pProfileSym.symbol.labelBackground
            LabelLineButton.BackColor = pProfileSym.symbol.labelBorder
            ' labelVisible is numeric, and any nonzero value counts as visible here; applyColorEnd
            ' writes back only 8 or 0.
            LabelsCheck.Checked = (pProfileSym.symbol.labelVisible <> 0)

            'now set the position
            i = pProfileSym.symbol.labelPosition \ 10
            'i represents nothing, after or before
            Select Case i
                ' labelPosition packs two choices: the tens digit picks the location on the line
                ' (0, 10 or 20), and the units digit picks one of nine position options. For
                ' example, 23 gives i = 2, so the text is getLocationOnLine(20), and j = 3, so
                ' Position3Option is checked.
                Case 0
                    LocationOnLineCombo.Text = (Lookup.getLocationOnLine(0))
                Case 1
                    LocationOnLineCombo.Text = (Lookup.getLocationOnLine(10))
                Case 2
                    LocationOnLineCombo.Text = (Lookup.getLocationOnLine(20))
            End Select
            ' A units digit of 0 matches no case, so no position option is changed.
            j = pProfileSym.symbol.labelPosition Mod 10
            Select Case j
                Case 1
                    Position1Option.Checked = True
                Case 2
                    Position2Option.Checked = True
                Case 3
                    Position3Option.Checked = True
                Case 4
                    Position4Option.Checked = True
                Case 5
                    Position5Option.Checked = True
                Case 6
                    Position6Option.Checked = True
                Case 7
                    Position7Option.Checked = True
                Case 8
                    Position8Option.Checked = True
                Case 9
                    Position9Option.Checked = True

            End Select

            ' Only entries whose pType is "surface" are offered as surfaces.
            For Each pLayerDef In profileForm.cControl.colNames
                If pLayerDef.pType = "surface" Then
                    SurfaceCombo.Items.Add(pLayerDef.pName)
                End If
            Next
            ' The interpolated profile is found by the symbology's name, and its current Surface
            ' is shown; applyColorEnd compares against this to detect a change.
            pInterProf = profileForm.cControl.ColProfiles(pProfileSym.Name)
            SurfaceCombo.Text = pInterProf.Surface
        Catch ex As Exception
            ' Errors are only logged, with version text and the method name; any controls after
            ' the failing step keep their previous values.
            LogFile.ET_WriteLogEntry(ET_GetVersionInfo() & ex.Message & ArcGisHelpers.ET_GetVerString, Me.Name & "_initInterLineProperties", False)
        End Try
    End Sub
    Private Sub btnLineColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineColorButton.Click
        ' Allow user to change the line color
        Try
            ' The dialog opens on the current color, and Cancel leaves it unchanged; the button's
            ' BackColor holds the chosen color until Apply.
            ColorDialog.Color = LineColorButton.BackColor
            If ColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                LineColorButton.BackColor = ColorDialog.Color
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnLabelFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelFontButton.Click
        ' Allow user to change the Label font and color
        Try
            ' Label font and label color are both held on LabelFontButton, which applyColorEnd
            ' reads back.
            FontDialog.Font = LabelFontButton.Font
            FontDialog.Color = LabelFontButton.ForeColor
            If FontDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                LabelFontButton.Font = FontDialog.Font
                LabelFontButton.ForeColor = FontDialog.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnLabelBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelBackButton.Click
        ' Allow user to change the Label background color
        Try
            ColorDialog.Color = LabelBackButton.BackColor
            If ColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                LabelBackButton.BackColor = ColorDialog.Color
                ' The font button is painted too, so it previews the label text on its background.
                LabelFontButton.BackColor = ColorDialog.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnLabelLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelLineButton.Click
        ' Allow user to change the Label border line color
        Try
            ColorDialog.Color = LabelLineButton.BackColor
            If ColorDialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                LabelLineButton.BackColor = ColorDialog.Color
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Apply leaves the dialog open, so settings can be applied repeatedly.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        ' apply the line and label settings to the profile
        Try
            Call applyColorEnd()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            ' Closing applies nothing; any changes not yet applied are dropped.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub applyColorEnd()
        Try
            ' The combo text is turned back into a style through the same StyleParser that filled
            ' the list.
            workProfile.line.style = StyleParser.getDashStyle(LineTypeCombo.Text)
            workProfile.line.color = LineColorButton.BackColor
            ' With no thickness selected, the existing width is kept.
            If LineThicknessCombo.SelectedItem IsNot Nothing Then
                workProfile.line.width = CInt(LineThicknessCombo.SelectedItem.ToString)
            End If
            workProfile.layerSymbol = (LayerOption.Checked)
            'points
            workProfile.symbol.labelFont = LabelFontButton.Font
            workProfile.symbol.labelColor = LabelFontButton.ForeColor
            workProfile.symbol.labelBackDisplay = LabelBackCheck.Checked
            workProfile.symbol.labelBackground = LabelBackButton.BackColor
            workProfile.symbol.labelBorder = LabelLineButton.BackColor
            ' The value 8 means visible, and 0 means hidden.
            If LabelsCheck.Checked = True Then
                workProfile.symbol.labelVisible = 8
            Else
                workProfile.symbol.labelVisible = 0
            End If
            '  do the label position
            ' set the vertical setting
            Dim i, j As Integer
            ' If no position option is checked, j stays 0.
            If Position1Option.Checked = True Then
                j = 1
            ElseIf Position2Option.Checked = True Then
                j = 2
            ElseIf Position3Option.Checked = True Then
                j = 3
            ElseIf Position4Option.Checked = True Then
                j = 4
            ElseIf Position5Option.Checked = True Then
                j = 5
            ElseIf Position6Option.Checked = True Then
                j = 6
            ElseIf Position7Option.Checked = True Then
                j = 7
            ElseIf Position8Option.Checked = True Then
                j = 8
            ElseIf Position9Option.Checked = True Then
                j = 9
            End If

            ' set the horizontal setting
            Select Case LocationOnLineCombo.Text
                ' Text that matches none of the three lookup strings leaves i at 0.
                Case Lookup.getLocationOnLine(0)
                    i = 0
                Case Lookup.getLocationOnLine(10)
                    i = 10
                Case Lookup.getLocationOnLine(20)
                    i = 20
            End Select
            ' For example, Position3Option with getLocationOnLine(20) stores 20 + 3 = 23, which
            ' initInterLineProperties decodes back into the same two controls.
            workProfile.symbol.labelPosition = i + j
            Dim pInterProf As ZalsaZo.pInter
            Dim pProfile As ZalsaZo.Profile
            ' The surface profile is recomputed only when the chosen surface differs. In that case
            ' the new surface's profile is looked up by name in the same ColProfiles collection,
            ' and updateProfilePoints rebuilds pInterProf's points against it.
            pInterProf = profileForm.cControl.ColProfiles(workProfile.Name)
            If pInterProf.Surface <> Me.SurfaceCombo.Text Then
                pInterProf.Surface = Me.SurfaceCombo.Text
                pProfile = profileForm.cControl.ColProfiles(pInterProf.Surface)
                ProfileGenerator.updateProfilePoints(pInterProf, pProfile)
            End If
            ' The redraw request comes after every symbology field and any surface change has been
            ' written.
            profileForm.updateProfileSymbol(workProfile.Name, False)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ET_GetVersionInfo() & ex.Message & ArcGisHelpers.ET_GetVerString, Me.Name & "_ApplyColorEnd", False)

        End Try


    End Sub

    ''' <summary>
    ''' This runs from initInterLineProperties before the control values are set, so those values
    ''' can match list entries.
    ''' </summary>
    Private Sub setComboBoxes()
        ' setup the combo boxes for drop down lists
        Try
            Dim i As Integer
            i = LineTypeCombo.Items.Add(StyleParser.getDashStyle(esriSimpleLineStyle.esriSLSDash))
            i = LineTypeCombo.Items.Add(StyleParser.getDashStyle(esriSimpleLineStyle.esriSLSSolid))
            i = LineTypeCombo.Items.Add(StyleParser.getDashStyle(esriSimpleLineStyle.esriSLSDashDot))
            i = LineTypeCombo.Items.Add(StyleParser.getDashStyle(esriSimpleLineStyle.esriSLSDashDotDot))
            i = LineTypeCombo.Items.Add(StyleParser.getDashStyle(esriSimpleLineStyle.esriSLSDot))
            'For the left right on line
            i = LocationOnLineCombo.Items.Add(Lookup.getLocationOnLine(0))
            i = LocationOnLineCombo.Items.Add(Lookup.getLocationOnLine(10))
            i = LocationOnLineCombo.Items.Add(Lookup.getLocationOnLine(20))

            ' Thicknesses 1 to 10 are stored as strings, to match width.ToString in init and the
            ' CInt conversion in apply.
            For i = 1 To 10
                LineThicknessCombo.Items.Add(i.ToString)

            Next


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The color button is hidden while the layer option is checked, the same rule that init
    ''' applies; applyColorEnd still stores the button's color either way.
    ''' </summary>
    Private Sub optLayer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayerOption.CheckedChanged
        Try
            If LayerOption.Checked = True Then
                LineColorButton.Visible = False
                LineColorButton.Enabled = False
            Else
                LineColorButton.Visible = True
                LineColorButton.Enabled = True
            End If
        Catch ex As Exception
        End Try

    End Sub
End Class
End Namespace
