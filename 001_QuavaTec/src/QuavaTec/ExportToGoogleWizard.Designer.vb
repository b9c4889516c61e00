Namespace QuavaTec
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Class ExportToGoogleWizard
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportToGoogleWizard))
            Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
            Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
            Me.SaveDialog = New System.Windows.Forms.SaveFileDialog()
            Me.LayerDataset = New System.Data.DataSet()
            Me.LayersTable = New System.Data.DataTable()
            Me.LayerColumn = New System.Data.DataColumn()
            Me.NameColumn = New System.Data.DataColumn()
            Me.TranspColumn = New System.Data.DataColumn()
            Me.ZFromColumn = New System.Data.DataColumn()
            Me.ZValueColumn = New System.Data.DataColumn()
            Me.ZUnitsColumn = New System.Data.DataColumn()
            Me.AltitudeColumn = New System.Data.DataColumn()
            Me.ExtrudeColumn = New System.Data.DataColumn()
            Me.SymbolColumn = New System.Data.DataColumn()
            Me.ScaleColumn = New System.Data.DataColumn()
            Me.LabelColumn = New System.Data.DataColumn()
            Me.OptionsList = New System.Windows.Forms.ListBox()
            Me.SymbolsList = New System.Windows.Forms.ListView()
            Me.SymbolImages = New System.Windows.Forms.ImageList(Me.components)
            Me.MainWizard = New ETwizard.Wizard()
            Me.FirstPage = New ETwizard.WizardPage()
            Me.cmdResultShape = New System.Windows.Forms.Button()
            Me.txtResult = New System.Windows.Forms.TextBox()
            Me.PrecisionTextBox = New System.Windows.Forms.TextBox()
            Me.PrecisionLabel = New System.Windows.Forms.Label()
            Me.OptionsGroup = New System.Windows.Forms.GroupBox()
            Me.VisibleOption = New System.Windows.Forms.RadioButton()
            Me.SelectedOption = New System.Windows.Forms.RadioButton()
            Me.DefaultOption = New System.Windows.Forms.RadioButton()
            Me.AllOption = New System.Windows.Forms.RadioButton()
            Me.NameTextBox = New System.Windows.Forms.TextBox()
            Me.DescriptionTextBox = New System.Windows.Forms.TextBox()
            Me.labS2 = New System.Windows.Forms.Label()
            Me.labS1 = New System.Windows.Forms.Label()
            Me.labS0 = New System.Windows.Forms.Label()
            Me.SecondPage = New ETwizard.WizardPage()
            Me.HelpPanel = New System.Windows.Forms.Panel()
            Me.HelpLabel = New System.Windows.Forms.Label()
            Me.ResultGrid = New System.Windows.Forms.DataGridView()
            Me.LayerGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.NameGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.TranspGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.ZFromGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.ZValueGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.ZUnitsGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.AltitudeGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.ExtrudeGridColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
            Me.LabelGridColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
            Me.SymbolGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.ScaleGridColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
            CType(Me.LayersTable, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.MainWizard.SuspendLayout()
            Me.FirstPage.SuspendLayout()
            Me.OptionsGroup.SuspendLayout()
            Me.SecondPage.SuspendLayout()
            Me.HelpPanel.SuspendLayout()
            CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'LayerDataset
            '
            Me.LayerDataset.DataSetName = g_oMsg.getMessage("toGoogleWizard7")
            Me.LayerDataset.Tables.AddRange(New System.Data.DataTable() {Me.LayersTable})
            '
            'LayersTable
            '
            Me.LayersTable.Columns.AddRange(New System.Data.DataColumn() {Me.LayerColumn, Me.NameColumn, Me.TranspColumn, Me.ZFromColumn, Me.ZValueColumn, Me.ZUnitsColumn, Me.AltitudeColumn, Me.ExtrudeColumn, Me.SymbolColumn, Me.ScaleColumn, Me.LabelColumn})
            Me.LayersTable.TableName = g_oMsg.getMessage("toGoogleWizard8")
            '
            'LayerColumn
            '
            Me.LayerColumn.ColumnName = g_oMsg.getMessage("toGoogleWizard2") 'Layer
            '
            'NameColumn
            '
            Me.NameColumn.Caption = g_oMsg.getMessage("name") 'Name
            Me.NameColumn.ColumnName = g_oMsg.getMessage("toGoogleWizard3") 'cName
            '
            'TranspColumn
            '
            Me.TranspColumn.Caption = g_oMsg.getMessage("ETGeoKMLCommon117") 'Transp
            Me.TranspColumn.ColumnName = g_oMsg.getMessage("ETGeoKMLCommon117")
            Me.TranspColumn.DataType = GetType(Short)
            Me.TranspColumn.DefaultValue = CType(0, Short)
            '
            'ZFromColumn
            '
            Me.ZFromColumn.Caption = g_oMsg.getMessage("toGoogleWizard4") 'Z From
            Me.ZFromColumn.ColumnName = g_oMsg.getMessage("toGoogleWizard5") 'ZFrom
            '
            'ZValueColumn
            '
            Me.ZValueColumn.Caption = g_oMsg.getMessage("toGoogleWizard6")
            Me.ZValueColumn.ColumnName = g_oMsg.getMessage("toGoogleWizard6") 'ZValue
            '
            'ZUnitsColumn
            '
            Me.ZUnitsColumn.Caption = g_oMsg.getMessage("label73")
            Me.ZUnitsColumn.ColumnName = g_oMsg.getMessage("label73") 'ZUnits
            '
            'AltitudeColumn
            '
            Me.AltitudeColumn.Caption = g_oMsg.getMessage("toGoogleWizard9")
            Me.AltitudeColumn.ColumnName = g_oMsg.getMessage("toGoogleWizard9") 'Altitude
            '
            'ExtrudeColumn
            '
            Me.ExtrudeColumn.Caption = g_oMsg.getMessage("toGoogleWizard10")
            Me.ExtrudeColumn.ColumnName = g_oMsg.getMessage("toGoogleWizard10") 'Extrude
            Me.ExtrudeColumn.DataType = GetType(Boolean)
            Me.ExtrudeColumn.DefaultValue = False
            '
            'SymbolColumn
            '
            Me.SymbolColumn.Caption = g_oMsg.getMessage("toGoogleWizard11")
            Me.SymbolColumn.ColumnName = g_oMsg.getMessage("toGoogleWizard11") 'Symbol
            '
            'ScaleColumn
            '
            Me.ScaleColumn.Caption = g_oMsg.getMessage("toGoogleWizard12")
            Me.ScaleColumn.ColumnName = g_oMsg.getMessage("toGoogleWizard12") 'cScale
            Me.ScaleColumn.DataType = GetType(Double)
            Me.ScaleColumn.DefaultValue = 0.8
            '
            'LabelColumn
            '
            Me.LabelColumn.Caption = g_oMsg.getMessage("vb6112")
            Me.LabelColumn.ColumnName = g_oMsg.getMessage("vb6112") 'Label
            Me.LabelColumn.DataType = GetType(Boolean)
            Me.LabelColumn.DefaultValue = False
            '
            'OptionsList
            '
            Me.OptionsList.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont1"), 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.OptionsList.FormattingEnabled = True
            Me.OptionsList.ItemHeight = 12
            Me.OptionsList.Location = New System.Drawing.Point(86, 1)
            Me.OptionsList.Name = g_oMsg.getMessage("vb611")
            Me.OptionsList.Size = New System.Drawing.Size(49, 16)
            Me.OptionsList.TabIndex = 21
            Me.OptionsList.Visible = False
            '
            'SymbolsList
            '
            Me.SymbolsList.FullRowSelect = True
            Me.SymbolsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
            Me.SymbolsList.Location = New System.Drawing.Point(474, 214)
            Me.SymbolsList.MultiSelect = False
            Me.SymbolsList.Name = g_oMsg.getMessage("toGoogleWizard13")
            Me.SymbolsList.Size = New System.Drawing.Size(80, 80)
            Me.SymbolsList.SmallImageList = Me.SymbolImages
            Me.SymbolsList.TabIndex = 22
            Me.SymbolsList.UseCompatibleStateImageBehavior = False
            Me.SymbolsList.View = System.Windows.Forms.View.Details
            Me.SymbolsList.Visible = False
            '
            'SymbolImages
            '
            Me.SymbolImages.ImageStream = CType(resources.GetObject(g_oMsg.getMessage("commonImgStream")), System.Windows.Forms.ImageListStreamer)
            Me.SymbolImages.TransparentColor = System.Drawing.Color.Transparent
            Me.SymbolImages.Images.SetKeyName(0, g_oMsg.getMessage("ETGeoKMLCommon102"))
            Me.SymbolImages.Images.SetKeyName(1, g_oMsg.getMessage("ETGeoKMLCommon103"))
            Me.SymbolImages.Images.SetKeyName(2, g_oMsg.getMessage("ETGeoKMLCommon104"))
            Me.SymbolImages.Images.SetKeyName(3, g_oMsg.getMessage("ETGeoKMLCommon105"))
            Me.SymbolImages.Images.SetKeyName(4, g_oMsg.getMessage("ETGeoKMLCommon106"))
            Me.SymbolImages.Images.SetKeyName(5, g_oMsg.getMessage("ETGeoKMLCommon107"))
            Me.SymbolImages.Images.SetKeyName(6, g_oMsg.getMessage("ETGeoKMLCommon108"))
            Me.SymbolImages.Images.SetKeyName(7, g_oMsg.getMessage("ETGeoKMLCommon109"))
            Me.SymbolImages.Images.SetKeyName(8, g_oMsg.getMessage("ETGeoKMLCommon110"))
            Me.SymbolImages.Images.SetKeyName(9, g_oMsg.getMessage("ETGeoKMLCommon111"))
            Me.SymbolImages.Images.SetKeyName(10, g_oMsg.getMessage("ETGeoKMLCommon112"))
            Me.SymbolImages.Images.SetKeyName(11, g_oMsg.getMessage("ETGeoKMLCommon113"))
            '
            'MainWizard
            '
            Me.MainWizard.Controls.Add(Me.FirstPage)
            Me.MainWizard.Controls.Add(Me.SecondPage)
            Me.MainWizard.HelpTitle = g_oMsg.getMessage("toGoogleWizard1")
            Me.MainWizard.Location = New System.Drawing.Point(9, 12)
            Me.MainWizard.MaximumSize = New System.Drawing.Size(680, 290)
            Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
            Me.MainWizard.Name = g_oMsg.getMessage("vb618")
            Me.MainWizard.Pages.Add(Me.FirstPage)
            Me.MainWizard.Pages.Add(Me.SecondPage)
            Me.MainWizard.Size = New System.Drawing.Size(680, 290)
            Me.MainWizard.StartItemIndex = 0
            Me.MainWizard.TabIndex = 0
            '
            'FirstPage
            '
            Me.FirstPage.BackEnabled = True
            Me.FirstPage.Controls.Add(Me.cmdResultShape)
            Me.FirstPage.Controls.Add(Me.txtResult)
            Me.FirstPage.Controls.Add(Me.PrecisionTextBox)
            Me.FirstPage.Controls.Add(Me.PrecisionLabel)
            Me.FirstPage.Controls.Add(Me.OptionsGroup)
            Me.FirstPage.Controls.Add(Me.NameTextBox)
            Me.FirstPage.Controls.Add(Me.DescriptionTextBox)
            Me.FirstPage.Controls.Add(Me.labS2)
            Me.FirstPage.Controls.Add(Me.labS1)
            Me.FirstPage.Controls.Add(Me.labS0)
            Me.FirstPage.FinishEnabled = False
            Me.FirstPage.HelpText = g_oMsg.getMessage("toGoogleWizard14")
            Me.FirstPage.Location = New System.Drawing.Point(0, 50)
            Me.FirstPage.Name = g_oMsg.getMessage("vb620")
            Me.FirstPage.NextEnabled = False
            Me.FirstPage.Size = New System.Drawing.Size(285, 200)
            Me.FirstPage.TabIndex = 21
            Me.FirstPage.TabStop = False
            '
            'cmdResultShape
            '
            Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
            Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
            Me.cmdResultShape.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont"), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
            Me.cmdResultShape.Image = CType(resources.GetObject(g_oMsg.getMessage("commonResizeImage")), System.Drawing.Image)
            Me.cmdResultShape.Location = New System.Drawing.Point(241, 107)
            Me.cmdResultShape.Name = g_oMsg.getMessage("vb1110")
            Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
            Me.cmdResultShape.TabIndex = 19
            Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
            Me.cmdResultShape.UseVisualStyleBackColor = False
            '
            'txtResult
            '
            Me.txtResult.AcceptsReturn = True
            Me.txtResult.BackColor = System.Drawing.SystemColors.Window
            Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.txtResult.Enabled = False
            Me.txtResult.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont"), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
            Me.txtResult.Location = New System.Drawing.Point(15, 108)
            Me.txtResult.MaxLength = 0
            Me.txtResult.Name = g_oMsg.getMessage("vb1111")
            Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.txtResult.Size = New System.Drawing.Size(220, 20)
            Me.txtResult.TabIndex = 18
            '
            'PrecisionTextBox
            '
            Me.PrecisionTextBox.Location = New System.Drawing.Point(253, 174)
            Me.PrecisionTextBox.Name = g_oMsg.getMessage("toGoogleWizard15")
            Me.PrecisionTextBox.Size = New System.Drawing.Size(22, 20)
            Me.PrecisionTextBox.TabIndex = 41
            Me.PrecisionTextBox.Text = g_oMsg.getMessage("commonMarginValue08")
            '
            'PrecisionLabel
            '
            Me.PrecisionLabel.AutoSize = True
            Me.PrecisionLabel.Location = New System.Drawing.Point(12, 178)
            Me.PrecisionLabel.Name = g_oMsg.getMessage("toGoogleWizard16")
            Me.PrecisionLabel.Size = New System.Drawing.Size(235, 13)
            Me.PrecisionLabel.TabIndex = 40
            Me.PrecisionLabel.Text = g_oMsg.getMessage("toGoogleWizard17")
            '
            'OptionsGroup
            '
            Me.OptionsGroup.Controls.Add(Me.VisibleOption)
            Me.OptionsGroup.Controls.Add(Me.SelectedOption)
            Me.OptionsGroup.Controls.Add(Me.DefaultOption)
            Me.OptionsGroup.Controls.Add(Me.AllOption)
            Me.OptionsGroup.Location = New System.Drawing.Point(6, 130)
            Me.OptionsGroup.Name = g_oMsg.getMessage("toGoogleWizard18")
            Me.OptionsGroup.Size = New System.Drawing.Size(273, 38)
            Me.OptionsGroup.TabIndex = 39
            Me.OptionsGroup.TabStop = False
            Me.OptionsGroup.Text = g_oMsg.getMessage("toGoogleWizard19")
            '
            'VisibleOption
            '
            Me.VisibleOption.AutoSize = True
            Me.VisibleOption.Location = New System.Drawing.Point(205, 17)
            Me.VisibleOption.Name = g_oMsg.getMessage("toGoogleWizard20")
            Me.VisibleOption.Size = New System.Drawing.Size(55, 17)
            Me.VisibleOption.TabIndex = 4
            Me.VisibleOption.Text = g_oMsg.getMessage("toGoogleWizard21")
            Me.VisibleOption.UseVisualStyleBackColor = True
            '
            'SelectedOption
            '
            Me.SelectedOption.AutoSize = True
            Me.SelectedOption.Location = New System.Drawing.Point(129, 17)
            Me.SelectedOption.Name = g_oMsg.getMessage("toGoogleWizard22")
            Me.SelectedOption.Size = New System.Drawing.Size(69, 17)
            Me.SelectedOption.TabIndex = 3
            Me.SelectedOption.Text = g_oMsg.getMessage("toGoogleWizard23")
            Me.SelectedOption.UseVisualStyleBackColor = True
            '
            'DefaultOption
            '
            Me.DefaultOption.AutoSize = True
            Me.DefaultOption.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont1"), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.DefaultOption.Location = New System.Drawing.Point(54, 17)
            Me.DefaultOption.Name = g_oMsg.getMessage("toGoogleWizard24")
            Me.DefaultOption.Size = New System.Drawing.Size(69, 17)
            Me.DefaultOption.TabIndex = 2
            Me.DefaultOption.Text = g_oMsg.getMessage("toGoogleWizard25")
            Me.DefaultOption.UseVisualStyleBackColor = True
            '
            'AllOption
            '
            Me.AllOption.AutoSize = True
            Me.AllOption.Checked = True
            Me.AllOption.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont1"), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.AllOption.Location = New System.Drawing.Point(12, 17)
            Me.AllOption.Name = g_oMsg.getMessage("toGoogleWizard26")
            Me.AllOption.Size = New System.Drawing.Size(36, 17)
            Me.AllOption.TabIndex = 0
            Me.AllOption.TabStop = True
            Me.AllOption.Text = g_oMsg.getMessage("all")
            Me.AllOption.UseVisualStyleBackColor = True
            '
            'NameTextBox
            '
            Me.NameTextBox.Location = New System.Drawing.Point(15, 28)
            Me.NameTextBox.Name = g_oMsg.getMessage("toGoogleWizard27")
            Me.NameTextBox.Size = New System.Drawing.Size(251, 20)
            Me.NameTextBox.TabIndex = 31
            '
            'DescriptionTextBox
            '
            Me.DescriptionTextBox.Location = New System.Drawing.Point(15, 68)
            Me.DescriptionTextBox.Name = g_oMsg.getMessage("toGoogleWizard28")
            Me.DescriptionTextBox.Size = New System.Drawing.Size(251, 20)
            Me.DescriptionTextBox.TabIndex = 28
            '
            'labS2
            '
            Me.labS2.BackColor = System.Drawing.SystemColors.Control
            Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
            Me.labS2.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont"), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
            Me.labS2.Location = New System.Drawing.Point(12, 92)
            Me.labS2.Name = g_oMsg.getMessage("commonLabs2")
            Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.labS2.Size = New System.Drawing.Size(254, 17)
            Me.labS2.TabIndex = 20
            Me.labS2.Text = g_oMsg.getMessage("toGoogleWizard29")
            '
            'labS1
            '
            Me.labS1.BackColor = System.Drawing.SystemColors.Control
            Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
            Me.labS1.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont"), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
            Me.labS1.Location = New System.Drawing.Point(12, 52)
            Me.labS1.Name = g_oMsg.getMessage("commonLabs1")
            Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.labS1.Size = New System.Drawing.Size(254, 17)
            Me.labS1.TabIndex = 16
            Me.labS1.Text = g_oMsg.getMessage("toGoogleWizard30")
            '
            'labS0
            '
            Me.labS0.BackColor = System.Drawing.SystemColors.Control
            Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
            Me.labS0.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont"), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
            Me.labS0.Location = New System.Drawing.Point(12, 12)
            Me.labS0.Name = g_oMsg.getMessage("commonLabs0")
            Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.labS0.Size = New System.Drawing.Size(254, 17)
            Me.labS0.TabIndex = 15
            Me.labS0.Text = g_oMsg.getMessage("toGoogleWizard31")
            '
            'SecondPage
            '
            Me.SecondPage.BackEnabled = True
            Me.SecondPage.Controls.Add(Me.HelpPanel)
            Me.SecondPage.Controls.Add(Me.ResultGrid)
            Me.SecondPage.FinishEnabled = False
            Me.SecondPage.HelpText = "Type the directory for the attachments, assign a KML Name and Description for th" &
        "e map document, and click Next to specify options."
            Me.SecondPage.Location = New System.Drawing.Point(0, 50)
            Me.SecondPage.Name = g_oMsg.getMessage("vb8612")
            Me.SecondPage.NextEnabled = False
            Me.SecondPage.Size = New System.Drawing.Size(285, 200)
            Me.SecondPage.TabIndex = 22
            Me.SecondPage.TabStop = False
            '
            'HelpPanel
            '
            Me.HelpPanel.BackColor = System.Drawing.SystemColors.Info
            Me.HelpPanel.Controls.Add(Me.HelpLabel)
            Me.HelpPanel.Location = New System.Drawing.Point(5, 134)
            Me.HelpPanel.Name = g_oMsg.getMessage("vb6191")
            Me.HelpPanel.Size = New System.Drawing.Size(660, 60)
            Me.HelpPanel.TabIndex = 1
            '
            'HelpLabel
            '
            Me.HelpLabel.Location = New System.Drawing.Point(5, 5)
            Me.HelpLabel.Name = g_oMsg.getMessage("toGoogleWizard32")
            Me.HelpLabel.Size = New System.Drawing.Size(650, 50)
            Me.HelpLabel.TabIndex = 0
            '
            'ResultGrid
            '
            Me.ResultGrid.AllowUserToAddRows = False
            Me.ResultGrid.AllowUserToDeleteRows = False
            Me.ResultGrid.AllowUserToResizeColumns = False
            Me.ResultGrid.AllowUserToResizeRows = False
            Me.ResultGrid.AutoGenerateColumns = False
            Me.ResultGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
            DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
            DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
            DataGridViewCellStyle1.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont1"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
            DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
            DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
            DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
            Me.ResultGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
            Me.ResultGrid.ColumnHeadersHeight = 20
            Me.ResultGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            Me.ResultGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LayerGridColumn, Me.NameGridColumn, Me.TranspGridColumn, Me.ZFromGridColumn, Me.ZValueGridColumn, Me.ZUnitsGridColumn, Me.AltitudeGridColumn, Me.ExtrudeGridColumn, Me.LabelGridColumn, Me.SymbolGridColumn, Me.ScaleGridColumn})
            Me.ResultGrid.DataMember = g_oMsg.getMessage("toGoogleWizard8")
            Me.ResultGrid.DataSource = Me.LayerDataset
            DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
            DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
            DataGridViewCellStyle2.Font = New System.Drawing.Font(g_oMsg.getMessage("commonFont1"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
            DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
            DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
            DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
            Me.ResultGrid.DefaultCellStyle = DataGridViewCellStyle2
            Me.ResultGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
            Me.ResultGrid.Location = New System.Drawing.Point(5, 8)
            Me.ResultGrid.Margin = New System.Windows.Forms.Padding(0)
            Me.ResultGrid.MultiSelect = False
            Me.ResultGrid.Name = g_oMsg.getMessage("toGoogleWizard33")
            Me.ResultGrid.RowHeadersVisible = False
            Me.ResultGrid.RowTemplate.Height = 20
            Me.ResultGrid.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
            Me.ResultGrid.ShowRowErrors = False
            Me.ResultGrid.Size = New System.Drawing.Size(660, 122)
            Me.ResultGrid.TabIndex = 0
            Me.ResultGrid.Visible = False
            '
            'LayerGridColumn
            '
            Me.LayerGridColumn.DataPropertyName = g_oMsg.getMessage("toGoogleWizard2") 'Layer
            Me.LayerGridColumn.HeaderText = g_oMsg.getMessage("toGoogleWizard2")
            Me.LayerGridColumn.Name = g_oMsg.getMessage("toGoogleWizard34")
            Me.LayerGridColumn.ReadOnly = True
            Me.LayerGridColumn.Width = 90
            '
            'NameGridColumn
            '
            Me.NameGridColumn.DataPropertyName = g_oMsg.getMessage("toGoogleWizard3") 'cName
            Me.NameGridColumn.HeaderText = g_oMsg.getMessage("name") 'Name
            Me.NameGridColumn.Name = g_oMsg.getMessage("toGoogleWizard35")
            Me.NameGridColumn.ReadOnly = True
            Me.NameGridColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
            Me.NameGridColumn.Width = 90
            '
            'TranspGridColumn
            '
            Me.TranspGridColumn.DataPropertyName = g_oMsg.getMessage("ETGeoKMLCommon117") 'Transp
            Me.TranspGridColumn.HeaderText = g_oMsg.getMessage("ETGeoKMLCommon117")
            Me.TranspGridColumn.Name = g_oMsg.getMessage("toGoogleWizard36")
            Me.TranspGridColumn.Width = 50
            '
            'ZFromGridColumn
            '
            Me.ZFromGridColumn.DataPropertyName = g_oMsg.getMessage("toGoogleWizard5") 'ZFrom
            Me.ZFromGridColumn.HeaderText = g_oMsg.getMessage("toGoogleWizard5")
            Me.ZFromGridColumn.Name = g_oMsg.getMessage("toGoogleWizard37")
            Me.ZFromGridColumn.ReadOnly = True
            Me.ZFromGridColumn.Width = 45
            '
            'ZValueGridColumn
            '
            Me.ZValueGridColumn.DataPropertyName = g_oMsg.getMessage("toGoogleWizard6") 'ZValue
            Me.ZValueGridColumn.HeaderText = g_oMsg.getMessage("toGoogleWizard6")
            Me.ZValueGridColumn.Name = g_oMsg.getMessage("toGoogleWizard38")
            Me.ZValueGridColumn.Width = 80
            '
            'ZUnitsGridColumn
            '
            Me.ZUnitsGridColumn.DataPropertyName = g_oMsg.getMessage("label73") 'ZUnits
            Me.ZUnitsGridColumn.HeaderText = g_oMsg.getMessage("label73")
            Me.ZUnitsGridColumn.Name = g_oMsg.getMessage("toGoogleWizard39")
            Me.ZUnitsGridColumn.ReadOnly = True
            Me.ZUnitsGridColumn.Width = 45
            '
            'AltitudeGridColumn
            '
            Me.AltitudeGridColumn.DataPropertyName = g_oMsg.getMessage("toGoogleWizard9") 'Altitude
            Me.AltitudeGridColumn.HeaderText = g_oMsg.getMessage("toGoogleWizard9")
            Me.AltitudeGridColumn.Name = g_oMsg.getMessage("toGoogleWizard40")
            Me.AltitudeGridColumn.ReadOnly = True
            Me.AltitudeGridColumn.Width = 50
            '
            'ExtrudeGridColumn
            '
            Me.ExtrudeGridColumn.DataPropertyName = g_oMsg.getMessage("toGoogleWizard10") 'Extrude
            Me.ExtrudeGridColumn.HeaderText = g_oMsg.getMessage("toGoogleWizard10")
            Me.ExtrudeGridColumn.Name = g_oMsg.getMessage("toGoogleWizard41")
            Me.ExtrudeGridColumn.Width = 50
            '
            'LabelGridColumn
            '
            Me.LabelGridColumn.DataPropertyName = g_oMsg.getMessage("vb6112") 'Label
            Me.LabelGridColumn.HeaderText = g_oMsg.getMessage("vb6112")
            Me.LabelGridColumn.Name = g_oMsg.getMessage("toGoogleWizard42")
            Me.LabelGridColumn.Width = 40
            '
            'SymbolGridColumn
            '
            Me.SymbolGridColumn.DataPropertyName = g_oMsg.getMessage("toGoogleWizard11") 'Symbol
            Me.SymbolGridColumn.HeaderText = g_oMsg.getMessage("toGoogleWizard11")
            Me.SymbolGridColumn.Name = g_oMsg.getMessage("toGoogleWizard43")
            Me.SymbolGridColumn.ReadOnly = True
            Me.SymbolGridColumn.Width = 70
            '
            'ScaleGridColumn
            '
            Me.ScaleGridColumn.DataPropertyName = g_oMsg.getMessage("toGoogleWizard12") 'Scale
            Me.ScaleGridColumn.HeaderText = g_oMsg.getMessage("aboutDialog8")
            Me.ScaleGridColumn.Name = g_oMsg.getMessage("toGoogleWizard44")
            Me.ScaleGridColumn.Width = 40
            '
            'ExportToGoogleWizard
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(694, 308)
            Me.Controls.Add(Me.SymbolsList)
            Me.Controls.Add(Me.OptionsList)
            Me.Controls.Add(Me.MainWizard)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.KeyPreview = True
            Me.MaximumSize = New System.Drawing.Size(700, 340)
            Me.MinimumSize = New System.Drawing.Size(700, 340)
            Me.Name = g_oMsg.getMessage("toGoogleWizard45")
            Me.ShowInTaskbar = False
            Me.Text = g_oMsg.getMessage("toGoogleWizard46")
            CType(Me.LayerDataset, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.LayersTable, System.ComponentModel.ISupportInitialize).EndInit()
            Me.MainWizard.ResumeLayout(False)
            Me.FirstPage.ResumeLayout(False)
            Me.FirstPage.PerformLayout()
            Me.OptionsGroup.ResumeLayout(False)
            Me.OptionsGroup.PerformLayout()
            Me.SecondPage.ResumeLayout(False)
            Me.HelpPanel.ResumeLayout(False)
            CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents MainWizard As ETwizard.Wizard
        Friend WithEvents FirstPage As ETwizard.WizardPage
        Public WithEvents cmdResultShape As System.Windows.Forms.Button
        Public WithEvents txtResult As System.Windows.Forms.TextBox
        Public WithEvents labS1 As System.Windows.Forms.Label
        Public WithEvents labS0 As System.Windows.Forms.Label
        Public WithEvents labS2 As System.Windows.Forms.Label
        Friend WithEvents DescriptionTextBox As System.Windows.Forms.TextBox
        Friend WithEvents NameTextBox As System.Windows.Forms.TextBox
        Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
        Friend WithEvents OptionsGroup As System.Windows.Forms.GroupBox
        Friend WithEvents VisibleOption As System.Windows.Forms.RadioButton
        Friend WithEvents SelectedOption As System.Windows.Forms.RadioButton
        Friend WithEvents DefaultOption As System.Windows.Forms.RadioButton
        Friend WithEvents AllOption As System.Windows.Forms.RadioButton
        Friend WithEvents PrecisionTextBox As System.Windows.Forms.TextBox
        Friend WithEvents PrecisionLabel As System.Windows.Forms.Label
        Friend WithEvents SecondPage As ETwizard.WizardPage
        Friend WithEvents LayerDataset As System.Data.DataSet
        Friend WithEvents LayersTable As System.Data.DataTable
        Friend WithEvents LayerColumn As System.Data.DataColumn
        Friend WithEvents NameColumn As System.Data.DataColumn
        Friend WithEvents TranspColumn As System.Data.DataColumn
        Friend WithEvents ZFromColumn As System.Data.DataColumn
        Friend WithEvents ZValueColumn As System.Data.DataColumn
        Friend WithEvents ZUnitsColumn As System.Data.DataColumn
        Friend WithEvents AltitudeColumn As System.Data.DataColumn
        Friend WithEvents ResultGrid As System.Windows.Forms.DataGridView
        Friend WithEvents OptionsList As System.Windows.Forms.ListBox
        Friend WithEvents ExtrudeColumn As System.Data.DataColumn
        Friend WithEvents SymbolColumn As System.Data.DataColumn
        Friend WithEvents ScaleColumn As System.Data.DataColumn
        Friend WithEvents LabelColumn As System.Data.DataColumn
        Friend WithEvents SymbolsList As System.Windows.Forms.ListView
        Friend WithEvents SymbolImages As System.Windows.Forms.ImageList
        Friend WithEvents HelpPanel As System.Windows.Forms.Panel
        Friend WithEvents HelpLabel As System.Windows.Forms.Label
        Friend WithEvents LayerGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents NameGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents TranspGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ZFromGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ZValueGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ZUnitsGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents AltitudeGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ExtrudeGridColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
        Friend WithEvents LabelGridColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
        Friend WithEvents SymbolGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ScaleGridColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    End Class
End Namespace
