Namespace QuavaTec
''' <summary>
''' The plug-in's stored settings as name and value rows; OK stores the rows as they stand.
''' </summary>
Public Class frmSettingsMain
    Public Sub New()
        InitializeComponent()
        Using pKey As Microsoft.Win32.RegistryKey = TempPathHelpers.OpenSettings()
            For Each pName As String In pKey.GetValueNames()
                grdsettings.Rows.Add(pName, CStr(pKey.GetValue(pName)))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Every stored value is deleted first, so a row removed from the grid disappears from the
    ''' store. Each row is then written as a string under its trimmed name. The grid's empty new-row
    ''' line has Nothing cells; CStr gives "", so that row is skipped. Where two rows share a name,
    ''' the later row's value overwrites the earlier one.
    ''' </summary>
    Private Sub butok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butok.Click
        Using pKey As Microsoft.Win32.RegistryKey = TempPathHelpers.OpenSettings()
            For Each pName As String In pKey.GetValueNames()
                pKey.DeleteValue(pName)
            Next
            For Each pRow As DataGridViewRow In grdsettings.Rows
                If Trim(CStr(pRow.Cells(0).Value)) <> "" Then pKey.SetValue(Trim(CStr(pRow.Cells(0).Value)), CStr(pRow.Cells(1).Value))
            Next
        End Using
        ' This is set only after every write has finished, and setting it closes the modal form.
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
