Namespace App

''' <summary>The file dialogs of the generate wizard and its check of a class to replace.</summary>
Partial Public Module ApplicationHost
    ''' <summary>
    ''' A source file chosen in an open dialog owned by owner, "" on cancel. The wizard reads it as a
    ''' delimited text file, so every file is offered first, then files of the extension ext.
    ''' </summary>
    Public Function EcExcelPicker(ByVal ext As String, ByVal owner As Form) As String
        Using pDialog As New OpenFileDialog With {.Filter = "*.*|*.*|*." & ext & "|*." & ext}
            Return If(pDialog.ShowDialog(owner) = DialogResult.OK, pDialog.FileName, "")
        End Using
    End Function

    ''' <summary>
    ''' A new feature class (a shapefile) chosen in a save dialog titled dsType and owned by owner: True
    ''' with target filled (classReplace when it exists and the user agreed to replace it,
    ''' locationCategory the kind of place as FieldHelper.ValidateOutputFilePaths names it); False on cancel.
    ''' </summary>
    Public Function EcOpenDataset(ByVal dsType As String, ByRef target As ReplaceTarget, ByVal owner As Form) As Boolean
        Using pDialog As New SaveFileDialog With {.Title = dsType, .Filter = "*.shp|*.shp", .DefaultExt = "shp"}
            If pDialog.ShowDialog(owner) <> DialogResult.OK Then Return False
            target.fullName = pDialog.FileName
            target.classReplace = IO.File.Exists(pDialog.FileName)
            target.locationPath = IO.Path.GetDirectoryName(pDialog.FileName)
            target.baseName = IO.Path.GetFileNameWithoutExtension(pDialog.FileName)
            target.locationCategory = FieldHelper.ValidateOutputFilePaths(pDialog.FileName)
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Whether the existing class baseName at locationPath can be replaced: none of its files is
    ''' read-only or held open by another program. Every locationCategory is a folder of files here.
    ''' </summary>
    Public Function EcVerifyFiles(ByVal locationPath As String, ByVal baseName As String, ByVal locationCategory As String) As Boolean
        Try
            For Each pFile As String In IO.Directory.GetFiles(locationPath, baseName & ".*")
                If New IO.FileInfo(pFile).IsReadOnly Then Return False
                IO.File.Open(pFile, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Close()
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module

End Namespace
