Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CleanPseudoWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CleanPseudoWizard))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.MainWizard = New ETwizard.Wizard
        Me.ResultPage = New ETwizard.WizardPage
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.LayerCombo = New System.Windows.Forms.ComboBox
        Me.ResultShapeLabel = New System.Windows.Forms.Label
        Me.LayerLabel = New System.Windows.Forms.Label
        Me.SelectionPage = New ETwizard.WizardPage
        Me.RemoveFieldButton = New System.Windows.Forms.Button
        Me.AddFieldButton = New System.Windows.Forms.Button
        Me.SelectedFieldsList = New System.Windows.Forms.ListBox
        Me.AvailableFieldsList = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.FieldPage = New ETwizard.WizardPage
        Me.Label3 = New System.Windows.Forms.Label
        Me.FieldGrid = New System.Windows.Forms.DataGridView
        Me.GridFieldNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.GridReplacementColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.GridHiddenKeyColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.LayerFieldDropdown = New System.Windows.Forms.ListBox
        Me.OptionDropdown = New System.Windows.Forms.ListBox
        Me.SpareNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SpareReplacementColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SpareHiddenKeyColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.MainWizard.SuspendLayout()
        Me.ResultPage.SuspendLayout()
        Me.SelectionPage.SuspendLayout()
        Me.FieldPage.SuspendLayout()
        CType(Me.FieldGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.ResultPage)
        Me.MainWizard.Controls.Add(Me.SelectionPage)
        Me.MainWizard.Controls.Add(Me.FieldPage)
        Me.MainWizard.HelpTitle = "Clean Roads network dataset"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.ResultPage)
        Me.MainWizard.Pages.Add(Me.SelectionPage)
        Me.MainWizard.Pages.Add(Me.FieldPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'ResultPage
        '
        Me.ResultPage.BackEnabled = True
        Me.ResultPage.Controls.Add(Me.cmdResultShape)
        Me.ResultPage.Controls.Add(Me.txtResult)
        Me.ResultPage.Controls.Add(Me.LayerCombo)
        Me.ResultPage.Controls.Add(Me.ResultShapeLabel)
        Me.ResultPage.Controls.Add(Me.LayerLabel)
        Me.ResultPage.FinishEnabled = True
        Me.ResultPage.HelpText = "Use Options page in order to fix set of endpoints."
        Me.ResultPage.Location = New System.Drawing.Point(0, 50)
        Me.ResultPage.Name = "WizardPage1"
        Me.ResultPage.NextEnabled = False
        Me.ResultPage.Size = New System.Drawing.Size(285, 200)
        Me.ResultPage.TabIndex = 21
        Me.ResultPage.TabStop = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 140)
        Me.cmdResultShape.Name = "cmdResultShape"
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
        Me.txtResult.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(18, 140)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(220, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'LayerCombo
        '
        Me.LayerCombo.BackColor = System.Drawing.SystemColors.Window
        Me.LayerCombo.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerCombo.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerCombo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LayerCombo.Location = New System.Drawing.Point(18, 60)
        Me.LayerCombo.Name = "cmbLay"
        Me.LayerCombo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerCombo.Size = New System.Drawing.Size(251, 22)
        Me.LayerCombo.TabIndex = 17
        '
        'ResultShapeLabel
        '
        Me.ResultShapeLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ResultShapeLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ResultShapeLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResultShapeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ResultShapeLabel.Location = New System.Drawing.Point(15, 105)
        Me.ResultShapeLabel.Name = "labS1"
        Me.ResultShapeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ResultShapeLabel.Size = New System.Drawing.Size(254, 17)
        Me.ResultShapeLabel.TabIndex = 16
        Me.ResultShapeLabel.Text = "Result Shape Features (new file):"
        Me.ResultShapeLabel.Visible = False
        '
        'LayerLabel
        '
        Me.LayerLabel.BackColor = System.Drawing.SystemColors.Control
        Me.LayerLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LayerLabel.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LayerLabel.Location = New System.Drawing.Point(15, 25)
        Me.LayerLabel.Name = "labS0"
        Me.LayerLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LayerLabel.Size = New System.Drawing.Size(177, 17)
        Me.LayerLabel.TabIndex = 15
        Me.LayerLabel.Text = "Input Layer:"
        '
        'SelectionPage
        '
        Me.SelectionPage.BackEnabled = True
        Me.SelectionPage.Controls.Add(Me.RemoveFieldButton)
        Me.SelectionPage.Controls.Add(Me.AddFieldButton)
        Me.SelectionPage.Controls.Add(Me.SelectedFieldsList)
        Me.SelectionPage.Controls.Add(Me.AvailableFieldsList)
        Me.SelectionPage.Controls.Add(Me.Label2)
        Me.SelectionPage.FinishEnabled = True
        Me.SelectionPage.HelpText = "Use Options page in order to fix set of endpoints."
        Me.SelectionPage.Location = New System.Drawing.Point(0, 50)
        Me.SelectionPage.Name = "WizardPage2"
        Me.SelectionPage.NextEnabled = False
        Me.SelectionPage.Size = New System.Drawing.Size(285, 200)
        Me.SelectionPage.TabIndex = 22
        Me.SelectionPage.TabStop = False
        '
        'RemoveFieldButton
        '
        Me.RemoveFieldButton.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveFieldButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.RemoveFieldButton.Enabled = False
        Me.RemoveFieldButton.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RemoveFieldButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RemoveFieldButton.Location = New System.Drawing.Point(130, 122)
        Me.RemoveFieldButton.Name = "cmd1"
        Me.RemoveFieldButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RemoveFieldButton.Size = New System.Drawing.Size(25, 22)
        Me.RemoveFieldButton.TabIndex = 26
        Me.RemoveFieldButton.Text = "<"
        Me.RemoveFieldButton.UseVisualStyleBackColor = False
        '
        'AddFieldButton
        '
        Me.AddFieldButton.BackColor = System.Drawing.SystemColors.Control
        Me.AddFieldButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.AddFieldButton.Enabled = False
        Me.AddFieldButton.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddFieldButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AddFieldButton.Location = New System.Drawing.Point(130, 90)
        Me.AddFieldButton.Name = "cmd0"
        Me.AddFieldButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AddFieldButton.Size = New System.Drawing.Size(25, 22)
        Me.AddFieldButton.TabIndex = 25
        Me.AddFieldButton.Text = ">"
        Me.AddFieldButton.UseVisualStyleBackColor = False
        '
        'SelectedFieldsList
        '
        Me.SelectedFieldsList.BackColor = System.Drawing.SystemColors.Window
        Me.SelectedFieldsList.Cursor = System.Windows.Forms.Cursors.Default
        Me.SelectedFieldsList.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectedFieldsList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SelectedFieldsList.ItemHeight = 14
        Me.SelectedFieldsList.Location = New System.Drawing.Point(159, 58)
        Me.SelectedFieldsList.Name = "lst2"
        Me.SelectedFieldsList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SelectedFieldsList.Size = New System.Drawing.Size(113, 116)
        Me.SelectedFieldsList.TabIndex = 24
        '
        'AvailableFieldsList
        '
        Me.AvailableFieldsList.BackColor = System.Drawing.SystemColors.Window
        Me.AvailableFieldsList.Cursor = System.Windows.Forms.Cursors.Default
        Me.AvailableFieldsList.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AvailableFieldsList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.AvailableFieldsList.ItemHeight = 14
        Me.AvailableFieldsList.Location = New System.Drawing.Point(13, 58)
        Me.AvailableFieldsList.Name = "lst1"
        Me.AvailableFieldsList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AvailableFieldsList.Size = New System.Drawing.Size(113, 116)
        Me.AvailableFieldsList.TabIndex = 23
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(15, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(187, 17)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "Select Network Dataset Field"
        '
        'FieldPage
        '
        Me.FieldPage.BackEnabled = True
        Me.FieldPage.Controls.Add(Me.Label3)
        Me.FieldPage.Controls.Add(Me.FieldGrid)
        Me.FieldPage.FinishEnabled = False
        Me.FieldPage.HelpText = "HINT: In order to create a new directional field value you can right click on th" & _
            "e grid and add the <Custom> option."
        Me.FieldPage.Location = New System.Drawing.Point(0, 50)
        Me.FieldPage.Name = "WizardPage3"
        Me.FieldPage.NextEnabled = False
        Me.FieldPage.Size = New System.Drawing.Size(285, 200)
        Me.FieldPage.TabIndex = 23
        Me.FieldPage.TabStop = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("MS Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(15, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(264, 17)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Specify Output Network Dataset Field's Value"
        '
        'FieldGrid
        '
        Me.FieldGrid.AllowUserToAddRows = False
        Me.FieldGrid.AllowUserToDeleteRows = False
        Me.FieldGrid.AllowUserToResizeRows = False
        Me.FieldGrid.ColumnHeadersHeight = 20
        Me.FieldGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.FieldGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.GridFieldNameColumn, Me.GridReplacementColumn, Me.GridHiddenKeyColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FieldGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.FieldGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.FieldGrid.Location = New System.Drawing.Point(6, 42)
        Me.FieldGrid.MultiSelect = False
        Me.FieldGrid.Name = "pFlexGrid"
        Me.FieldGrid.RowHeadersVisible = False
        Me.FieldGrid.RowTemplate.Height = 18
        Me.FieldGrid.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FieldGrid.Size = New System.Drawing.Size(273, 140)
        Me.FieldGrid.TabIndex = 19
        '
        'GridFieldNameColumn
        '
        Me.GridFieldNameColumn.HeaderText = "Name"
        Me.GridFieldNameColumn.Name = "Column1"
        Me.GridFieldNameColumn.ReadOnly = True
        Me.GridFieldNameColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridFieldNameColumn.Width = 80
        '
        'GridReplacementColumn
        '
        Me.GridReplacementColumn.HeaderText = "Clean Policies"
        Me.GridReplacementColumn.Name = "Column2"
        Me.GridReplacementColumn.ReadOnly = True
        Me.GridReplacementColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridReplacementColumn.Width = 170
        '
        'GridHiddenKeyColumn
        '
        Me.GridHiddenKeyColumn.HeaderText = "Paired Field"
        Me.GridHiddenKeyColumn.Name = "PairedField"
        Me.GridHiddenKeyColumn.ReadOnly = True
        Me.GridHiddenKeyColumn.Visible = False
        Me.GridHiddenKeyColumn.Width = 80
        '
        'LayerFieldDropdown
        '
        Me.LayerFieldDropdown.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerFieldDropdown.FormattingEnabled = True
        Me.LayerFieldDropdown.ItemHeight = 12
        Me.LayerFieldDropdown.Location = New System.Drawing.Point(107, 291)
        Me.LayerFieldDropdown.Name = "lstFields"
        Me.LayerFieldDropdown.Size = New System.Drawing.Size(43, 16)
        Me.LayerFieldDropdown.TabIndex = 21
        Me.LayerFieldDropdown.Visible = False
        '
        'OptionDropdown
        '
        Me.OptionDropdown.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionDropdown.FormattingEnabled = True
        Me.OptionDropdown.ItemHeight = 12
        Me.OptionDropdown.Location = New System.Drawing.Point(107, 268)
        Me.OptionDropdown.Name = "lstOptions"
        Me.OptionDropdown.Size = New System.Drawing.Size(43, 16)
        Me.OptionDropdown.TabIndex = 20
        Me.OptionDropdown.Visible = False
        '
        'SpareNameColumn
        '
        Me.SpareNameColumn.HeaderText = "Name"
        Me.SpareNameColumn.Name = "DataGridViewTextBoxColumn1"
        Me.SpareNameColumn.ReadOnly = True
        Me.SpareNameColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SpareNameColumn.Width = 80
        '
        'SpareReplacementColumn
        '
        Me.SpareReplacementColumn.HeaderText = "Clean Policies"
        Me.SpareReplacementColumn.Name = "DataGridViewTextBoxColumn2"
        Me.SpareReplacementColumn.ReadOnly = True
        Me.SpareReplacementColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SpareReplacementColumn.Width = 150
        '
        'SpareHiddenKeyColumn
        '
        Me.SpareHiddenKeyColumn.HeaderText = "Paired Field"
        Me.SpareHiddenKeyColumn.Name = "DataGridViewTextBoxColumn3"
        Me.SpareHiddenKeyColumn.ReadOnly = True
        Me.SpareHiddenKeyColumn.Visible = False
        Me.SpareHiddenKeyColumn.Width = 80
        '
        'CleanPseudoWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.OptionDropdown)
        Me.Controls.Add(Me.LayerFieldDropdown)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "CleanPseudoWizard"
        Me.Text = "Clean Roads network dataset"
        Me.MainWizard.ResumeLayout(False)
        Me.ResultPage.ResumeLayout(False)
        Me.ResultPage.PerformLayout()
        Me.SelectionPage.ResumeLayout(False)
        Me.FieldPage.ResumeLayout(False)
        CType(Me.FieldGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents ResultPage As ETwizard.WizardPage
    Friend WithEvents SelectionPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents LayerCombo As System.Windows.Forms.ComboBox
    Public WithEvents ResultShapeLabel As System.Windows.Forms.Label
    Public WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents FieldPage As ETwizard.WizardPage
    Friend WithEvents FieldGrid As System.Windows.Forms.DataGridView
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents RemoveFieldButton As System.Windows.Forms.Button
    Public WithEvents AddFieldButton As System.Windows.Forms.Button
    Public WithEvents SelectedFieldsList As System.Windows.Forms.ListBox
    Public WithEvents AvailableFieldsList As System.Windows.Forms.ListBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OptionDropdown As System.Windows.Forms.ListBox
    Friend WithEvents SpareNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SpareReplacementColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SpareHiddenKeyColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LayerFieldDropdown As System.Windows.Forms.ListBox
    Friend WithEvents GridFieldNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GridReplacementColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GridHiddenKeyColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
