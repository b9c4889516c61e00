Imports App

Namespace QuavaTec
''' <summary>
''' The tool panel: the plug-in's wizards and a button that opens the chosen one. The tool control
''' lends ToolPanel to the host's toolbar; the Alternative command shows the form as a dialog.
''' </summary>
Public Class frmAlternative
    ''' <summary>
    ''' The wizards the panel offers, by caption, each with the function that makes it.
    ''' </summary>
    Public Shared ReadOnly Wizards As New Dictionary(Of String, Func(Of Form))

    Shared Sub New()
        Wizards.Add("Skab linje indenfor polygon", Function() New GenerateWizard)
        Wizards.Add(g_oMsg.getMessage("toGoogleWizard46"), Function() New ExportToGoogleWizard)
        Wizards.Add(StringTable.GetString(221113), Function() New ImportFromGoogleWizard)
        Wizards.Add("Clean Roads network dataset", Function() New CleanPseudoWizard)
    End Sub

    Public Sub New()
        InitializeComponent()
        Me.Text = StringTable.GetString(495)
        For Each pCaption As String In Wizards.Keys
            WizardCombo.Items.Add(pCaption)
        Next
        If WizardCombo.Items.Count > 0 Then WizardCombo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Opens the chosen wizard modally. A wizard that found no suitable layer has closed itself in
    ''' its constructor and is disposed, so it is not shown.
    ''' </summary>
    Private Sub OpenButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenButton.Click
        If WizardCombo.SelectedIndex < 0 Then Return
        Try
            Dim pWizard As Form = Wizards(CStr(WizardCombo.SelectedItem))()
            If Not pWizard.IsDisposed Then pWizard.ShowDialog()
            pWizard.Dispose()
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), StringTable.GetString(148), False)
        End Try
    End Sub
End Class
End Namespace
