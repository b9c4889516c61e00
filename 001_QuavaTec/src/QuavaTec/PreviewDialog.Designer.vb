Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PreviewDialog
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.labCommon = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'labCommon
        '
        Me.labCommon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labCommon.Multiline = True
        Me.labCommon.Name = "labCommon"
        Me.labCommon.ReadOnly = True
        Me.labCommon.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.labCommon.WordWrap = False
        '
        'PreviewDialog
        '
        Me.ClientSize = New System.Drawing.Size(460, 380)
        Me.Controls.Add(Me.labCommon)
        Me.MinimizeBox = False
        Me.Name = "PreviewDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents labCommon As System.Windows.Forms.TextBox
End Class
End Namespace
