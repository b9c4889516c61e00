Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVelriVanSerial
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.txtserial = New System.Windows.Forms.TextBox()
        Me.labmessage = New System.Windows.Forms.Label()
        Me.butok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.txtserial.Location = New System.Drawing.Point(12, 12)
        Me.txtserial.Size = New System.Drawing.Size(316, 20)
        Me.labmessage.Location = New System.Drawing.Point(12, 42)
        Me.labmessage.Size = New System.Drawing.Size(316, 36)
        Me.butok.Location = New System.Drawing.Point(248, 84)
        Me.butok.Size = New System.Drawing.Size(80, 26)
        Me.butok.Text = "OK"
        Me.AcceptButton = Me.butok
        Me.ClientSize = New System.Drawing.Size(340, 120)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtserial, Me.labmessage, Me.butok})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Serial"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents txtserial As System.Windows.Forms.TextBox
    Friend WithEvents labmessage As System.Windows.Forms.Label
    Friend WithEvents butok As System.Windows.Forms.Button
End Class
End Namespace
