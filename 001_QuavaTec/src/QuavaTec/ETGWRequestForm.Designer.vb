Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ETGWRequestForm
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.txtrequest = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        Me.txtrequest.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtrequest.Multiline = True
        Me.txtrequest.ReadOnly = True
        Me.ClientSize = New System.Drawing.Size(380, 120)
        Me.Controls.Add(Me.txtrequest)
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Request"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents txtrequest As System.Windows.Forms.TextBox
End Class
End Namespace
