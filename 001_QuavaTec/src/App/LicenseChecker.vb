Namespace App

''' <summary>
''' The licence checks. The key check and the licence service behind it are not part of this
''' install, so no licence exists: every check answers no and the plug-in runs unregistered.
''' </summary>
Public Module LicenseChecker
    ''' <summary>The gate a tool asks before it is offered.</summary>
    Public Function IsLicensed() As Boolean
        Return IsLicenseValid(GetLicenseKey())
    End Function

    ''' <summary>The licence key stored with the plug-in's settings ("" when none).</summary>
    Public Function GetLicenseKey() As String
        Return TempPathHelpers.GetReg("Serial")
    End Function

    ''' <summary>No key is valid without the key check, which is not here.</summary>
    Public Function IsLicenseValid(ByVal key As String) As Boolean
        Return False
    End Function
End Module

Public Module LicenseInfo
    Public Function IsRegistered() As Boolean
        Return LicenseChecker.IsLicensed()
    End Function
End Module

End Namespace
