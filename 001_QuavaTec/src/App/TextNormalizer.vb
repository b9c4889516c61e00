Namespace App

''' <summary>Turns the text of a layer or dataset value into a plain dataset path.</summary>
Partial Public Module TextNormalizer
    ''' <summary>The plain, full path of the dataset the text names (quotes and spaces around it dropped).</summary>
    Public Function FromLayerObjectToStringPath(ByVal s As String) As String
        Try
            Return IO.Path.GetFullPath(s.Trim().Trim(""""c, "'"c))
        Catch ex As Exception
            Return s
        End Try
    End Function
End Module

End Namespace
