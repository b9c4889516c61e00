' Runs a multi-page wizard that collects settings for FeatureClassBuilder.CleanPseudoTable and
' then runs it on the chosen layer's feature class. The first page takes a layer and an output
' target; the target comes from a save dialog, which also fills _replaceTarget. The selection page
' splits the layer's fields into selected match fields and the remaining available ones. A grid on
' the field page gives each remaining field a policy and, for two policies, a partner field.
' Finish turns the lists and grid into arguments, checks the target, the class and a feature
' limit, adds the result to the focus map and shows a ResultDialog. FieldGrid_CellClick must run
' before either dropdown's click handler, because it records the cell those handlers write to.
Imports App
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Namespace QuavaTec
Public Class CleanPseudoWizard

#Region "Variables"
    ''' <summary>
    ''' Each constructor adds a weak reference to its new form, locking the shared list during the
    ''' add, so a listed form can still be collected once it is closed.
    ''' </summary>
    Shared m_forms As List(Of WeakReference) = New List(Of WeakReference)
    ''' <summary>
    ''' Filled by ApplicationHost.ShowSaveDialog in cmdResultShape_Click; its fullName becomes the
    ''' output text, and at Finish its classReplace, locationPath, baseName and locationCategory
    ''' drive the editability check.
    ''' </summary>
    Private _replaceTarget As ApplicationHost.ReplaceTarget
    ''' <summary>
    ''' Cell coordinates recorded by FieldGrid_CellClick; OptionDropdown_Click and
    ''' LayerFieldDropdown_Click write the chosen value back to this cell.
    ''' </summary>
    Private _CurrentColumn As Integer
    Private _CurrentRow As Integer
#End Region

#Region "Form Members"

    ''' <summary>
    ''' If the layer lookup returns no collection or an empty one, a message is shown and the form
    ''' closes before the combo is filled or any help text is set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        SyncLock m_forms
            m_forms.Add(New WeakReference(Me))
        End SyncLock
        ' Processes pending window messages before the designer builds the controls.
        System.Windows.Forms.Application.DoEvents()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Create a Collection object for the combobox.
        Dim oCol As New Collection

        'Add layer names to collection.
        oCol = LayerLookup.GetLayerNames("Red vial.ndt")
        'See if collection contains layers.
        If oCol Is Nothing Then
            ' The Nothing case and the empty-collection case below show the same message and close
            ' the same way.
            MsgBox(StringTable.GetString(181229), MsgBoxStyle.OkOnly, StringTable.GetString(181288))
            Me.Close()
            Exit Sub
        ElseIf oCol.Count = 0 Then
            MsgBox(StringTable.GetString(181229), MsgBoxStyle.OkOnly, StringTable.GetString(181288))
            Me.Close()
            Exit Sub
        End If

        'Populate combobox with layer names.
        For i As Integer = 1 To oCol.Count
            ' A VB Collection is 1-based, so the loop runs from 1 through Count.
            LayerCombo.Items.Add(oCol.Item(i))
        Next

        ' All three pages share one help text; EvaluateFinishCheckPage4 puts the current page's
        ' HelpText back into labDescription after a valid pairing.
        Me.ResultPage.HelpText = StringTable.GetString(266865)
        Me.SelectionPage.HelpText = Me.ResultPage.HelpText
        Me.FieldPage.HelpText = Me.ResultPage.HelpText
    End Sub

    Private Sub CleanPseudoWizard_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.F1
                Dim hWnd As Integer
                ' The window handle is narrowed to Integer for HelpLauncher; the help button below
                ' opens the same topic.
                hWnd = Me.Handle.ToInt32
                HelpLauncher.ShowHelp(hWnd, "AlistadeComprobaciones.html")
        End Select
    End Sub

    Private Sub Help_Click() Handles MainWizard.HelpClick
        Dim hWnd As Integer
        hWnd = Me.Handle.ToInt32
        HelpLauncher.ShowHelp(hWnd, "AlistadeComprobaciones.html")

    End Sub

    Private Sub OnCancel() Handles MainWizard.CancelClick
        Dim retval As MsgBoxResult

        ' Cancel asks for confirmation; any answer other than Yes leaves the wizard open with its
        ' state kept.
        retval = MsgBox(StringTable.GetString(180663), MsgBoxStyle.Question + MsgBoxStyle.YesNo, StringTable.GetString(180748))

        If retval = MsgBoxResult.Yes Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' A SelectionPage event re-runs the page-3 button rules; a FieldPage event rebuilds the grid,
    ''' one row per field still in AvailableFieldsList, so the match fields never appear in the
    ''' grid.
    ''' </summary>
    Private Sub MainWizard_OnMoveNext(ByVal sender As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
        If sender Is SelectionPage Then
            EvaluateFinishCheckPage3()
        ElseIf sender Is FieldPage Then
            With FieldGrid
                ' Each row gets the field name in column 0 and a starting policy in column 1
                ' chosen by field type. A type equal to entry 115349 starts with entry 99286 and a
                ' type equal to entry 115342 starts with entry 101179; these are the first items
                ' of the two option lists FieldGrid_CellClick offers. Any other type shows its raw
                ' type string.
                .RowCount = AvailableFieldsList.Items.Count
                Dim _value As Double
                _value = FieldGrid.Rows(0).Height
                Dim fieldName As String
                For I As Integer = 0 To .RowCount - 1
                    fieldName = AvailableFieldsList.Items.Item(I).ToString
                    .Rows(I).Cells(0).Value = fieldName
                    Dim fieldType As String = LayerLookup.GetFieldType(LayerCombo.Text, fieldName)
                    Select Case fieldType
                        Case StringTable.GetString(115349)
                            .Rows(I).Cells(1).Value = StringTable.GetString(99286)
                        Case StringTable.GetString(115342)
                            .Rows(I).Cells(1).Value = StringTable.GetString(101179)
                        Case Else
                            .Rows(I).Cells(1).Value = fieldType
                    End Select
                    _value = _value + .Rows(I).Height
                Next
            End With
            ' Runs the pairing check at once, so Finish starts enabled only if the rebuilt grid
            ' already pairs correctly.
            EvaluateFinishCheckPage4()
        End If
    End Sub

    ''' <summary>
    ''' The steps run in order, and each failing check returns before the feature class is built;
    ''' the Finally block releases the document and map COM objects on every path, including after
    ''' an exception.
    ''' </summary>
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        pApp = ApplicationHost.ArcApplication
        Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pMap As ESRI.ArcGIS.Carto.IMap

        ' The document and map are read before the Try block so the Finally block can still reach
        ' them.
        pDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        pMap = pDocument.FocusMap

        Dim strTitle As String

        Try

            strTitle = Me.Text

            Dim strRoadLay As String
            strRoadLay = LayerCombo.Text
            Dim strRoadFeatures As String
            strRoadFeatures = txtResult.Text

            Dim pFullLayer As IFeatureLayer
            Dim pRoadsFC As IFeatureClass

            Dim pNewRoadsFC As IFeatureClass

            Dim strFinish As String
            Dim strCaption As String
            Dim showProgress As Boolean

            ' A target that replaces an existing class must be editable; if not, the message turns
            ' red, the output text is cleared and the wizard stays open.
            If _replaceTarget.classReplace Then
                If Not ApplicationHost.IsClassEditable(_replaceTarget.locationPath, _replaceTarget.baseName, _replaceTarget.locationCategory) Then
                    MainWizard.labDescription.Text = "The replacing " + _replaceTarget.fullName + " class is NOT editable"
                    MainWizard.labDescription.ForeColor = System.Drawing.Color.Red
                    Me.txtResult.Text = ""
                    Exit Sub
                End If
            End If

            'Add selected fields to the list.
            Dim matchFields As New List(Of String)
            ' Match fields keep the order they have in SelectedFieldsList.
            For i As Integer = 0 To SelectedFieldsList.Items.Count - 1
                matchFields.Add(SelectedFieldsList.Items(i).ToString)
            Next

            Dim pairedFields As New Dictionary(Of String, String)
            Dim NewRoadsField As New Dictionary(Of String, String)
            Dim strRoadField As String
            Dim strRoadOption As String
            Dim strPairedField As String

            ' Each grid row becomes one NewRoadsField entry, and rows with an empty policy are
            ' skipped. A paired row is stored as "policy+|+partner", so A with policy P and
            ' partner B gives "P+|+B". The partner then goes into pairedFields, so exactly one row of
            ' each mutual pair is added, whichever comes first.
            For I As Integer = 0 To FieldGrid.RowCount - 1
                strRoadField = FieldGrid.Rows(I).Cells(0).Value.ToString
                strRoadOption = FieldGrid.Rows(I).Cells(1).Value.ToString
                ' A row with a partner is added only when its own field has not been marked as
                ' someone's partner. A row without a partner goes straight in, even if it was
                ' marked.
                If Len(strRoadOption) = 0 Then Continue For

                If FieldGrid.ColumnCount = 3 Then
                    strPairedField = FieldGrid.Rows(I).Cells(2).Value.ToString
                    If Len(strPairedField) <> 0 Then

                        If Not pairedFields.ContainsKey(strRoadField) Then
                            NewRoadsField.Add(strRoadField, strRoadOption + "+|+" + strPairedField)
                            If Not pairedFields.ContainsKey(strPairedField) Then
                                ' Only the keys of pairedFields are ever checked; the stored value
                                ' is not read in this method.
                                pairedFields.Add(strPairedField, StringTable.GetString(266775))
                            End If
                        End If
                    Else
                        NewRoadsField.Add(strRoadField, strRoadOption)
                    End If
                Else
                    NewRoadsField.Add(strRoadField, strRoadOption)
                End If
            Next

            ' strFinish starts empty and is passed to ValidateFeatureClass. Its text is shown if
            ' validation fails, and later if no feature class is produced.
            strFinish = String.Empty

            Dim frm As New ResultDialog

            frm.Text = strTitle

            pNewRoadsFC = Nothing

            ' The layer is found again by its combo text, the same key used when the field lists
            ' were filled.
            pFullLayer = LayerLookup.GetFeatureLayer(strRoadLay)
            pRoadsFC = pFullLayer.FeatureClass
            ' When validation fails, the dialog opens 20 pixels up and left of the wizard, shares
            ' the wizard's owner, and the wizard closes once it is dismissed.
            If Not LicenseChecker.ValidateFeatureClass(pRoadsFC, strFinish, Nothing) Then
                frm.lblText.Text = strFinish
                frm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
                frm.Left = Me.Left - 20
                frm.Top = Me.Top - 20
                frm.Owner = Me.Owner
                Dim dr As System.Windows.Forms.DialogResult = frm.ShowDialog()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            strCaption = StringTable.GetString(139784)
            showProgress = True
            ' Logs the start of processing with caption 139784 and the progress flag set.
            MessageHelper.LogAction(strCaption, strTitle, showProgress)

            ' The class's total feature count, taken with no filter, and the value 100 go to
            ' CheckFeatureLimit; if the result is not allowed, an error shows, caption 138790 is
            ' logged and the wizard closes without building anything.
            If Not LicenseChecker.IsAllowed(LicenseChecker.CheckFeatureLimit(100, pRoadsFC.FeatureCount(Nothing))) Then
                ErrorReporter.ShowError(strTitle)
                strCaption = StringTable.GetString(138790)
                showProgress = True
                MessageHelper.LogAction(strCaption, strTitle, showProgress)
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If
            ' Gets the source class, the output text, the ordered match fields and the policy map
            ' built above; a Nothing result counts as failure.
            pNewRoadsFC = FeatureClassBuilder.CleanPseudoTable(pRoadsFC, strRoadFeatures, matchFields, NewRoadsField)

            ' On success the new class joins the focus map and captions 138790 then 138699 are
            ' logged. On failure the dialog shows strFinish if it has text, otherwise entry
            ' 180998, and captions 138684 then 138699 are logged. The second caption of each pair
            ' is logged with progress off.
            If Not pNewRoadsFC Is Nothing Then
                LayerLookup.AddFeatureClassToMap(pNewRoadsFC, pMap)
                frm.lblText.Text = StringTable.GetString(122590)

                strCaption = StringTable.GetString(138790)
                showProgress = True
                MessageHelper.LogAction(strCaption, strTitle, showProgress)

                strCaption = StringTable.GetString(138699)
                showProgress = False
                MessageHelper.LogAction(strCaption, "", showProgress)

            Else
                If strFinish = String.Empty Then
                    frm.lblText.Text = StringTable.GetString(180998)
                Else
                    frm.lblText.Text = strFinish
                End If

                strCaption = StringTable.GetString(138684)
                showProgress = True
                MessageHelper.LogAction(strCaption, strTitle, showProgress)

                strCaption = StringTable.GetString(138699)
                showProgress = False
                MessageHelper.LogAction(strCaption, "", showProgress)
            End If
            ' The result dialog opens exactly over the wizard, and the wizard closes once it is
            ' dismissed.
            frm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            frm.Left = Me.Left
            frm.Top = Me.Top
            frm.Owner = Me.Owner
            frm.ShowDialog()
            Me.Close()
            Me.Finalize()
        Catch ex As Exception
            ' An exception is reported with its message; the Finally block still releases the COM
            ' objects.
            ErrorReporter.ShowError(ex.Message)
        Finally
            Dim releaseTarget As Object
            releaseTarget = pDocument
            ErrorReporter.ReleaseComObject(releaseTarget)
            releaseTarget = pMap
            ErrorReporter.ReleaseComObject(releaseTarget)
        End Try
    End Sub

    ''' <summary>
    ''' A new layer shows the output controls, reloads the available fields and empties the selected
    ''' list, since its entries belonged to the previous layer. It then re-checks whether Next may
    ''' be enabled.
    ''' </summary>
    Private Sub LayerCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayerCombo.SelectedIndexChanged
        cmdResultShape.Visible = True
        txtResult.Visible = True
        ResultShapeLabel.Visible = True
        PopulateAvailableFields(LayerCombo.Text)
        SelectedFieldsList.Items.Clear()
        NextPage1()
    End Sub

    ''' <summary>
    ''' A layer must be chosen first. A cancelled save dialog clears the output text, so NextPage1
    ''' then disables Next.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        If LayerCombo.SelectedIndex < 0 Then
            MsgBox(StringTable.GetString(182453), MsgBoxStyle.OkOnly, StringTable.GetString(148))
            Exit Sub
        End If

        Dim strFilter As String = StringTable.GetString(181188)

        If ApplicationHost.ShowSaveDialog(strFilter, _replaceTarget, Me) Then
            txtResult.Text = _replaceTarget.fullName
        Else
            txtResult.Text = String.Empty
        End If

        Me.NextPage1()

    End Sub

    ''' <summary>
    ''' Lists only editable fields whose type is not blob, geometry, OID or date, and whose name is
    ''' not entry 54859. For example, an editable date field is left out.
    ''' </summary>
    Private Sub PopulateAvailableFields(ByVal tbl As String)
        Dim pFlayer As IFeatureLayer
        Dim pFt As IFeatureClass

        pFlayer = LayerLookup.GetFeatureLayer(tbl)
        pFt = pFlayer.FeatureClass


        Dim pFds As IFields
        Dim pFd As IField

        pFds = pFt.Fields
        AvailableFieldsList.Items.Clear()

        'Add list of feature class fields to the list.
        For I As Integer = 0 To pFds.FieldCount - 1
            pFd = pFds.Field(I)
            If pFd.Editable Then
                If pFd.Type <> esriFieldType.esriFieldTypeBlob And pFd.Type <> esriFieldType.esriFieldTypeGeometry And pFd.Type <> esriFieldType.esriFieldTypeOID And _
                    pFd.Type <> esriFieldType.esriFieldTypeDate Then
                    If pFd.Name <> StringTable.GetString(54859) Then
                        AvailableFieldsList.Items.Add(pFd.Name)

                    End If
                End If
            End If
        Next I

    End Sub

    ''' <summary>
    ''' Next is enabled only when a layer is selected and the output text is not empty; either gap
    ''' disables it.
    ''' </summary>
    Private Sub NextPage1()
        If LayerCombo.SelectedIndex < 0 Then
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        If txtResult.Text = String.Empty Then
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        Me.MainWizard.CurrentPage.NextEnabled = True
    End Sub

    Private Sub AvailableFieldsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AvailableFieldsList.SelectedIndexChanged
        If AvailableFieldsList.Items.Count > 0 Then
            If AvailableFieldsList.SelectedItems.Count > 0 Then
                AddFieldButton.Enabled = True
                ' Clearing the other list's selection keeps the selection in one list at a time,
                ' and so decides which of Add or Remove applies.
                SelectedFieldsList.ClearSelected()
            Else
                AddFieldButton.Enabled = False

            End If
        Else
            AddFieldButton.Enabled = False
        End If

    End Sub

    Private Sub SelectedFieldsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectedFieldsList.SelectedIndexChanged
        If SelectedFieldsList.Items.Count > 0 Then
            If SelectedFieldsList.SelectedItems.Count > 0 Then
                RemoveFieldButton.Enabled = True
                AvailableFieldsList.ClearSelected()
            Else
                RemoveFieldButton.Enabled = False

            End If
        Else
            RemoveFieldButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Selected items are copied first in ascending order and then removed from the end backwards.
    ''' With items 1 and 3 of five selected, removing 3 first leaves index 1 still valid; removing 1
    ''' first would shift item 3 down to index 2.
    ''' </summary>
    Private Sub AddFieldButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddFieldButton.Click
        Dim LBcounter As Integer
        For LBcounter = 0 To AvailableFieldsList.Items.Count - 1
            Select Case AvailableFieldsList.GetSelected(LBcounter)
                Case True
                    SelectedFieldsList.Items.Add(AvailableFieldsList.Items(LBcounter))
                Case Else
            End Select
        Next LBcounter

        Dim index As Integer
        For index = AvailableFieldsList.Items.Count - 1 To 0 Step -1
            Select Case AvailableFieldsList.GetSelected(index)
                Case True
                    AvailableFieldsList.Items.RemoveAt(index)
                Case Else
            End Select
        Next index

        EvaluateFinishCheckPage3()
    End Sub

    Private Sub RemoveFieldButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveFieldButton.Click
        Dim LBcounter As Integer
        For LBcounter = 0 To SelectedFieldsList.Items.Count - 1
            Select Case SelectedFieldsList.GetSelected(LBcounter)
                Case True
                    AvailableFieldsList.Items.Add(SelectedFieldsList.Items(LBcounter))
                Case Else
            End Select
        Next LBcounter

        Dim index As Integer
        For index = SelectedFieldsList.Items.Count - 1 To 0 Step -1
            Select Case SelectedFieldsList.GetSelected(index)
                Case True
                    SelectedFieldsList.Items.RemoveAt(index)
                Case Else
            End Select
        Next index
        EvaluateFinishCheckPage3()
    End Sub

    ''' <summary>
    ''' Once every field has been selected as a match field, the field page would have no rows, so
    ''' Next is disabled and Finish enabled; otherwise Next is enabled and Finish disabled.
    ''' </summary>
    Private Sub EvaluateFinishCheckPage3()
        If AvailableFieldsList.Items.Count = 0 Then
            Me.MainWizard.CurrentPage.NextEnabled = False
            Me.MainWizard.CurrentPage.FinishEnabled = True
            Exit Sub
        End If

        Me.MainWizard.CurrentPage.NextEnabled = True
        Me.MainWizard.CurrentPage.FinishEnabled = False
    End Sub

    Private Sub FieldGrid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles FieldGrid.CellClick
        Try
            ' A click on the header row (index -1) is ignored. Both dropdowns are hidden before
            ' either one is shown again for the new cell.
            If e.RowIndex = -1 Then Exit Sub
            _CurrentColumn = e.ColumnIndex
            _CurrentRow = e.RowIndex
            Dim strCaption As String
            strCaption = FieldGrid(_CurrentColumn, _CurrentRow).Value.ToString
            OptionDropdown.Visible = False
            LayerFieldDropdown.Visible = False
            If _CurrentRow <= -1 Then Exit Sub

            OptionDropdown.Visible = False
            Dim layerName As String
            ' Column 1 opens OptionDropdown with the options for the field's type. Column 2 opens
            ' LayerFieldDropdown, but only when the row's policy is entry 171461 or 102070.
            If _CurrentColumn = 1 Then
                Dim _rect As System.Drawing.Rectangle
                _rect = FieldGrid.GetCellDisplayRectangle(_CurrentColumn, _CurrentRow, True)
                Dim nameField As String
                nameField = FieldGrid.Rows(_CurrentRow).Cells(0).Value.ToString
                Dim typeField As String
                layerName = LayerCombo.Text
                typeField = LayerLookup.GetFieldType(layerName, nameField)
                Dim tmpLeft As Integer
                Dim tmpTop As Integer
                Dim tmpWidthCol As Integer
                Dim totalHeight As Integer
                Dim strAux() As String
                Dim strAux2() As String
                ' Adds the offsets of MainWizard, FieldPage and FieldGrid to the cell rectangle so
                ' the dropdown appears over the clicked cell, as wide as that cell.
                tmpLeft = Me.MainWizard.Left + Me.FieldPage.Left + Me.FieldGrid.Left + _rect.Left
                tmpTop = Me.MainWizard.Top + Me.FieldPage.Top + Me.FieldGrid.Top + _rect.Top
                tmpWidthCol = FieldGrid(_CurrentColumn, _CurrentRow).Size.Width
                ' The list for type 115349 has three options and the list for type 115342 has six.
                ' Only the second holds 171461 and 102070, the two policies that take a partner. A
                ' field of any other type leaves the previous DataSource in place.
                strAux = New String() {StringTable.GetString(99286), StringTable.GetString(101140), StringTable.GetString(102051)}
                strAux2 = New String() {StringTable.GetString(101179), StringTable.GetString(101164), StringTable.GetString(101149), StringTable.GetString(102051), StringTable.GetString(171461), StringTable.GetString(102070)}
                Select Case typeField
                    Case StringTable.GetString(115342)
                        OptionDropdown.DataSource = strAux2
                    Case StringTable.GetString(115349)
                        OptionDropdown.DataSource = strAux
                End Select

                ' More than five items gives a height of 80; otherwise it is 15 per item. The
                ' three-item list gets 45, and the six-item list gets 80.
                If OptionDropdown.Items.Count > 5 Then
                    totalHeight = 80
                Else
                    totalHeight = OptionDropdown.Items.Count * 15
                End If
                OptionDropdown.Location = New Point(tmpLeft, tmpTop)
                OptionDropdown.Width = tmpWidthCol
                OptionDropdown.Height = totalHeight
                ' Preselects the cell's current value so an unchanged pick writes the same text
                ' back.
                OptionDropdown.SelectedItem = strCaption
                OptionDropdown.Visible = True
            ElseIf _CurrentColumn = 2 Then
                Dim _rect As System.Drawing.Rectangle
                _rect = FieldGrid.GetCellDisplayRectangle(_CurrentColumn, _CurrentRow, True)
                Dim nameField As String
                nameField = FieldGrid.Rows(_CurrentRow).Cells(0).Value.ToString
                Dim val As String
                val = FieldGrid.Rows(_CurrentRow).Cells(1).Value.ToString

                If val = StringTable.GetString(171461) Or val = StringTable.GetString(102070) Then
                    LayerFieldDropdown.Items.Clear()
                    ' Partners offered are the other rows, never the clicked row itself, whose
                    ' field type equals entry 115342.
                    For index As Integer = 0 To FieldGrid.Rows.Count - 1
                        Dim tmpField As String
                        tmpField = FieldGrid.Rows(index).Cells(0).Value.ToString
                        If index <> _CurrentRow Then
                            Dim typeField As String
                            layerName = LayerCombo.Text
                            typeField = LayerLookup.GetFieldType(layerName, tmpField)
                            If typeField = StringTable.GetString(115342) Then
                                LayerFieldDropdown.Items.Add(tmpField)
                            End If
                        End If
                    Next
                    Dim tmpLeft As Integer
                    Dim tmpTop As Integer
                    Dim tmpWidthCol As Integer
                    Dim totalHeight As Integer
                    tmpLeft = Me.MainWizard.Left + Me.FieldPage.Left + Me.FieldGrid.Left + _rect.Left
                    tmpTop = Me.MainWizard.Top + Me.FieldPage.Top + Me.FieldGrid.Top + _rect.Top
                    tmpWidthCol = FieldGrid(_CurrentColumn, _CurrentRow).Size.Width
                    ' The partner dropdown always gets height 80, whatever the number of
                    ' candidates.
                    totalHeight = 80
                    LayerFieldDropdown.Location = New Point(tmpLeft, tmpTop)
                    LayerFieldDropdown.Width = tmpWidthCol
                    LayerFieldDropdown.Height = totalHeight
                    LayerFieldDropdown.SelectedItem = strCaption
                    LayerFieldDropdown.Visible = True
                End If
            End If

        Catch e2 As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes the chosen option into the recorded cell. It then clears the partner of every row
    ''' whose policy is not 171461 or 102070. If any row still has one of those policies, column 2
    ''' is shown beside a 90-wide column 1; otherwise column 2 is hidden and column 1 widens to 170.
    ''' </summary>
    Private Sub OptionDropdown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionDropdown.Click

        FieldGrid(_CurrentColumn, _CurrentRow).Value = OptionDropdown.Text
        OptionDropdown.Visible = False
        Dim boolNullorDefault As Boolean = False
        Dim I As Integer
        For I = 0 To FieldGrid.Rows.Count - 1
            Dim val As String
            val = FieldGrid.Rows(I).Cells(1).Value.ToString
            If val = StringTable.GetString(171461) Or val = StringTable.GetString(102070) Then
                boolNullorDefault = True
            Else
                FieldGrid.Rows(I).Cells(2).Value = String.Empty
            End If
        Next I
        If boolNullorDefault Then
            FieldGrid.Columns(1).Width = 90
            FieldGrid.Columns(2).Width = 80
            FieldGrid.Columns(2).Visible = True
        Else
            FieldGrid.Columns(1).Width = 170
            FieldGrid.Columns(2).Width = 80
            FieldGrid.Columns(2).Visible = False
        End If
        EvaluateFinishCheckPage4()
    End Sub

    ''' <summary>
    ''' After writing the partner, the partner's own row is mirrored. If row A with policy P picks
    ''' B, row B gets policy P and partner A, which is the mutual shape EvaluateFinishCheckPage4
    ''' requires.
    ''' </summary>
    Private Sub LayerFieldDropdown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayerFieldDropdown.Click
        FieldGrid(_CurrentColumn, _CurrentRow).Value = LayerFieldDropdown.Text
        LayerFieldDropdown.Visible = False
        Dim tmpPolicy As String
        Dim tmpPair As String
        Dim tmpNew As String
        tmpPolicy = FieldGrid.Rows(_CurrentRow).Cells(1).Value.ToString
        tmpPair = FieldGrid.Rows(_CurrentRow).Cells(0).Value.ToString
        ' Read after the write above, so it holds the newly chosen partner name.
        tmpNew = FieldGrid.Rows(_CurrentRow).Cells(2).Value.ToString
        For I As Integer = 0 To FieldGrid.Rows.Count - 1
            Dim tmpName2 As String
            tmpName2 = FieldGrid.Rows(I).Cells(0).Value.ToString
            If tmpName2 = tmpNew Then
                FieldGrid.Rows(I).Cells(1).Value = tmpPolicy
                FieldGrid.Rows(I).Cells(2).Value = tmpPair
            End If
        Next
        EvaluateFinishCheckPage4()
    End Sub

    ''' <summary>
    ''' Every row with policy 171461 or 102070 must name a partner whose row has the same policy and
    ''' names it back. With A(P, B) and B(P, C), B points to C rather than A, so the message names A
    ''' in red and Finish is disabled. Rows with other policies have their partner cleared. Finish
    ''' is enabled only if the scan ends with no mismatch.
    ''' </summary>
    Private Sub EvaluateFinishCheckPage4()
        Try
            Dim currentField As String = String.Empty
            Dim currentPolicy As String = String.Empty
            Dim currentPartner As String = String.Empty
            For I As Integer = 0 To FieldGrid.Rows.Count - 1
                ' A cell that is Nothing keeps the previous row's value in these variables rather
                ' than resetting it.
                If FieldGrid(0, I).Value IsNot Nothing Then currentField = FieldGrid(0, I).Value.ToString
                If FieldGrid(1, I).Value IsNot Nothing Then currentPolicy = FieldGrid(1, I).Value.ToString
                If FieldGrid(2, I).Value IsNot Nothing Then currentPartner = FieldGrid(2, I).Value.ToString
                If currentPolicy = StringTable.GetString(171461) Or currentPolicy = StringTable.GetString(102070) Then
                    For J As Integer = 0 To FieldGrid.Rows.Count - 1
                        If Not J = I Then
                            Dim _fld As String

                            _fld = FieldGrid(0, J).Value.ToString
                            ' A row with a partner-taking policy but an empty partner matches no
                            ' other row here, so it raises no mismatch.
                            If _fld = currentPartner Then
                                Dim strType As String = FieldGrid(1, J).Value.ToString
                                Dim tmpPair2 As String = FieldGrid(2, J).Value.ToString
                                If strType <> currentPolicy Or tmpPair2 <> currentField Then
                                    Me.MainWizard.labDescription.Text = StringTable.GetString(266784) & currentField
                                    Me.MainWizard.labDescription.ForeColor = System.Drawing.Color.Red
                                    Me.MainWizard.CurrentPage.FinishEnabled = False
                                    Exit Sub
                                Else
                                    Me.MainWizard.labDescription.Text = Me.MainWizard.CurrentPage.HelpText
                                    Me.MainWizard.labDescription.ForeColor = System.Drawing.SystemColors.ControlText
                                End If
                            End If
                        End If
                    Next J
                Else
                    FieldGrid(2, I).Value = String.Empty
                End If
            Next I
            Me.MainWizard.CurrentPage.FinishEnabled = True
        Catch e As Exception
        End Try
    End Sub

#End Region
End Class
End Namespace
