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
            For Each c As Control In New Control() {labTitle, labDescription, cmdHelp, cmdBack, cmdNext, cmdFinish, cmdCancel}
                c.Width = If(TypeOf c Is Button, 72, c.Width)
                Controls.Add(c)
            Next
            AddHandler cmdHelp.Click, Sub() RaiseEvent HelpClick()
            AddHandler cmdCancel.Click, Sub() RaiseEvent CancelClick()
            AddHandler cmdFinish.Click, Sub() RaiseEvent FinishClick()
            AddHandler cmdBack.Click, Sub() ShowPage(Pages.IndexOf(m_current) - 1)
            AddHandler cmdNext.Click, Sub()
                                          ShowPage(Pages.IndexOf(m_current) + 1)
                                          RaiseEvent OnMoveNext(m_current)
                                      End Sub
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

        Private Sub ShowPage(ByVal index As Integer)
            If index < 0 OrElse index >= Pages.Count Then Return
            m_current = Pages(index)
            For Each p In Pages
                p.Visible = p Is m_current
            Next
            labDescription.Text = m_current.HelpText
            RefreshButtons()
        End Sub

        Friend Sub PageChanged(ByVal page As WizardPage, ByVal helpChanged As Boolean)
            If page IsNot m_current Then Return
            If helpChanged Then labDescription.Text = page.HelpText
            RefreshButtons()
        End Sub

        Private Sub RefreshButtons()
            Dim i = Pages.IndexOf(m_current)
            cmdBack.Enabled = m_current.BackEnabled AndAlso i > 0
            cmdNext.Enabled = m_current.NextEnabled AndAlso i < Pages.Count - 1
            cmdFinish.Enabled = m_current.FinishEnabled
        End Sub

        Public Class PageCollection
            Inherits Collection(Of WizardPage)
            Private ReadOnly m_owner As Wizard

            Friend Sub New(ByVal owner As Wizard)
                m_owner = owner
            End Sub

            Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As WizardPage)
                MyBase.InsertItem(index, item)
                item.Owner = m_owner
                If m_owner.m_current Is Nothing Then m_owner.ShowPage(0) Else item.Visible = False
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
                Owner?.PageChanged(Me, True)
            End Set
        End Property

        Public Property BackEnabled As Boolean
            Get
                Return m_back
            End Get
            Set(value As Boolean)
                m_back = value
                Owner?.PageChanged(Me, False)
            End Set
        End Property

        Public Property NextEnabled As Boolean
            Get
                Return m_next
            End Get
            Set(value As Boolean)
                m_next = value
                Owner?.PageChanged(Me, False)
            End Set
        End Property

        Public Property FinishEnabled As Boolean
            Get
                Return m_finish
            End Get
            Set(value As Boolean)
                m_finish = value
                Owner?.PageChanged(Me, False)
            End Set
        End Property
    End Class

End Namespace
