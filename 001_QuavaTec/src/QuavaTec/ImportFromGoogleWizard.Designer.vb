Imports App

Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportFromGoogleWizard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImportFromGoogleWizard))
        Me.WizardControl = New ETwizard.Wizard
        Me.InputPage = New ETwizard.WizardPage
        Me.cmdInput = New System.Windows.Forms.Button
        Me.txtIn = New System.Windows.Forms.TextBox
        Me.LoadCheckBox = New System.Windows.Forms.CheckBox
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.PathLabel = New System.Windows.Forms.Label
        Me.FileOpenDialog = New System.Windows.Forms.OpenFileDialog
        Me.WizardControl.SuspendLayout()
        Me.InputPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardControl
        '
        Me.WizardControl.Controls.Add(Me.InputPage)
        Me.WizardControl.HelpTitle = StringTable.GetString(31549)
        Me.WizardControl.Location = New System.Drawing.Point(12, 12)
        Me.WizardControl.MaximumSize = New System.Drawing.Size(460, 290)
        Me.WizardControl.MinimumSize = New System.Drawing.Size(460, 290)
        Me.WizardControl.Name = StringTable.GetString(179441)
        Me.WizardControl.Pages.Add(Me.InputPage)
        Me.WizardControl.Size = New System.Drawing.Size(460, 290)
        Me.WizardControl.StartItemIndex = 0
        Me.WizardControl.TabIndex = 0
        '
        'InputPage
        '
        Me.InputPage.BackEnabled = True
        Me.InputPage.Controls.Add(Me.cmdInput)
        Me.InputPage.Controls.Add(Me.txtIn)
        Me.InputPage.Controls.Add(Me.LoadCheckBox)
        Me.InputPage.Controls.Add(Me.ResultLabel)
        Me.InputPage.Controls.Add(Me.cmdResultShape)
        Me.InputPage.Controls.Add(Me.txtResult)
        Me.InputPage.Controls.Add(Me.PathLabel)
        Me.InputPage.FinishEnabled = False
        Me.InputPage.HelpText = StringTable.GetString(220779)
        Me.InputPage.Location = New System.Drawing.Point(0, 50)
        Me.InputPage.Name = StringTable.GetString(179628)
        Me.InputPage.NextEnabled = False
        Me.InputPage.Size = New System.Drawing.Size(285, 200)
        Me.InputPage.TabIndex = 21
        Me.InputPage.TabStop = False
        '
        'cmdInput
        '
        Me.cmdInput.BackColor = System.Drawing.SystemColors.Control
        Me.cmdInput.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdInput.Font = New System.Drawing.Font(StringTable.GetString(119480), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdInput.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdInput.Image = CType(resources.GetObject(StringTable.GetString(220856)), System.Drawing.Image)
        Me.cmdInput.Location = New System.Drawing.Point(241, 44)
        Me.cmdInput.Name = StringTable.GetString(220885)
        Me.cmdInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdInput.Size = New System.Drawing.Size(25, 21)
        Me.cmdInput.TabIndex = 23
        Me.cmdInput.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdInput.UseVisualStyleBackColor = False
        '
        'txtIn
        '
        Me.txtIn.AcceptsReturn = True
        Me.txtIn.BackColor = System.Drawing.SystemColors.Window
        Me.txtIn.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtIn.Enabled = False
        Me.txtIn.Font = New System.Drawing.Font(StringTable.GetString(119480), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIn.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIn.Location = New System.Drawing.Point(15, 45)
        Me.txtIn.MaxLength = 0
        Me.txtIn.Name = StringTable.GetString(220902)
        Me.txtIn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtIn.Size = New System.Drawing.Size(220, 20)
        Me.txtIn.TabIndex = 22
        '
        'LoadCheckBox
        '
        Me.LoadCheckBox.AutoSize = True
        Me.LoadCheckBox.Location = New System.Drawing.Point(15, 150)
        Me.LoadCheckBox.Name = StringTable.GetString(207516)
        Me.LoadCheckBox.Size = New System.Drawing.Size(129, 17)
        Me.LoadCheckBox.TabIndex = 21
        Me.LoadCheckBox.Text = StringTable.GetString(220913)
        Me.LoadCheckBox.UseVisualStyleBackColor = True
        Me.LoadCheckBox.Visible = False
        '
        'ResultLabel
        '
        Me.ResultLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ResultLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ResultLabel.Font = New System.Drawing.Font(StringTable.GetString(119480), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResultLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ResultLabel.Location = New System.Drawing.Point(15, 80)
        Me.ResultLabel.Name = StringTable.GetString(180218)
        Me.ResultLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ResultLabel.Size = New System.Drawing.Size(254, 17)
        Me.ResultLabel.TabIndex = 20
        Me.ResultLabel.Text = StringTable.GetString(201705)
        Me.ResultLabel.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font(StringTable.GetString(119480), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject(StringTable.GetString(122690)), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(241, 99)
        Me.cmdResultShape.Name = StringTable.GetString(122731)
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 19
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = False
        Me.cmdResultShape.Visible = False
        '
        'txtResult
        '
        Me.txtResult.AcceptsReturn = True
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtResult.Enabled = False
        Me.txtResult.Font = New System.Drawing.Font(StringTable.GetString(119480), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(15, 100)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = StringTable.GetString(122760)
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(220, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'PathLabel
        '
        Me.PathLabel.BackColor = System.Drawing.SystemColors.Control
        Me.PathLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.PathLabel.Font = New System.Drawing.Font(StringTable.GetString(119480), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PathLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PathLabel.Location = New System.Drawing.Point(15, 25)
        Me.PathLabel.Name = StringTable.GetString(180020)
        Me.PathLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PathLabel.Size = New System.Drawing.Size(254, 17)
        Me.PathLabel.TabIndex = 15
        Me.PathLabel.Text = StringTable.GetString(220956)
        '
        'FileOpenDialog
        '
        Me.FileOpenDialog.FileName = StringTable.GetString(221037)
        '
        'ImportFromGoogleWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.WizardControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = StringTable.GetString(221068)
        Me.Text = StringTable.GetString(221113)
        Me.WizardControl.ResumeLayout(False)
        Me.InputPage.ResumeLayout(False)
        Me.InputPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl As ETwizard.Wizard
    Friend WithEvents InputPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents PathLabel As System.Windows.Forms.Label
    Friend WithEvents LoadCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents ResultLabel As System.Windows.Forms.Label
    Public WithEvents cmdInput As System.Windows.Forms.Button
    Public WithEvents txtIn As System.Windows.Forms.TextBox
    Friend WithEvents FileOpenDialog As System.Windows.Forms.OpenFileDialog
End Class
End Namespace
