Namespace App

Partial Public Module LicenseChecker
    ''' <summary>
    ''' The installation (machine, plug-in and version) and the stored serial. True only when the
    ''' serial is a valid key, which none is here.
    ''' </summary>
    Public Function GetInfo(ByRef licenseInfo As String, ByRef serial As String) As Boolean
        licenseInfo = Environment.MachineName & ErrorReporter.GetErrorLocation()
        serial = GetLicenseKey()
        Return IsLicenseValid(serial)
    End Function

    ''' <summary>
    ''' The admin edition check: it asks the licence service, which is not here, so it never
    ''' succeeds.
    ''' </summary>
    Public Function CheckEdition(ByVal product As String, ByVal code As String, ByVal path As String, ByVal edition As Integer) As Boolean
        Return False
    End Function

    Public Function IsSucceeded(ByVal status As Boolean) As Boolean
        Return status
    End Function
End Module

End Namespace
