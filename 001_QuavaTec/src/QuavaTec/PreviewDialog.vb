Namespace QuavaTec
''' <summary>Shows the first lines of a source file; the caller fills labCommon.</summary>
Public Class PreviewDialog
End Class
End Namespace
