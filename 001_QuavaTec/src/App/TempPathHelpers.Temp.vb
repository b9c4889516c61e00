Namespace App

Partial Module TempPathHelpers
    ''' <summary>An existing writable folder for temporary results (the user's temp folder, ending in a
    ''' separator); callers append their own subfolder name.</summary>
    Public Function GetTemporaryResultsFolder() As String
        Return IO.Path.GetTempPath()
    End Function
End Module

End Namespace
