Namespace QuavaTec
''' <summary>
''' The about box: edition, installation, serial and licence state, filled in by ETGWAbout.
''' </summary>
Public Class frmAbout
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>The register button opens the serial entry.</summary>
    Private Sub butregister_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butregister.Click
        Dim pSerial As New frmVelriVanSerial
        pSerial.StartPosition = FormStartPosition.CenterParent
        pSerial.ShowDialog(Me)
        pSerial.Dispose()
    End Sub
End Class
End Namespace
