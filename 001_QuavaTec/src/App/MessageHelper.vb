Namespace App

Public Module MessageHelper
    ''' <summary>
    ''' Appends one entry to the plug-in's log file: the time, the caption or source, the message.
    ''' </summary>
    Public Function LogAction(ByVal message As String, ByVal caption As String, ByVal flag As Boolean) As Boolean
        Try
            IO.File.AppendAllText(AppPaths.LogFilePath, Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & caption & vbTab & message & vbCrLf)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module

End Namespace
