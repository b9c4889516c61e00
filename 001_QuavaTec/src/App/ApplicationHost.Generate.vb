Namespace App

''' <summary>The source file dialog of the generate wizard.</summary>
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
End Module

End Namespace
