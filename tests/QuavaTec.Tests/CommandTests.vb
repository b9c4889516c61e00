Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports App
Imports QuavaTec

''' <summary>
''' Each test creates a command in a fresh MxApplication. It then either works on the modal form the
''' click opens or catches the program the click starts.
''' </summary>
Public Class CommandTests
    ''' <summary>Creates the command in the host's application and clicks it; check runs on the
    ''' modal form it opens, which is then closed.</summary>
    Private Shared Sub Click(ByVal cmd As BaseCommand, ByVal check As Action(Of Form))
        cmd.OnCreate(New ESRI.ArcGIS.ArcMapUI.MxApplication)
        Assert.True(cmd.Enabled)
        Dim failure As Exception = Nothing, seen As Boolean
        ' OnClick shows its form modally and returns only once the form closes. The check
        ' therefore runs from a 50 ms timer whose ticks are served by the modal loop, and the
        ' timer stops at the first open form so the check runs once.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' Ticks that come before the form appears do nothing.
                    If Application.OpenForms.Count = 0 Then Return
                    timer.Stop()
                    seen = True
                    ' The first open form is taken to be the command's, which holds only while no
                    ' other form is open.
                    Dim f As Form = Application.OpenForms(0)
                    ' An assertion thrown inside the tick would surface through the message loop
                    ' rather than from the test. It is therefore kept, and the form is closed
                    ' either way, letting OnClick return.
                    Try
                        check(f)
                    Catch ex As Exception
                        failure = ex
                    End Try
                    f.Close()
                End Sub
            timer.Start()
            cmd.OnClick()
        End Using
        ' The failure is rethrown on the test's own path, with the caught exception as the inner
        ' one.
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        ' Fails if the click returned without ever opening a form.
        Assert.True(seen)
    End Sub

    ''' <summary>Clicks a command that starts a program, named by an environment variable as a
    ''' script that records its arguments; returns them.</summary>
    Private Shared Function Started(ByVal cmd As BaseCommand, ByVal variable As String) As String
        ' The script writes its arguments to a .tmp file and then renames it to the .out name, so
        ' the polled file appears only once it is complete. The script needs /bin/sh and chmod.
        Dim script As String = IO.Path.GetTempFileName(), out As String = script & ".out"
        IO.File.WriteAllText(script, "#!/bin/sh" & vbLf & "echo ""$@"" > " & out & ".tmp; mv " & out & ".tmp " & out & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & script).WaitForExit()
        ' The command takes the program to start from this variable. Finally clears it, so later
        ' commands do not launch the script.
        Environment.SetEnvironmentVariable(variable, script)
        Try
            cmd.OnCreate(New ESRI.ArcGIS.ArcMapUI.MxApplication)
            cmd.OnClick()
            ' Waits up to 100 × 50 ms, about 5 s, for the program; Nothing means the program never
            ' wrote its arguments.
            For i As Integer = 1 To 100
                If IO.File.Exists(out) Then Return IO.File.ReadAllText(out).Trim()
                Threading.Thread.Sleep(50)
            Next
            Return Nothing
        Finally
            Environment.SetEnvironmentVariable(variable, Nothing)
        End Try
    End Function

    <Fact>
    Public Sub AboutShowsTheLicenceStateOfEitherMode()
        ' Without ApplicationAdm, the form shows licence state 282 and the register button; with
        ' it set, 257 and no button.
        Click(New ETGWAbout, Sub(f)
            Assert.Equal("282", CType(f, frmAbout).licensestate.Text)
            Assert.True(CType(f, frmAbout).butregister.Visible)
        End Sub)
        ' ApplicationAdm is shared state, so Finally resets it for the other tests.
        AppGlobals.ApplicationAdm = True
        Try
            Click(New ETGWAbout, Sub(f)
                Assert.Equal("257", CType(f, frmAbout).licensestate.Text)
                Assert.False(CType(f, frmAbout).butregister.Visible)
            End Sub)
        Finally
            AppGlobals.ApplicationAdm = False
        End Try
    End Sub

    <Fact>
    Public Sub RegisterStoresTheSerialWhichStaysInvalidAndAsksForAnEmptyOne()
        ' The stored serial is kept so Finally can restore it, or delete the value when it was
        ' empty.
        Dim prior As String = LicenseChecker.GetLicenseKey()
        Try
            Click(New ETGWRegister, Sub(f)
                Dim s As frmVelriVanSerial = CType(f, frmVelriVanSerial)
                ' A blank serial is refused with a message and leaves the stored key untouched.
                s.txtserial.Text = " "
                s.butok.PerformClick()
                Assert.Equal("Enter a serial.", s.labmessage.Text)
                Assert.Equal(prior, LicenseChecker.GetLicenseKey())
                ' AB-12 is stored even though IsLicensed stays False, and the form stays open for
                ' another try.
                s.txtserial.Text = "AB-12"
                s.butok.PerformClick()
                Assert.Equal("AB-12", LicenseChecker.GetLicenseKey())
                Assert.False(LicenseChecker.IsLicensed())
                Assert.True(s.Visible)
            End Sub)
        Finally
            Using key As Microsoft.Win32.RegistryKey = TempPathHelpers.OpenSettings()
                If prior = "" Then key.DeleteValue("Serial") Else key.SetValue("Serial", prior)
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub RegisterInTheAdminStateReleasesTheLicence()
        AppGlobals.ApplicationAdm = True
        ' Both shared fields are set so that Register meets the admin state with an AdminLicense
        ' in place. Finally resets both.
        AppGlobals.ArcGISAdmin = New AdminLicense
        Try
            ' By the time the form is open, ApplicationAdm is already False.
            Click(New ETGWRegister, Sub(f) Assert.False(AppGlobals.ApplicationAdm))
        Finally
            AppGlobals.ApplicationAdm = False
            AppGlobals.ArcGISAdmin = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub AFailingIntegritySumDisablesOnlyTheGatedCommands()
        Dim saved As Integer() = ToolConfig.IntegrityValues
        ' Ten zeros replace the integrity values, which makes the sum check fail for every command
        ' created below.
        ToolConfig.IntegrityValues = New Integer(9) {}
        Try
            For Each cmd As BaseCommand In New BaseCommand() {New ETGWAbout, New ETGWPurchase, New ETGWRegister, New ETGWRequest, New ETGWHelp, New ETGWSettings, New ETGWViewlog}
                cmd.OnCreate(New ESRI.ArcGIS.ArcMapUI.MxApplication)
                ' Only Help, Settings and Viewlog stay enabled; About, Purchase, Register and
                ' Request are disabled.
                Assert.Equal(TypeOf cmd Is ETGWHelp OrElse TypeOf cmd Is ETGWSettings OrElse TypeOf cmd Is ETGWViewlog, cmd.Enabled)
            Next
        Finally
            ' The saved array is put back so the other tests see the usual values.
            ToolConfig.IntegrityValues = saved
        End Try
    End Sub

    <Fact>
    Public Sub HelpOpensTheHelpFileAtItsTopic()
        ' The help viewer's arguments end with the help topic 651.
        Assert.EndsWith("::/651", Started(New ETGWHelp, "MONO_HELP_VIEWER"))
    End Sub

    <Fact>
    Public Sub PurchaseOpensThePageInTheBrowser()
        ' The browser is started with 1178 as its only argument.
        Assert.Equal("1178", Started(New ETGWPurchase, "BROWSER"))
    End Sub

    <Fact>
    Public Sub RequestShowsTheUnregisteredRequest()
        ' The request form's text names VelriVan.
        Click(New ETGWRequest, Sub(f) Assert.Contains("VelriVan", CType(f, ETGWRequestForm).txtrequest.Text))
    End Sub

    <Fact>
    Public Sub SettingsStoresTheRowsAsEdited()
        Try
            Click(New ETGWSettings, Sub(f)
                ' A new row of name and value is added to the grid, and OK stores it in the
                ' settings key. Finally removes that value again.
                CType(f, frmSettingsMain).grdsettings.Rows.Add("TestSetting", "x")
                CType(f, frmSettingsMain).butok.PerformClick()
            End Sub)
            Assert.Equal("x", TempPathHelpers.GetReg("TestSetting"))
        Finally
            Using key As Microsoft.Win32.RegistryKey = TempPathHelpers.OpenSettings()
                key.DeleteValue("TestSetting")
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub ViewLogShowsTheLogWritten()
        ' A fresh GUID makes the entry unique, so an older log cannot satisfy the check.
        Dim entry As String = "entry " & Guid.NewGuid().ToString()
        Assert.True(MessageHelper.LogAction(entry, "test", False))
        Click(New ETGWViewlog, Sub(f) Assert.Contains(entry, CType(f, frmViewLog).txtlog.Text))
    End Sub
End Class
