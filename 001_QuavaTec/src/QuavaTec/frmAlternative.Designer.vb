Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlternative
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.ToolPanel = New System.Windows.Forms.Panel
        Me.WizardCombo = New System.Windows.Forms.ComboBox
        Me.OpenButton = New System.Windows.Forms.Button
        Me.ToolPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolPanel
        '
        Me.ToolPanel.Controls.Add(Me.WizardCombo)
        Me.ToolPanel.Controls.Add(Me.OpenButton)
        Me.ToolPanel.Location = New System.Drawing.Point(0, 0)
        Me.ToolPanel.Name = "ToolPanel"
        Me.ToolPanel.Size = New System.Drawing.Size(260, 28)
        '
        'WizardCombo
        '
        Me.WizardCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WizardCombo.Location = New System.Drawing.Point(3, 3)
        Me.WizardCombo.Name = "WizardCombo"
        Me.WizardCombo.Size = New System.Drawing.Size(190, 21)
        Me.WizardCombo.TabIndex = 0
        '
        'OpenButton
        '
        Me.OpenButton.Location = New System.Drawing.Point(197, 2)
        Me.OpenButton.Name = "OpenButton"
        Me.OpenButton.Size = New System.Drawing.Size(60, 23)
        Me.OpenButton.TabIndex = 1
        Me.OpenButton.Text = "Open"
        '
        'frmAlternative
        '
        Me.ClientSize = New System.Drawing.Size(260, 28)
        Me.Controls.Add(Me.ToolPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAlternative"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ToolPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents ToolPanel As System.Windows.Forms.Panel
    Friend WithEvents WizardCombo As System.Windows.Forms.ComboBox
    Friend WithEvents OpenButton As System.Windows.Forms.Button
End Class
End Namespace
