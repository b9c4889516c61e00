Namespace ETwizard
''' <summary>
''' One page of a Wizard: a panel with the flags of its Back, Next and Finish buttons and its help
''' text. A change to any of them shows at once when the page is the wizard's current page.
''' </summary>
Public Class WizardPage
    Inherits System.Windows.Forms.Panel

    Private m_back As Boolean = True
    Private m_next As Boolean = True
    Private m_finish As Boolean
    Private m_helpText As String = ""

    Public Property BackEnabled() As Boolean
        Get
            Return m_back
        End Get
        Set(ByVal value As Boolean)
            m_back = value
            Changed(False)
        End Set
    End Property

    Public Property NextEnabled() As Boolean
        Get
            Return m_next
        End Get
        Set(ByVal value As Boolean)
            m_next = value
            Changed(False)
        End Set
    End Property

    Public Property FinishEnabled() As Boolean
        Get
            Return m_finish
        End Get
        Set(ByVal value As Boolean)
            m_finish = value
            Changed(False)
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return m_helpText
        End Get
        Set(ByVal value As String)
            m_helpText = value
            Changed(True)
        End Set
    End Property

    Private Sub Changed(ByVal helpChanged As Boolean)
        Dim pWizard As Wizard = TryCast(Parent, Wizard)
        If pWizard IsNot Nothing Then pWizard.RefreshPage(Me, helpChanged)
    End Sub
End Class
End Namespace
