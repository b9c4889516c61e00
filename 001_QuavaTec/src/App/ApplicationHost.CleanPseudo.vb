Namespace App

Partial Public Module ApplicationHost
    ''' <summary>
    ''' Asks for an output class (a shapefile in a folder, or in a geodatabase's folder) under the
    ''' title filter. True fills target: classReplace when the class exists and the user chose to
    ''' replace it.
    ''' </summary>
    Public Function ShowSaveDialog(ByVal filter As String, ByRef target As ReplaceTarget, ByVal owner As Form) As Boolean
        Using pDialog As New SaveFileDialog With {.Title = filter, .Filter = "*.shp|*.shp", .DefaultExt = "shp"}
            If pDialog.ShowDialog(owner) <> DialogResult.OK Then Return False
            target.fullName = pDialog.FileName
            target.classReplace = IO.File.Exists(pDialog.FileName)
            target.locationPath = IO.Path.GetDirectoryName(pDialog.FileName)
            target.baseName = IO.Path.GetFileNameWithoutExtension(pDialog.FileName)
            target.locationCategory = FieldHelper.ValidateOutputFilePaths(pDialog.FileName)
            Return True
        End Using
    End Function

    ''' <summary>True when the existing class's files can be deleted and rewritten: none read-only or in use.</summary>
    Public Function IsClassEditable(ByVal locationPath As String, ByVal baseName As String, ByVal locationCategory As String) As Boolean
        Try
            For Each pFile As String In IO.Directory.GetFiles(locationPath, baseName & ".*")
                If IO.File.GetAttributes(pFile).HasFlag(IO.FileAttributes.ReadOnly) Then Return False
                IO.File.Open(pFile, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Dispose()
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module

End Namespace
