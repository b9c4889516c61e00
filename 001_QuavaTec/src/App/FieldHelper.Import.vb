Namespace App

Partial Public Module FieldHelper
    ''' <summary>True when the file exists.</summary>
    Public Function FileExists(ByVal path As String) As Boolean
        Return IO.File.Exists(path)
    End Function
End Module

End Namespace
