Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingsMain
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.grdsettings = New System.Windows.Forms.DataGridView()
        Me.butok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.grdsettings.Columns.Add("name", "Name")
        Me.grdsettings.Columns.Add("value", "Value")
        Me.grdsettings.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdsettings.Location = New System.Drawing.Point(12, 12)
        Me.grdsettings.Size = New System.Drawing.Size(376, 180)
        Me.butok.Location = New System.Drawing.Point(308, 200)
        Me.butok.Size = New System.Drawing.Size(80, 26)
        Me.butok.Text = "OK"
        Me.ClientSize = New System.Drawing.Size(400, 236)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grdsettings, Me.butok})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Settings"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents grdsettings As System.Windows.Forms.DataGridView
    Friend WithEvents butok As System.Windows.Forms.Button
End Class
End Namespace
