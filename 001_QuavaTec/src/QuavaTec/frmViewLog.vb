Namespace QuavaTec
''' <summary>The plug-in's log file, read-only.</summary>
Public Class frmViewLog
    Public Sub New()
        InitializeComponent()
        If IO.File.Exists(AppPaths.fg) Then txtlog.Text = IO.File.ReadAllText(AppPaths.fg)
    End Sub
End Class
End Namespace
