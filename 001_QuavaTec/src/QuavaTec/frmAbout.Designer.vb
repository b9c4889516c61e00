Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.cededitiontext = New System.Windows.Forms.Label()
        Me.labinstallation = New System.Windows.Forms.Label()
        Me.labserial = New System.Windows.Forms.Label()
        Me.licensestate = New System.Windows.Forms.Label()
        Me.butregister = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.cededitiontext.Location = New System.Drawing.Point(12, 12)
        Me.cededitiontext.Size = New System.Drawing.Size(336, 20)
        Me.cededitiontext.Text = "VelriVan "
        Me.labinstallation.Location = New System.Drawing.Point(12, 40)
        Me.labinstallation.Size = New System.Drawing.Size(336, 20)
        Me.labserial.Location = New System.Drawing.Point(12, 68)
        Me.labserial.Size = New System.Drawing.Size(336, 20)
        Me.licensestate.Location = New System.Drawing.Point(12, 96)
        Me.licensestate.Size = New System.Drawing.Size(336, 20)
        Me.butregister.Location = New System.Drawing.Point(248, 128)
        Me.butregister.Size = New System.Drawing.Size(100, 26)
        Me.butregister.Text = "Register..."
        Me.ClientSize = New System.Drawing.Size(360, 166)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cededitiontext, Me.labinstallation, Me.labserial, Me.licensestate, Me.butregister})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "VelriVan"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents cededitiontext As System.Windows.Forms.Label
    Friend WithEvents labinstallation As System.Windows.Forms.Label
    Friend WithEvents labserial As System.Windows.Forms.Label
    Friend WithEvents licensestate As System.Windows.Forms.Label
    Friend WithEvents butregister As System.Windows.Forms.Button
End Class
End Namespace
