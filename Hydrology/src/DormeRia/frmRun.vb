Imports System.Windows.Forms

Namespace DormeRia
''' <summary>
''' The engine's progress window: a title line, a message line, one bar and a Cancel button that
''' raises cancelPressed. Empty texts passed to updateProgress leave the shown text as it is.
''' </summary>
Public Class frmRun
    Inherits Form

    Private lblTitle As New Label With {.Dock = DockStyle.Top, .Height = 22}
    Private lblMessage As New Label With {.Dock = DockStyle.Top, .Height = 22}
    Private pbBar As New ProgressBar With {.Dock = DockStyle.Top}
    Private WithEvents btnCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom}
    Public cancelPressed As Boolean = False

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.Manual
        ClientSize = New System.Drawing.Size(360, 100)
        Controls.AddRange(New Control() {btnCancel, pbBar, lblMessage, lblTitle})
    End Sub

    Public Property titleText() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Public Property progressMessage() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal value As String)
            lblMessage.Text = value
        End Set
    End Property

    Public Sub initBar(ByVal sMessage As String, ByVal iMin As Integer, ByVal iMax As Integer, ByVal iStep As Integer)
        lblMessage.Text = sMessage
        pbBar.Minimum = Math.Max(0, iMin)
        pbBar.Maximum = Math.Max(pbBar.Minimum, iMax)
        pbBar.Step = Math.Max(1, iStep)
        pbBar.Value = pbBar.Minimum
    End Sub

    Public Sub initStep(ByVal sTitle As String, ByVal sMessage As String, ByVal iMin As Integer, ByVal iMax As Integer, ByVal iStep As Integer)
        lblTitle.Text = sTitle
        initBar(sMessage, iMin, iMax, iStep)
    End Sub

    Public Sub initOne(ByVal sTitle As String, ByVal sMessage As String, ByVal iMin As Integer, ByVal iMax As Integer, ByVal iStep As Integer, ByVal iValue As Integer)
        initStep(sTitle, sMessage, iMin, iMax, iStep)
        updateProgress("", "", iValue)
    End Sub

    Public Sub updateProgress(ByVal sTitle As String, ByVal sMessage As String, ByVal iValue As Integer)
        If sTitle <> "" Then lblTitle.Text = sTitle
        If sMessage <> "" Then lblMessage.Text = sMessage
        pbBar.Value = Math.Min(pbBar.Maximum, Math.Max(pbBar.Minimum, iValue))
        If Visible Then Refresh()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        cancelPressed = True
    End Sub
End Class
End Namespace
