' Trims a path back to its first TEMP folder and reads named values from a per-user registry key.
' ET_GetTrueWinTemp rebuilds the path one segment at a time and returns an empty string when no
' segment is TEMP or any exception is raised.
Namespace App

Partial Module TempPathHelpers
    Public Function ET_GetTrueWinTemp(ByVal sPath As String) As String
        Try
            Dim sPaths() As String = Split(sPath, "\")
            Dim t As Integer
            Dim sTestTempPath As String
            Dim UpperBound As Integer = UBound(sPaths)
            Dim valid As Boolean = False
            sTestTempPath = sPaths(UpperBound)
            Dim sTempP As String = sPaths(0)
            ' The match is case-insensitive, and a path whose last segment is already TEMP is
            ' returned unchanged.
            If (UCase(sTestTempPath) <> "TEMP") Then
                sTempP = sPaths(0)
                ' For example, C:\Users\a\Temp\x\y builds C:\Users\a\Temp and stops at the first
                ' TEMP match.
                For t = 1 To UpperBound
                    sTempP = sTempP + "\" + sPaths(t)
                    If UCase(sPaths(t)) = "TEMP" Then
                        valid = True
                        Exit For
                    End If
                Next
            Else
                valid = True
                sTempP = sPath
            End If
            If (valid = True) Then
                ET_GetTrueWinTemp = sTempP
            Else
                ET_GetTrueWinTemp = ""
            End If
        Catch ex As Exception
            ET_GetTrueWinTemp = ""
        End Try
    End Function

    ''' <summary>
    ''' Reads one of the plug-in's stored settings by name; "" when it is absent.
    ''' </summary>
    Public Function GetReg(ByVal valueName As String) As String
        Return CStr(My.Computer.Registry.GetValue(RegistryKey, valueName, ""))
    End Function

    ''' <summary>
    ''' The key sits under HKEY_CURRENT_USER, so each Windows user keeps separate settings.
    ''' </summary>
    Public Const RegistryKey As String = "HKEY_CURRENT_USER\Software\VelriVan"
End Module

End Namespace
