' ETwizard: the wizard control of the tool forms (a header, a description panel, pages and the button row).
Imports System.Collections.ObjectModel

Namespace ETwizard

    Public Class Wizard
        Inherits UserControl

        Public Event HelpClick()
        Public Event CancelClick()
        Public Event FinishClick()
        Public Event OnMoveNext(ByVal page As WizardPage)

        Public ReadOnly labDescription As New Label With {.Location = New Point(292, 50), .Size = New Size(163, 200)}
        Private ReadOnly labTitle As New Label With {.Location = New Point(6, 6), .Size = New Size(448, 38), .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
        Private ReadOnly cmdHelp As New Button With {.Text = "Help", .Location = New Point(6, 258)}
        Private ReadOnly cmdBack As New Button With {.Text = "< Back", .Location = New Point(146, 258)}
        Private ReadOnly cmdNext As New Button With {.Text = "Next >", .Location = New Point(224, 258)}
        Private ReadOnly cmdFinish As New Button With {.Text = "Finish", .Location = New Point(306, 258)}
        Private ReadOnly cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(384, 258)}
        Private m_current As WizardPage

        Public ReadOnly Property Pages As New PageCollection(Me)

        Public Sub New()
            Size = New Size(460, 290)
            For Each pControl As Control In New Control() {labTitle, labDescription, cmdHelp, cmdBack, cmdNext, cmdFinish, cmdCancel}
                If TypeOf pControl Is Button Then
                    pControl.Width = 72
                End If
                Controls.Add(pControl)
            Next
            AddHandler cmdHelp.Click, AddressOf cmdHelp_Click
            AddHandler cmdCancel.Click, AddressOf cmdCancel_Click
            AddHandler cmdFinish.Click, AddressOf cmdFinish_Click
            AddHandler cmdBack.Click, AddressOf cmdBack_Click
            AddHandler cmdNext.Click, AddressOf cmdNext_Click
        End Sub

        Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent HelpClick()
        End Sub

        Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent CancelClick()
        End Sub

        Private Sub cmdFinish_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent FinishClick()
        End Sub

        Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As EventArgs)
            ShowPage(Pages.IndexOf(m_current) - 1)
        End Sub

        Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs)
            ShowPage(Pages.IndexOf(m_current) + 1)
            RaiseEvent OnMoveNext(m_current)
        End Sub

        Public Property HelpTitle As String
            Get
                Return labTitle.Text
            End Get
            Set(value As String)
                labTitle.Text = value
            End Set
        End Property

        Public Property StartItemIndex As Integer
            Get
                Return Pages.IndexOf(m_current)
            End Get
            Set(value As Integer)
                ShowPage(value)
            End Set
        End Property

        Public ReadOnly Property CurrentPage As WizardPage
            Get
                Return m_current
            End Get
        End Property

        Private Sub ShowPage(ByVal iIndex As Integer)
            If iIndex < 0 OrElse iIndex >= Pages.Count Then Return
            m_current = Pages(iIndex)
            For Each pPage As WizardPage In Pages
                pPage.Visible = pPage Is m_current
            Next
            labDescription.Text = m_current.HelpText
            RefreshButtons()
        End Sub

        Friend Sub PageChanged(ByVal pPage As WizardPage, ByVal bHelpChanged As Boolean)
            If pPage IsNot m_current Then Return
            If bHelpChanged Then labDescription.Text = pPage.HelpText
            RefreshButtons()
        End Sub

        Private Sub RefreshButtons()
            Dim iIndex As Integer = Pages.IndexOf(m_current)
            cmdBack.Enabled = m_current.BackEnabled AndAlso iIndex > 0
            cmdNext.Enabled = m_current.NextEnabled AndAlso iIndex < Pages.Count - 1
            cmdFinish.Enabled = m_current.FinishEnabled
        End Sub

        Public Class PageCollection
            Inherits Collection(Of WizardPage)
            Private ReadOnly m_owner As Wizard

            Friend Sub New(ByVal pOwner As Wizard)
                m_owner = pOwner
            End Sub

            Protected Overrides Sub InsertItem(ByVal iIndex As Integer, ByVal pItem As WizardPage)
                MyBase.InsertItem(iIndex, pItem)
                pItem.Owner = m_owner
                If m_owner.m_current Is Nothing Then m_owner.ShowPage(0) Else pItem.Visible = False
            End Sub
        End Class
    End Class

    Public Class WizardPage
        Inherits Panel

        Friend Owner As Wizard
        Private m_help As String = String.Empty
        Private m_back As Boolean = True, m_next As Boolean = True, m_finish As Boolean

        Public Property HelpText As String
            Get
                Return m_help
            End Get
            Set(value As String)
                m_help = value
                If Owner IsNot Nothing Then Owner.PageChanged(Me, True)
            End Set
        End Property

        Public Property BackEnabled As Boolean
            Get
                Return m_back
            End Get
            Set(value As Boolean)
                m_back = value
                If Owner IsNot Nothing Then Owner.PageChanged(Me, False)
            End Set
        End Property

        Public Property NextEnabled As Boolean
            Get
                Return m_next
            End Get
            Set(value As Boolean)
                m_next = value
                If Owner IsNot Nothing Then Owner.PageChanged(Me, False)
            End Set
        End Property

        Public Property FinishEnabled As Boolean
            Get
                Return m_finish
            End Get
            Set(value As Boolean)
                m_finish = value
                If Owner IsNot Nothing Then Owner.PageChanged(Me, False)
            End Set
        End Property
    End Class

End Namespace
