Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Line-of-sight options: initProperties loads the controls from the settings, OK writes them back
''' and recomputes the visibility of the profile window's profile.
''' </summary>
Public Class frmETS_LosOptions

    Private m_profileForm As frmETS_Profile

    Public Sub New(ByRef frmMain As frmETS_Profile)
        InitializeComponent()
        m_profileForm = frmMain
    End Sub

    Public Sub initProperties()
        With AppSettingsModule.Settings
            For i As Integer = 1 To 5
                LineWidthComboBox.Items.Add(i.ToString)
            Next
            LineStyleComboBox.Items.AddRange(New Object() {gcbSolid, gcbDash, gcbDashDot, gcbDot, gcbDashDotDot})
            ObserverTextBox.Text = .VisObserverOffset.ToString
            TargetTextBox.Text = .VisTargetOffset.ToString
            VisibleColorButton.BackColor = .VisColorVisible
            InvisibleColorButton.BackColor = .VisColorInvisible
            LineWidthComboBox.Text = .VisLineWidth.ToString
            LineStyleComboBox.Text = .VisLineStyle
            EarthCurvCheckBox.Checked = .VisEarthCurv
            RefractionCheckBox.Checked = .VisRefraction
            RefractionTextBox.Text = .VisRefractionValue.ToString
            RadioCheckBox.Checked = .VisRadio
            RadioTextBox.Text = .VisRadioValue.ToString
            BreaklinesCheckBox.Checked = .VisDrawBreaklines
            DeletePrevCheckBox.Checked = .VisDeletePrev
            RotationTextBox.Text = .VisRotationAngle.ToString
        End With
    End Sub

    Private Sub ColorButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VisibleColorButton.Click, InvisibleColorButton.Click
        Dim btnColor As Button = CType(sender, Button)
        ColorDialog.Color = btnColor.BackColor
        If ColorDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then btnColor.BackColor = ColorDialog.Color
    End Sub

    ' The rotation angle must be above 0, since a full turn is made of steps of that size.
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        For Each txtValue As TextBox In New TextBox() {ObserverTextBox, TargetTextBox, RefractionTextBox, RadioTextBox, RotationTextBox}
            If Not IsNumeric(txtValue.Text) Then
                MsgBox("Please enter a number.")
                txtValue.Focus()
                Exit Sub
            End If
        Next
        If CDbl(RotationTextBox.Text) <= 0 Then
            MsgBox("The rotation angle must be above 0.")
            Exit Sub
        End If
        With AppSettingsModule.Settings
            .VisObserverOffset = CDbl(ObserverTextBox.Text)
            .VisTargetOffset = CDbl(TargetTextBox.Text)
            .VisColorVisible = VisibleColorButton.BackColor
            .VisColorInvisible = InvisibleColorButton.BackColor
            If LineWidthComboBox.Text <> String.Empty Then .VisLineWidth = CInt(LineWidthComboBox.Text)
            If LineStyleComboBox.Text <> String.Empty Then .VisLineStyle = LineStyleComboBox.Text
            .VisEarthCurv = EarthCurvCheckBox.Checked
            .VisRefraction = RefractionCheckBox.Checked
            .VisRefractionValue = CDbl(RefractionTextBox.Text)
            .VisRadio = RadioCheckBox.Checked
            .VisRadioValue = CDbl(RadioTextBox.Text)
            .VisDrawBreaklines = BreaklinesCheckBox.Checked
            .VisDeletePrev = DeletePrevCheckBox.Checked
            .VisRotationAngle = CDbl(RotationTextBox.Text)
            .Save()
        End With
        If m_profileForm IsNot Nothing AndAlso Not m_profileForm.IsDisposed Then m_profileForm.updateVisibility()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
End Namespace
