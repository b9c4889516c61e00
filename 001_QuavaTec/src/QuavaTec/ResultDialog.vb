Namespace QuavaTec
''' <summary>The result box a wizard shows after Finish: the caller fills lblText; OK closes it.</summary>
Public Class ResultDialog
End Class
End Namespace
