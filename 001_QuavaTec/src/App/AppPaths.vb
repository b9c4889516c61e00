Namespace App

Module AppPaths
    ''' <summary>
    ''' The log file is kept in the application's own directory.
    ''' </summary>
    Friend LogFilePath As String = My.Application.Info.DirectoryPath + "\VelriVan.log"
    Dim fh As Boolean = False

End Module

End Namespace
