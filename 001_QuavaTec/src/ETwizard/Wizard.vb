Namespace ETwizard
''' <summary>
''' A wizard: its pages shown one at a time beside a help panel, with Help, Back, Next, Finish and
''' Cancel buttons. Back and Next switch the page, refresh the buttons and the help text, then raise
''' OnMoveBack / OnMoveNext with the page now current. Help, Finish and Cancel only raise their
''' events; the form closes itself. The buttons follow the current page's flags as they change.
''' </summary>
Partial Public Class Wizard
    Public Event HelpClick()
    Public Event CancelClick()
    Public Event FinishClick()
    Public Event OnMoveNext(ByVal page As WizardPage)
    Public Event OnMoveBack(ByVal page As WizardPage)

    Private m_start As Integer
    Private m_index As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>The wizard has a fixed size, so its pages and buttons keep their places when the form scales to its font.</summary>
    Protected Overrides ReadOnly Property ScaleChildren() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>The pages in order. Each is also placed in Controls, at (0, 50).</summary>
    Public ReadOnly Property Pages() As New List(Of WizardPage)

    ''' <summary>The page shown first; it is the current page from the moment it is set.</summary>
    Public Property StartItemIndex() As Integer
        Get
            Return m_start
        End Get
        Set(ByVal value As Integer)
            m_start = value
            m_index = value
        End Set
    End Property

    ''' <summary>The page shown, valid as soon as a page is added.</summary>
    Public ReadOnly Property CurrentPage() As WizardPage
        Get
            If m_index < Pages.Count Then Return Pages(m_index)
            Return Nothing
        End Get
    End Property

    Public Property HelpTitle() As String
        Get
            Return labTitle.Text
        End Get
        Set(ByVal value As String)
            labTitle.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Shows a change of the page's flags (the buttons) or of its help text, if it is the current
    ''' page. Flags leave the description alone, so a message put there stays.
    ''' </summary>
    Friend Sub RefreshPage(ByVal page As WizardPage, ByVal helpChanged As Boolean)
        If page IsNot CurrentPage Then Return
        If helpChanged Then labDescription.Text = page.HelpText
        btnBack.Enabled = m_index > 0 AndAlso page.BackEnabled
        btnNext.Enabled = m_index < Pages.Count - 1 AndAlso page.NextEnabled
        btnFinish.Enabled = page.FinishEnabled
    End Sub

    Private Sub ShowPage()
        For Each pPage As WizardPage In Pages
            pPage.Visible = pPage Is CurrentPage
        Next
        RefreshPage(CurrentPage, True)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ShowPage()
        MyBase.OnLoad(e)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        m_index += 1
        ShowPage()
        RaiseEvent OnMoveNext(CurrentPage)
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click
        m_index -= 1
        ShowPage()
        RaiseEvent OnMoveBack(CurrentPage)
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHelp.Click
        RaiseEvent HelpClick()
    End Sub

    Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFinish.Click
        RaiseEvent FinishClick()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        RaiseEvent CancelClick()
    End Sub
End Class
End Namespace
