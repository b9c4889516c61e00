Namespace QuavaTec
''' <summary>
''' The serial entry: stores the serial typed and closes when it is a valid key; otherwise it says
''' why and stays open.
''' </summary>
Public Class frmVelriVanSerial
    Public Sub New()
        InitializeComponent()
        txtserial.Text = LicenseChecker.GetLicenseKey()
    End Sub

    Private Sub butok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butok.Click
        Dim pSerial As String = Trim(txtserial.Text)
        If pSerial = "" Then
            labmessage.Text = "Enter a serial."
            Return
        End If
        My.Computer.Registry.SetValue(TempPathHelpers.RegistryKey, "Serial", pSerial)
        If LicenseChecker.IsLicenseValid(pSerial) Then
            DialogResult = DialogResult.OK
        Else
            labmessage.Text = "Serial stored, but it is not a valid key: the plug-in stays unregistered."
            ErrorReporter.ShowError(labmessage.Text)
        End If
    End Sub
End Class
End Namespace
