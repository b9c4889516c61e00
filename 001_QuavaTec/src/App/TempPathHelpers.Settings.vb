Namespace App

Partial Module TempPathHelpers
    ''' <summary>The key holding the plug-in's stored settings, opened for writing.</summary>
    Public Function OpenSettings() As Microsoft.Win32.RegistryKey
        Return My.Computer.Registry.CurrentUser.CreateSubKey(Mid(RegistryKey, Len("HKEY_CURRENT_USER\") + 1))
    End Function
End Module

End Namespace
