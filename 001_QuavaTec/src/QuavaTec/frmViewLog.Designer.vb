Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewLog
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.txtlog = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        Me.txtlog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtlog.Multiline = True
        Me.txtlog.ReadOnly = True
        Me.txtlog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtlog.WordWrap = False
        Me.ClientSize = New System.Drawing.Size(560, 320)
        Me.Controls.Add(Me.txtlog)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Log"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents txtlog As System.Windows.Forms.TextBox
End Class
End Namespace
