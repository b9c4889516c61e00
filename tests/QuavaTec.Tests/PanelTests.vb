Imports App
Imports ETwizard
Imports QuavaTec
Imports ESRI.ArcGIS.SystemUI
Imports System.Windows.Forms

Public Class PanelTests
    <Fact>
    Public Sub ToolControlHandsThePanelToToolbarsOnly()
        Dim cmd As New ETGWCommand
        cmd.OnCreate(New ESRI.ArcGIS.ArcMapUI.MxApplication)
        ' The command reports the shared tool form's panel handle, narrowed to Int32, as its
        ' window.
        Assert.Equal(ApplicationHost.ToolForm.ToolPanel.Handle.ToInt32(), cmd.hWnd)
        ' Toolbars accept the control and menus refuse it.
        Assert.True(cmd.OnDrop(esriCmdBarType.esriCmdBarTypeToolbar))
        Assert.False(cmd.OnDrop(esriCmdBarType.esriCmdBarTypeMenu))
    End Sub

    <Fact>
    Public Sub AlternativeCommandOpensThePanelDialogUnregistered()
        Dim app As New ESRI.ArcGIS.ArcMapUI.MxApplication
        Dim cmd As New ETGWAlternative
        cmd.OnCreate(app)
        Assert.True(cmd.Enabled)
        ' OnCreate stores the application in shared state that other commands read.
        Assert.Same(app, ApplicationHost.ArcApplication)
        Dim shown As Form = Nothing
        ' OnClick shows the dialog modally and blocks, so a WinForms timer ticking inside the
        ' modal message loop records the open modal frmAlternative and closes it, letting OnClick
        ' return instead of hanging the test.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   shown = Application.OpenForms.OfType(Of frmAlternative)().FirstOrDefault(Function(f) f.Modal)
                                   If shown IsNot Nothing Then shown.Close()
                               End Sub
            t.Start()
            cmd.OnClick()
        End Using
        Assert.NotNull(shown)
    End Sub

    <Fact>
    Public Sub WizardMovesPagesThenRaisesItsEvents()
        Dim w As New Wizard
        Dim p1 As New WizardPage With {.HelpText = "one", .NextEnabled = False}
        Dim p2 As New WizardPage With {.HelpText = "two"}
        Dim log As New List(Of String)
        For Each p In {p1, p2}
            w.Controls.Add(p)
            ' Each page is both a child control of the wizard and an entry in Pages.
            w.Pages.Add(p)
        Next
        ' Setting the start index selects the current page before the form is shown.
        w.StartItemIndex = 0
        Assert.Same(p1, w.CurrentPage)
        ' The handler checks, at the moment the event fires, that p2 is already current and that
        ' its HelpText is shown.
        AddHandler w.OnMoveNext, Sub(p) log.Add("next " & (p Is p2 And w.CurrentPage Is p2 And w.labDescription.Text = "two"))
        AddHandler w.OnMoveBack, Sub(p) log.Add("back " & (p Is p1 And Not p2.Visible))
        AddHandler w.FinishClick, Sub() log.Add("finish")
        AddHandler w.CancelClick, Sub() log.Add("cancel")
        AddHandler w.HelpClick, Sub() log.Add("help")
        Using f As New Form
            f.Controls.Add(w)
            f.Show()
            Assert.Equal("one", w.labDescription.Text)
            ' On the first page with NextEnabled False, neither Next nor Back is enabled.
            Assert.False(w.btnNext.Enabled Or w.btnBack.Enabled)
            p1.NextEnabled = True
            w.btnNext.PerformClick()
            ' On the last page Next is off, and Finish stays off until the page sets
            ' FinishEnabled.
            Assert.False(w.btnNext.Enabled Or w.btnFinish.Enabled)
            p2.FinishEnabled = True
            ' Back is clicked last so that Finish, Help and Cancel all fire from p2; the form
            ' stays visible, so none of these buttons closes its host.
            For Each b In {w.btnFinish, w.btnHelp, w.btnCancel, w.btnBack}
                b.PerformClick()
            Next
            Assert.True(f.Visible)
        End Using
        Assert.Equal({"next True", "finish", "help", "cancel", "back True"}, log.ToArray())
    End Sub
End Class
