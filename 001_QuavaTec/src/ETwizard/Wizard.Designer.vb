Namespace ETwizard
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Wizard
    Inherits System.Windows.Forms.UserControl

    Private Sub InitializeComponent()
        Me.pnlHelp = New System.Windows.Forms.Panel
        Me.labTitle = New System.Windows.Forms.Label
        Me.labDescription = New System.Windows.Forms.Label
        Me.btnHelp = New System.Windows.Forms.Button
        Me.btnBack = New System.Windows.Forms.Button
        Me.btnNext = New System.Windows.Forms.Button
        Me.btnFinish = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlHelp.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHelp
        '
        Me.pnlHelp.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlHelp.Controls.Add(Me.labTitle)
        Me.pnlHelp.Controls.Add(Me.labDescription)
        Me.pnlHelp.Location = New System.Drawing.Point(290, 0)
        Me.pnlHelp.Name = "pnlHelp"
        Me.pnlHelp.Size = New System.Drawing.Size(170, 250)
        '
        'labTitle
        '
        Me.labTitle.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Bold)
        Me.labTitle.Location = New System.Drawing.Point(5, 5)
        Me.labTitle.Name = "labTitle"
        Me.labTitle.Size = New System.Drawing.Size(160, 34)
        '
        'labDescription
        '
        Me.labDescription.Location = New System.Drawing.Point(5, 42)
        Me.labDescription.Name = "labDescription"
        Me.labDescription.Size = New System.Drawing.Size(160, 200)
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(4, 258)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(72, 23)
        Me.btnHelp.TabIndex = 4
        Me.btnHelp.Text = "Help"
        '
        'btnBack
        '
        Me.btnBack.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnBack.Location = New System.Drawing.Point(150, 258)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(72, 23)
        Me.btnBack.TabIndex = 0
        Me.btnBack.Text = "< Back"
        '
        'btnNext
        '
        Me.btnNext.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnNext.Location = New System.Drawing.Point(228, 258)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(72, 23)
        Me.btnNext.TabIndex = 1
        Me.btnNext.Text = "Next >"
        '
        'btnFinish
        '
        Me.btnFinish.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnFinish.Location = New System.Drawing.Point(306, 258)
        Me.btnFinish.Name = "btnFinish"
        Me.btnFinish.Size = New System.Drawing.Size(72, 23)
        Me.btnFinish.TabIndex = 2
        Me.btnFinish.Text = "Finish"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(384, 258)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'Wizard
        '
        Me.Controls.Add(Me.pnlHelp)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnFinish)
        Me.Controls.Add(Me.btnCancel)
        Me.Name = "Wizard"
        Me.Size = New System.Drawing.Size(460, 290)
        Me.pnlHelp.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Public WithEvents pnlHelp As System.Windows.Forms.Panel
    Public WithEvents labTitle As System.Windows.Forms.Label
    Public WithEvents labDescription As System.Windows.Forms.Label
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnFinish As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
End Namespace
