Namespace App

Partial Module TempPathHelpers
    ''' <summary>An existing writable folder for temporary results (VelriVan in the user's temp folder),
    ''' without trailing separator; callers append a separator and their own subfolder name.</summary>
    Public Function GetTemporaryResultsFolder() As String
        Dim pFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "VelriVan")
        IO.Directory.CreateDirectory(pFolder)
        Return pFolder
    End Function
End Module

End Namespace
