Namespace App

Public Module HelpLauncher
    ''' <summary>
    ''' Opens the plug-in's help file at a topic, owned by the window hWnd (0: no owner).
    ''' </summary>
    Public Sub ShowHelp(ByRef hWnd As Integer, ByVal topic As String)
        Help.ShowHelp(Control.FromHandle(New IntPtr(hWnd)), My.Application.Info.DirectoryPath & StringTable.GetString(112642), topic)
    End Sub
End Module

End Namespace
