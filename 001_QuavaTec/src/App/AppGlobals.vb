Namespace App

Public Module AppGlobals
    ''' <summary>
    ''' The admin state: set only where an administrator's licence is installed, which is not here.
    ''' </summary>
    Public ApplicationAdm As Boolean = False
End Module

End Namespace
