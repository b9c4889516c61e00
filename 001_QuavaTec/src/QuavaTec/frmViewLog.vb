Namespace QuavaTec
''' <summary>The plug-in's log file, read-only.</summary>
Public Class frmViewLog
    Public Sub New()
        InitializeComponent()
        ' A missing log file leaves the box empty, and the whole file is read once, when the form
        ' is built.
        If IO.File.Exists(AppPaths.LogFilePath) Then txtlog.Text = IO.File.ReadAllText(AppPaths.LogFilePath)
    End Sub
End Class
End Namespace
