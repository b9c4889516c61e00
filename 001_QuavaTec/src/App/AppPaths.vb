' Holds the log file path, placed in the running application's folder.
Namespace App

Module AppPaths
    Friend LogFilePath As String = My.Application.Info.DirectoryPath + "\VelriVan.log"

End Module

End Namespace
