Namespace App

''' <summary>
''' The plug-in's string table. Each entry is returned as its own number in text form.
''' </summary>
Public Module StringTable
    Public Function GetString(ByVal n As Integer) As String
        Return CStr(n)
    End Function
End Module

End Namespace
