Namespace QuavaTec
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenerateWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GenerateWizard))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.MainWizard = New ETwizard.Wizard
        Me.SourcePage = New ETwizard.WizardPage
        Me.PreviewButton = New System.Windows.Forms.Button
        Me.CloseCheck = New System.Windows.Forms.CheckBox
        Me.SourceGroup = New System.Windows.Forms.GroupBox
        Me.BrowseReferenceButton = New System.Windows.Forms.Button
        Me.ReferenceLabel = New System.Windows.Forms.Label
        Me.TypeCombo = New System.Windows.Forms.ComboBox
        Me.labS2 = New System.Windows.Forms.Label
        Me.cmdSource = New System.Windows.Forms.Button
        Me.txtSource = New System.Windows.Forms.TextBox
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.FieldsPage = New ETwizard.WizardPage
        Me.AttachCheck = New System.Windows.Forms.CheckBox
        Me.labFields = New System.Windows.Forms.Label
        Me.FieldGrid = New System.Windows.Forms.DataGridView
        Me.FirstGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SecondGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HiddenGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.OptionsList = New System.Windows.Forms.ListBox
        Me.FieldsList = New System.Windows.Forms.ListBox
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.OptionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.LengthColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ScaleColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.MainWizard.SuspendLayout()
        Me.SourcePage.SuspendLayout()
        Me.SourceGroup.SuspendLayout()
        Me.FieldsPage.SuspendLayout()
        CType(Me.FieldGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.SourcePage)
        Me.MainWizard.Controls.Add(Me.FieldsPage)
        Me.MainWizard.HelpTitle = "Genera rid"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "MainWizard"
        Me.MainWizard.Pages.Add(Me.SourcePage)
        Me.MainWizard.Pages.Add(Me.FieldsPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'SourcePage
        '
        Me.SourcePage.BackEnabled = True
        Me.SourcePage.Controls.Add(Me.PreviewButton)
        Me.SourcePage.Controls.Add(Me.CloseCheck)
        Me.SourcePage.Controls.Add(Me.SourceGroup)
        Me.SourcePage.Controls.Add(Me.TypeCombo)
        Me.SourcePage.Controls.Add(Me.labS2)
        Me.SourcePage.Controls.Add(Me.cmdSource)
        Me.SourcePage.Controls.Add(Me.txtSource)
        Me.SourcePage.Controls.Add(Me.cmdResultShape)
        Me.SourcePage.Controls.Add(Me.txtResult)
        Me.SourcePage.Controls.Add(Me.labS1)
        Me.SourcePage.Controls.Add(Me.labS0)
        Me.SourcePage.FinishEnabled = True
        Me.SourcePage.HelpText = "Vlg kildeatlas og sti for prsentation af features med max. 100 koordinatsst."
        Me.SourcePage.Location = New System.Drawing.Point(0, 50)
        Me.SourcePage.Name = "SourcePage"
        Me.SourcePage.NextEnabled = False
        Me.SourcePage.Size = New System.Drawing.Size(285, 200)
        Me.SourcePage.TabIndex = 21
        Me.SourcePage.TabStop = False
        '
        'PreviewButton
        '
        Me.PreviewButton.Enabled = False
        Me.PreviewButton.Location = New System.Drawing.Point(226, 29)
        Me.PreviewButton.Name = "PreviewButton"
        Me.PreviewButton.Size = New System.Drawing.Size(53, 21)
        Me.PreviewButton.TabIndex = 34
        Me.PreviewButton.Text = "Vis"
        Me.PreviewButton.UseVisualStyleBackColor = True
        '
        'CloseCheck
        '
        Me.CloseCheck.AutoSize = True
        Me.CloseCheck.Location = New System.Drawing.Point(127, 73)
        Me.CloseCheck.Name = "CloseCheck"
        Me.CloseCheck.Size = New System.Drawing.Size(90, 17)
        Me.CloseCheck.TabIndex = 33
        Me.CloseCheck.Text = "Luk lukkede geometrityper"
        Me.CloseCheck.UseVisualStyleBackColor = True
        Me.CloseCheck.Visible = False
        '
        'SourceGroup
        '
        Me.SourceGroup.Controls.Add(Me.BrowseReferenceButton)
        Me.SourceGroup.Controls.Add(Me.ReferenceLabel)
        Me.SourceGroup.Location = New System.Drawing.Point(6, 96)
        Me.SourceGroup.Name = "SourceGroup"
        Me.SourceGroup.Size = New System.Drawing.Size(273, 55)
        Me.SourceGroup.TabIndex = 32
        Me.SourceGroup.TabStop = False
        Me.SourceGroup.Text = "Aktuel udstrningsreference"
        Me.SourceGroup.Visible = False
        '
        'BrowseReferenceButton
        '
        Me.BrowseReferenceButton.Location = New System.Drawing.Point(10, 31)
        Me.BrowseReferenceButton.Name = "BrowseReferenceButton"
        Me.BrowseReferenceButton.Size = New System.Drawing.Size(249, 20)
        Me.BrowseReferenceButton.TabIndex = 1
        Me.BrowseReferenceButton.Text = "Skift reference"
        Me.BrowseReferenceButton.UseVisualStyleBackColor = True
        '
        'ReferenceLabel
        '
        Me.ReferenceLabel.AutoSize = True
        Me.ReferenceLabel.Location = New System.Drawing.Point(7, 16)
        Me.ReferenceLabel.Name = "ReferenceLabel"
        Me.ReferenceLabel.Size = New System.Drawing.Size(41, 13)
        Me.ReferenceLabel.TabIndex = 0
        Me.ReferenceLabel.Text = "Label1"
        '
        'TypeCombo
        '
        Me.TypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeCombo.FormattingEnabled = True
        Me.TypeCombo.Location = New System.Drawing.Point(15, 71)
        Me.TypeCombo.Name = "TypeCombo"
        Me.TypeCombo.Size = New System.Drawing.Size(106, 21)
        Me.TypeCombo.TabIndex = 31
        Me.TypeCombo.Visible = False
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(15, 157)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(254, 17)
        Me.labS2.TabIndex = 30
        Me.labS2.Text = "Vlg linjetypen for features med attributter"
        Me.labS2.Visible = False
        '
        'cmdSource
        '
        Me.cmdSource.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSource.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSource.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSource.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSource.Image = CType(resources.GetObject("cmdSource.Image"), System.Drawing.Image)
        Me.cmdSource.Location = New System.Drawing.Point(189, 29)
        Me.cmdSource.Name = "cmdSource"
        Me.cmdSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSource.Size = New System.Drawing.Size(25, 21)
        Me.cmdSource.TabIndex = 29
        Me.cmdSource.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdSource.UseVisualStyleBackColor = False
        '
        'txtSource
        '
        Me.txtSource.AcceptsReturn = True
        Me.txtSource.BackColor = System.Drawing.SystemColors.Window
        Me.txtSource.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSource.Enabled = False
        Me.txtSource.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSource.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSource.Location = New System.Drawing.Point(15, 29)
        Me.txtSource.MaxLength = 0
        Me.txtSource.Name = "txtSource"
        Me.txtSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSource.Size = New System.Drawing.Size(168, 20)
        Me.txtSource.TabIndex = 28
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 173)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 27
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
        Me.txtResult.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(15, 174)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(223, 20)
        Me.txtResult.TabIndex = 26
        Me.txtResult.Visible = False
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(15, 55)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 24
        Me.labS1.Text = "Vlg geometritypen for de genererede objekter"
        Me.labS1.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(15, 13)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(213, 17)
        Me.labS0.TabIndex = 23
        Me.labS0.Text = "Vlg excel-arkets navn og sti"
        '
        'FieldsPage
        '
        Me.FieldsPage.BackEnabled = True
        Me.FieldsPage.Controls.Add(Me.AttachCheck)
        Me.FieldsPage.Controls.Add(Me.labFields)
        Me.FieldsPage.Controls.Add(Me.FieldGrid)
        Me.FieldsPage.FinishEnabled = False
        Me.FieldsPage.HelpText = "Indtast alle ndvendige informationer for at kre Skab rid"
        Me.FieldsPage.Location = New System.Drawing.Point(0, 50)
        Me.FieldsPage.Name = "FieldsPage"
        Me.FieldsPage.NextEnabled = False
        Me.FieldsPage.Size = New System.Drawing.Size(285, 200)
        Me.FieldsPage.TabIndex = 24
        Me.FieldsPage.TabStop = False
        '
        'AttachCheck
        '
        Me.AttachCheck.AutoSize = True
        Me.AttachCheck.Location = New System.Drawing.Point(9, 14)
        Me.AttachCheck.Name = "AttachCheck"
        Me.AttachCheck.Size = New System.Drawing.Size(158, 17)
        Me.AttachCheck.TabIndex = 22
        Me.AttachCheck.Text = "Attributter"
        Me.AttachCheck.UseVisualStyleBackColor = True
        '
        'labFields
        '
        Me.labFields.BackColor = System.Drawing.SystemColors.Control
        Me.labFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.labFields.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labFields.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labFields.Location = New System.Drawing.Point(6, 34)
        Me.labFields.Name = "labFields"
        Me.labFields.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labFields.Size = New System.Drawing.Size(264, 17)
        Me.labFields.TabIndex = 20
        Me.labFields.Text = "Udfyld informationer for alle tilfjede felter."
        Me.labFields.Visible = False
        '
        'FieldGrid
        '
        Me.FieldGrid.AllowUserToAddRows = False
        Me.FieldGrid.AllowUserToDeleteRows = False
        Me.FieldGrid.AllowUserToResizeRows = False
        Me.FieldGrid.ColumnHeadersHeight = 20
        Me.FieldGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.FieldGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NameColumn, Me.OptionColumn, Me.LengthColumn, Me.ScaleColumn})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FieldGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.FieldGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.FieldGrid.Location = New System.Drawing.Point(6, 54)
        Me.FieldGrid.MultiSelect = False
        Me.FieldGrid.Name = "FieldGrid"
        Me.FieldGrid.RowHeadersVisible = False
        Me.FieldGrid.RowTemplate.Height = 18
        Me.FieldGrid.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FieldGrid.Size = New System.Drawing.Size(273, 140)
        Me.FieldGrid.TabIndex = 21
        Me.FieldGrid.Visible = False
        '
        'FirstGridColumn
        '
        Me.FirstGridColumn.HeaderText = "txt"
        Me.FirstGridColumn.Name = "FirstGridColumn"
        Me.FirstGridColumn.ReadOnly = True
        Me.FirstGridColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.FirstGridColumn.Width = 80
        '
        'SecondGridColumn
        '
        Me.SecondGridColumn.HeaderText = "Attributvrdi"
        Me.SecondGridColumn.Name = "SecondGridColumn"
        Me.SecondGridColumn.ReadOnly = True
        Me.SecondGridColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SecondGridColumn.Width = 150
        '
        'HiddenGridColumn
        '
        Me.HiddenGridColumn.HeaderText = "mapped to"
        Me.HiddenGridColumn.Name = "HiddenGridColumn"
        Me.HiddenGridColumn.ReadOnly = True
        Me.HiddenGridColumn.Visible = False
        Me.HiddenGridColumn.Width = 80
        '
        'OptionsList
        '
        Me.OptionsList.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionsList.FormattingEnabled = True
        Me.OptionsList.ItemHeight = 12
        Me.OptionsList.Location = New System.Drawing.Point(110, 268)
        Me.OptionsList.Name = "OptionsList"
        Me.OptionsList.Size = New System.Drawing.Size(43, 16)
        Me.OptionsList.TabIndex = 22
        Me.OptionsList.Visible = False
        '
        'FieldsList
        '
        Me.FieldsList.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FieldsList.FormattingEnabled = True
        Me.FieldsList.ItemHeight = 12
        Me.FieldsList.Location = New System.Drawing.Point(110, 291)
        Me.FieldsList.Name = "FieldsList"
        Me.FieldsList.Size = New System.Drawing.Size(43, 16)
        Me.FieldsList.TabIndex = 23
        Me.FieldsList.Visible = False
        '
        'NameColumn
        '
        Me.NameColumn.HeaderText = "Column3"
        Me.NameColumn.MaxInputLength = 50
        Me.NameColumn.Name = "NameColumn"
        Me.NameColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.NameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'OptionColumn
        '
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.OptionColumn.DefaultCellStyle = DataGridViewCellStyle2
        Me.OptionColumn.HeaderText = "Typer"
        Me.OptionColumn.Name = "OptionColumn"
        Me.OptionColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.OptionColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.OptionColumn.Width = 50
        '
        'LengthColumn
        '
        Me.LengthColumn.FillWeight = 80.0!
        Me.LengthColumn.HeaderText = "Lngde"
        Me.LengthColumn.MaxInputLength = 3
        Me.LengthColumn.Name = "LengthColumn"
        Me.LengthColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.LengthColumn.Width = 50
        '
        'ScaleColumn
        '
        Me.ScaleColumn.HeaderText = "Decimaler"
        Me.ScaleColumn.MaxInputLength = 2
        Me.ScaleColumn.Name = "ScaleColumn"
        Me.ScaleColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ScaleColumn.Width = 50
        '
        'GenerateWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.OptionsList)
        Me.Controls.Add(Me.FieldsList)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "GenerateWizard"
        Me.Text = "Skab linje indenfor polygon"
        Me.MainWizard.ResumeLayout(False)
        Me.SourcePage.ResumeLayout(False)
        Me.SourcePage.PerformLayout()
        Me.SourceGroup.ResumeLayout(False)
        Me.SourceGroup.PerformLayout()
        Me.FieldsPage.ResumeLayout(False)
        Me.FieldsPage.PerformLayout()
        CType(Me.FieldGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents SourcePage As ETwizard.WizardPage
    Friend WithEvents FirstGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SecondGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HiddenGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Friend WithEvents FieldsPage As ETwizard.WizardPage
    Public WithEvents labFields As System.Windows.Forms.Label
    Friend WithEvents FieldGrid As System.Windows.Forms.DataGridView
    Friend WithEvents OptionsList As System.Windows.Forms.ListBox
    Friend WithEvents FieldsList As System.Windows.Forms.ListBox
    Friend WithEvents TypeCombo As System.Windows.Forms.ComboBox
    Public WithEvents labS2 As System.Windows.Forms.Label
    Public WithEvents cmdSource As System.Windows.Forms.Button
    Public WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents SourceGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BrowseReferenceButton As System.Windows.Forms.Button
    Friend WithEvents ReferenceLabel As System.Windows.Forms.Label
    Friend WithEvents CloseCheck As System.Windows.Forms.CheckBox
    Friend WithEvents PreviewButton As System.Windows.Forms.Button
    Friend WithEvents AttachCheck As System.Windows.Forms.CheckBox
    Friend WithEvents NameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OptionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LengthColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ScaleColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
