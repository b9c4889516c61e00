Namespace QuavaTec
''' <summary>
''' The licence request: the installation and the stored serial, for the user to copy and send.
''' </summary>
Public Class ETGWRequestForm
    Public Sub New()
        InitializeComponent()
        Dim pInfo As String = String.Empty
        Dim pSerial As String = String.Empty
        LicenseChecker.GetInfo(pInfo, pSerial)
        txtrequest.Text = pInfo & vbCrLf & pSerial
    End Sub
End Class
End Namespace
