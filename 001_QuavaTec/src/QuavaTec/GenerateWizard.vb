' Builds a feature class from a delimited text file, then adds it to the focus map. On the first
' page the user picks the source file, a geometry type and an output target, and EcEnableNext
' allows Next only when all three are set. If the attach box is ticked, FileCtl detects the
' separator, GetFirstLineDC reads the header and one sample row, and BuildFieldMap turns them into
' unique short field names with sample values. Those fill FieldGrid, where the user edits type,
' length and decimals through a popup list and per-column key filters. FinishClick gathers the
' output from m_pGeoDataset, the grid through EcSetFields and the spatial reference from
' m_pOutputSpRef, then calls FeatureClassBuilder.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports App

Namespace QuavaTec
Public Class GenerateWizard

    ''' <summary>
    ''' Filled by ShowSaveDialog when the output is chosen. FinishClick reads its name, path and
    ''' replace flag.
    ''' </summary>
    Dim m_pGeoDataset As ApplicationHost.ReplaceTarget
    ''' <summary>
    ''' Stays Nothing until BrowseReferenceButton_Click runs, and FinishClick passes it to
    ''' FC_CreateAndReplaceCheckExists as is, so without browsing the builder receives Nothing.
    ''' </summary>
    Dim m_pOutputSpRef As ISpatialReference = Nothing
    Dim m_pTestObj As Object
    ''' <summary>
    ''' Column and row of the cell last clicked in FieldGrid. OptionsList_Click, FieldsList_Click
    ''' and FieldGrid_KeyPress act on this cell, so they depend on FieldGrid_CellClick having stored
    ''' it first.
    ''' </summary>
    Dim m_colnum As Integer
    Dim m_rownum As Integer
    ''' <summary>
    ''' Column 0 text of the last clicked row. When it is blank, CellClick opens no list and the key
    ''' filter blocks typing in columns 2 and 3.
    ''' </summary>
    Dim m_FieldName As String = String.Empty
    ''' <summary>
    ''' Column 1 pattern of the last clicked row, used by the key filter for column 3.
    ''' AttachCheck_Click also sets it while filling rows, so after a fill it holds the last row's
    ''' pattern until a cell is clicked.
    ''' </summary>
    Dim m_SelFormat As String = String.Empty

    ''' <summary>
    ''' Lets pending window messages run before the controls are built.
    ''' </summary>
    Public Sub New()
        System.Windows.Forms.Application.DoEvents()

        Me.InitializeComponent()

        ' Eleven geometry types in a fixed order. TypeCombo_SelectedIndexChanged and
        ' CmdSource_Click compare against these same string ids, so changing an id here means
        ' changing it there too.
        Me.TypeCombo.Items.Add(StringTable.GetString(8981))
        Me.TypeCombo.Items.Add(StringTable.GetString(8814))
        Me.TypeCombo.Items.Add(StringTable.GetString(16102))
        Me.TypeCombo.Items.Add(StringTable.GetString(85519))
        Me.TypeCombo.Items.Add(StringTable.GetString(85526))
        Me.TypeCombo.Items.Add(StringTable.GetString(85421))
        Me.TypeCombo.Items.Add(StringTable.GetString(85459))
        Me.TypeCombo.Items.Add(StringTable.GetString(85493))
        Me.TypeCombo.Items.Add(StringTable.GetString(85440))
        Me.TypeCombo.Items.Add(StringTable.GetString(85476))
        Me.TypeCombo.Items.Add(StringTable.GetString(85506))

        Me.SourcePage.HelpText = StringTable.GetString(220203)
        ' Both pages show the same help text.
        Me.FieldsPage.HelpText = Me.SourcePage.HelpText
    End Sub

    Private Sub GenerateWizard_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                ' F1 opens the same help topic as the wizard's Help button.
                Call HelpLauncher.ShowHelp(Me.Handle.ToInt32, StringTable.GetString(219785))
        End Select
    End Sub

    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick

        Call HelpLauncher.ShowHelp(Handle.ToInt32, StringTable.GetString(219785))

    End Sub

    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick

        ' Only a Yes answer closes the wizard. Any other answer returns and keeps all entries.
        Dim res As MsgBoxResult
        res = MsgBox(StringTable.GetString(180663), MsgBoxStyle.YesNo + MsgBoxStyle.Question, _
                     StringTable.GetString(180748))

        If res <> MsgBoxResult.Yes Then
            Exit Sub
        End If

        Me.Close()

    End Sub

    Private Sub MainWizard_OnMoveNext(ByVal newPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
        ' Finish is switched on when the user moves onto the fields page. No other page change
        ' touches it.
        If newPage Is Me.FieldsPage Then Me.EcSetFinishEnabled()
    End Sub

    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick

        ' The document and map obtained here are released in the Finally block, on every exit from
        ' the Try. That includes the early Exit Sub when the class to replace is not editable.
        Dim pApp As IApplication = ApplicationHost.ArcApplication
        Dim pDoc As IMxDocument = DirectCast(pApp.Document, IMxDocument)
        Dim pMap As IMap = pDoc.FocusMap

        ' Any exception here is shown in a message box, and the Finally still releases the
        ' document and map references.
        Try
            ' The form title also serves as the caption of the result dialog and of the log
            ' entries below.
            Dim pForm As String = Me.Text
            Dim pShpType As String = Me.TypeCombo.Text
            Dim pLayerPath As String = Me.txtSource.Text
            ' Relies on CmdResultShape_Click having filled m_pGeoDataset. Next is only enabled
            ' once txtResult holds the name taken from it.
            Dim pLayerName As String = m_pGeoDataset.fullName

            If m_pGeoDataset.classReplace Then
                ' When the output replaces an existing class, IsClassEditable must pass first. On
                ' failure, the message turns red and the wizard stays open for another choice.
                If ApplicationHost.IsClassEditable(m_pGeoDataset.locationPath, m_pGeoDataset.baseName, m_pGeoDataset.locationCategory) = False Then
                    Me.MainWizard.labDescription.Text = StringTable.GetString(180773) & m_pGeoDataset.fullName & StringTable.GetString(180808)
                    Me.MainWizard.labDescription.ForeColor = Color.Red
                    Me.txtResult.Text = ""
                    Exit Sub
                End If
            End If

            '
            'Close closed geometries ?
            '
            Dim pClose As Boolean = Me.CloseCheck.Checked

            ' The separator kind detected in the source file. The builder receives it as pDS.
            Dim pDS As String = FileCtl(Me.txtSource.Text)

            '
            'Attribute dictionary
            '
            Dim pAttDic As New Dictionary(Of String, String)
            ' If attributes were asked for but EcSetFields returns Nothing (a blank field name, a
            ' conversion error), a message is logged. The class is then built without attributes
            ' instead of the wizard stopping.
            Dim pHasAtt As Boolean = Me.AttachCheck.Checked
            If pHasAtt Then
                pAttDic = EcSetFields()
                If pAttDic Is Nothing Then
                    Dim pMsg As String = StringTable.GetString(219824)
                    Dim pCaption As String = StringTable.GetString(219931)
                    Dim pErr As Boolean = False
                    Dim pRes As Boolean = MessageHelper.LogAction(pMsg, pCaption, pErr)
                    pHasAtt = False
                End If
            End If

            Dim pLengthValidType As String = String.Empty

            ' Created before the build so that both the success branch and the failure branch can
            ' set its label.
            Dim pResultDialog As New ResultDialog()
            pResultDialog.Text = pForm
            Dim pMsg2 As String = StringTable.GetString(139784)
            Dim pBreak2 As Boolean = True
            ' Logs the start of the run under the form title before the builder is called.
            Dim pRes2 As Boolean = MessageHelper.LogAction(pMsg2, pForm, pBreak2)

            ' A non-Nothing result counts as success and is added to the focus map. Nothing
            ' selects the failure text.
            Dim pFc As ESRI.ArcGIS.Geodatabase.IFeatureClass = FeatureClassBuilder.FC_CreateAndReplaceCheckExists(pLayerPath, pLayerName, pShpType, pClose, pHasAtt, pAttDic, pDS, m_pOutputSpRef)
            If Not (pFc Is Nothing) Then
                LayerLookup.AddFeatureClassToMap(pFc, pMap)
                pResultDialog.lblText.Text = StringTable.GetString(122590)
                Dim pStr As String = StringTable.GetString(138790)
                Dim pBreak1 As Boolean = True
                Dim pRes1 As Boolean = MessageHelper.LogAction(pStr, pForm, pBreak1)
                pStr = StringTable.GetString(138699)
                Dim pCaption1 As String = ""
                pBreak1 = False
                pRes1 = MessageHelper.LogAction(pStr, pCaption1, pBreak1)
            Else
                If pLengthValidType = String.Empty Then
                    pResultDialog.lblText.Text = StringTable.GetString(180998)
                Else
                    pResultDialog.lblText.Text = pLengthValidType
                End If
                Dim pStr As String = StringTable.GetString(138684)
                Dim pBreak1 As Boolean = True
                Dim pRes1 As Boolean = MessageHelper.LogAction(pStr, pForm, pBreak1)
                pStr = StringTable.GetString(138699)
                Dim pCaption1 As String = ""
                pBreak1 = False
                pRes1 = MessageHelper.LogAction(pStr, pCaption1, pBreak1)
            End If
            ' The result dialog opens modally at the wizard's own position and with the same
            ' owner. Whatever the user answers, the wizard closes afterwards.
            pResultDialog.StartPosition = FormStartPosition.Manual
            pResultDialog.Left = Me.Left
            pResultDialog.Top = Me.Top
            pResultDialog.Owner = Me.Owner
            Dim breakres As DialogResult = pResultDialog.ShowDialog()
            Me.Close()
            Me.Finalize()

        Catch ex As Exception
            ' Any exception from the steps above ends up here as a message box, and the wizard
            ' stays open.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, StringTable.GetString(148))
        Finally
            Dim pTestObj As Object
            pTestObj = pDoc
            ErrorReporter.ReleaseComObject(pTestObj)
            pTestObj = pMap
            ErrorReporter.ReleaseComObject(pTestObj)
        End Try

    End Sub

    ''' <summary>
    ''' Button to activate file dialog
    ''' </summary>
    Private Sub CmdResultShape_Click(ByVal eventSender As System.Object, _
                ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click

        '
        'Check for existing
        '
        If Me.txtSource.Text = String.Empty Then
            ' An output cannot be chosen before a source file, because the save dialog follows the
            ' source selection.
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(219968), MsgBoxStyle.OkOnly, StringTable.GetString(148))
            Exit Sub
        End If

        Dim dsType As String = StringTable.GetString(220027)

        ' On True the chosen name is shown. On cancel the box is cleared, and the EcEnableNext
        ' call below then disables Next.
        If ApplicationHost.ShowSaveDialog(dsType, m_pGeoDataset, Me) Then
            Me.txtResult.Text = m_pGeoDataset.fullName
        Else
            Me.txtResult.Text = String.Empty
        End If

        EcEnableNext()

    End Sub

    ''' <summary>
    ''' Enables the Next button
    ''' </summary>
    Private Sub EcEnableNext()

        ' Next is enabled only when a source file, a geometry type and an output are all set.
        If Me.txtSource.Text = String.Empty Then
            ' Each failed check returns at once with Next disabled. Only passing all three reaches
            ' the final enable.
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        If Me.TypeCombo.SelectedIndex < 0 Then
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        If Me.txtResult.Text = String.Empty Then
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        Me.MainWizard.CurrentPage.NextEnabled = True

    End Sub

    Private Sub doubleTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim pTextBox As System.Windows.Forms.TextBox = sender
        ' A True result from NumberOnly sets Handled, which drops the typed character from the
        ' text box.
        e.Handled = ErrorReporter.NumberOnly(pTextBox, e.KeyChar, False)

    End Sub

    Private Sub MainWizard_OnFinish(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Passes straight through to EcSetFinishEnabled.
        EcSetFinishEnabled()

    End Sub

    ''' <summary>
    ''' Enables the Finish Button
    ''' </summary>
    Private Sub EcSetFinishEnabled()

        ' Only ever sets True. Nothing in this form sets FinishEnabled back to False.
        Me.MainWizard.CurrentPage.FinishEnabled = True

    End Sub

    ''' <summary>
    ''' Stores the clicked cell and caches its row's name and pattern, then hides both popup lists.
    ''' For the pattern column only, it shows OptionsList over the cell. The whole body sits in an
    ''' empty Catch, so errors are swallowed and the click does nothing further; for example, a
    ''' row-header click has ColumnIndex -1, which makes the grid indexer throw.
    ''' </summary>
    Private Sub FieldGrid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles FieldGrid.CellClick

        Dim r As System.Drawing.Rectangle

        Try
            Dim lx As Integer
            Dim ly As Integer
            Dim w As Integer
            Dim h As Integer

            Dim sText As String
            '
            ' Control if the clicked cell is the header of column
            '
            If e.RowIndex = -1 Then Exit Sub
            '
            ' Setup position
            '
            lx = Me.MainWizard.Left + Me.FieldsPage.Left + Me.FieldGrid.Left + r.Left
            ly = Me.MainWizard.Top + Me.FieldsPage.Top + Me.FieldGrid.Top + r.Top
            Dim pSize As System.Drawing.Size = Me.FieldGrid(e.ColumnIndex, e.RowIndex).Size

            w = pSize.Width

            sText = String.Empty

            ' The four pattern choices, indexes 0 to 3. OptionsList_Click clears the decimals for
            ' the first three, so only the fourth keeps a decimals value.
            Dim sList(3) As String
            sList(0) = StringTable.GetString(56073)
            sList(1) = StringTable.GetString(56119)
            sList(2) = StringTable.GetString(56099)
            sList(3) = StringTable.GetString(56086)
            '
            ' Current select row & col
            '
            m_colnum = e.ColumnIndex
            m_rownum = e.RowIndex
            '
            'if label a value then we save that
            'is a mechanism for have a persistent variable to know 
            'what the label contains
            '
            If Me.FieldGrid(0, m_rownum).Value Is Nothing = False Then
                ' Updated only when the cell has a value. A row whose name cell is Nothing keeps
                ' the previously clicked row's name, and that is what the blank check below sees.
                Me.m_FieldName = Me.FieldGrid(0, m_rownum).Value.ToString
            End If
            '
            'if pattern then we save that
            'is a mechanism for have a persistent variable to know 
            'what the pattern contains
            '
            If Me.FieldGrid(1, m_rownum).Value Is Nothing = False Then
                Me.m_SelFormat = Me.FieldGrid(1, m_rownum).Value.ToString
            End If

            sText = String.Empty

            If Me.FieldGrid(m_colnum, m_rownum).Value Is Nothing = False Then
                ' The current text of the clicked cell, used to preselect the matching pattern in
                ' the list.
                sText = Me.FieldGrid(m_colnum, m_rownum).Value.ToString
            End If

            ' Both lists are hidden on every click, so at most one popup is visible and a click on
            ' another cell dismisses it.
            Me.OptionsList.Visible = False
            Me.FieldsList.Visible = False

            ' Rows without a field name get no popup.
            If Len(Trim(m_FieldName)) = 0 Then
                Exit Sub
            End If

            If m_rownum > -1 Then
                '
                'Beware that has to be in the same if
                'otherwise it tries to open a combo that is not visible
                'cause is not initialized
                '
                Me.OptionsList.Visible = False

                ' cutOverflow True returns only the visible part of the cell. Adding the wizard,
                ' page and grid offsets places the list over that cell.
                r = Me.FieldGrid.GetCellDisplayRectangle(m_colnum, m_rownum, True)
                lx = Me.MainWizard.Left + Me.FieldsPage.Left + Me.FieldGrid.Left + r.Left
                ly = Me.MainWizard.Top + Me.FieldsPage.Top + Me.FieldGrid.Top + r.Top
                Dim pSize2 As System.Drawing.Size = Me.FieldGrid(m_colnum, m_rownum).Size
                w = pSize2.Width

                If m_colnum = 1 Then
                    '
                    'For the Pattern column
                    '
                    Me.OptionsList.DataSource = sList
                    ' 15 pixels per entry, so the four patterns give a height of 60.
                    h = Me.OptionsList.Items.Count * 15

                    Me.OptionsList.Location = New System.Drawing.Point(lx, ly)
                    Me.OptionsList.Width = w
                    Me.OptionsList.Height = h
                    ' Preselects the cell's current pattern when it matches one of the entries.
                    Me.OptionsList.SelectedItem = sText
                    Me.OptionsList.Visible = True
                ElseIf m_colnum = 2 Then
                End If
            End If
        Catch
        End Try

    End Sub

    Private Sub OptionsList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptionsList.Click
        Dim sText As String
        ' Writes into the cell stored by FieldGrid_CellClick, the one the list was opened over.
        Me.FieldGrid(m_colnum, m_rownum).Value = Me.OptionsList.Text()
        sText = Me.OptionsList.Text
        ' For the first three patterns the decimals cell in column 3 is emptied. The fourth
        ' pattern keeps whatever decimals are there.
        If sText = StringTable.GetString(56073) Or sText = StringTable.GetString(56119) Or sText = StringTable.GetString(56099) Then
            Me.FieldGrid(3, m_rownum).Value = String.Empty
        End If

        Me.OptionsList.Visible = False

        EcSetFinishEnabled()

    End Sub

    Private Sub FieldsList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FieldsList.Click
        ' Same cell bookkeeping as OptionsList_Click: writes into the cell stored at the last
        ' click and hides the list.
        Me.FieldGrid(m_colnum, m_rownum).Value = Me.FieldsList.Text()
        Me.FieldsList.Visible = False

        EcSetFinishEnabled()

    End Sub

    Private Sub FieldGrid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles FieldGrid.EditingControlShowing

        ' The grid can reuse its editing TextBox. Removing the handler before adding it keeps only
        ' one subscription, so the filter runs once per keystroke.
        If TypeOf e.Control Is TextBox Then
            RemoveHandler DirectCast(e.Control, TextBox).KeyPress, AddressOf FieldGrid_KeyPress
            AddHandler DirectCast(e.Control, TextBox).KeyPress, AddressOf FieldGrid_KeyPress
        End If

    End Sub

    Private Sub FieldGrid_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim pTextBox As System.Windows.Forms.TextBox = sender

        ' Filters keys by the column of the last click: name and pattern through InpOnly, length
        ' through DecimalOnly. Decimals are accepted only under patterns 58463 or 56086 and
        ' blocked for every other pattern. Columns 2 and 3 also block everything while the row has
        ' no name.
        Select Case m_colnum
            Case Is = 0
                e.Handled = ErrorReporter.InpOnly(pTextBox, e.KeyChar)
            Case Is = 2
                If Len(Trim(m_FieldName)) = 0 Then
                    e.Handled = True
                    Exit Sub
                End If
                e.Handled = ErrorReporter.DecimalOnly(pTextBox, e.KeyChar)
            Case Is = 3
                If Len(Trim(m_FieldName)) = 0 Then
                    e.Handled = True
                    Exit Sub
                End If
                If (m_SelFormat = StringTable.GetString(58463) Or m_SelFormat = StringTable.GetString(56086)) Then
                    e.Handled = ErrorReporter.DecimalOnly(pTextBox, e.KeyChar)
                Else
                    e.Handled = True
                End If
            Case Is = 1
                e.Handled = ErrorReporter.InpOnly(pTextBox, e.KeyChar)
        End Select

    End Sub

    Private Sub CmdSource_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSource.Click
        ' Only "xls" is passed to the picker. An empty return means no file was chosen.
        Me.txtSource.Text = ApplicationHost.EcExcelPicker("xls", Me)
        '
        'Enable graphic selection
        '
        If Me.txtSource.Text <> String.Empty Then
            Me.PreviewButton.Enabled = True
            Me.labS1.Visible = True
            ' Setting the text to the first entry selects it, so SelectedIndex is no longer
            ' negative when EcEnableNext checks it.
            Me.TypeCombo.Text = StringTable.GetString(8981)
            Me.SourceGroup.Visible = True

            Me.TypeCombo.Visible = True
            Me.labS2.Visible = True
            Me.txtResult.Visible = True
            Me.cmdResultShape.Visible = True
        Else
            ' An empty choice only disables Preview. Controls shown by an earlier choice stay
            ' visible.
            Me.PreviewButton.Enabled = False
        End If

        EcEnableNext()
    End Sub

    Private Sub TypeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TypeCombo.SelectedIndexChanged
        ' CloseCheck is shown only for three of the types. Its Checked value is still read by
        ' FinishClick when it is hidden.
        If (TypeCombo.Text = StringTable.GetString(8814) Or TypeCombo.Text = StringTable.GetString(85459) Or TypeCombo.Text = StringTable.GetString(85476)) Then
            Me.CloseCheck.Visible = True
        Else
            Me.CloseCheck.Visible = False
        End If
        '
        'Enable wizard past page 1
        '
        EcEnableNext()
    End Sub

    Private Sub PreviewButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviewButton.Click
        Dim pForm As New PreviewDialog
        ' The preview label shows the raw opening lines of the source file as returned by
        ' EcBrowseDoubleCoordinateFile.
        Dim pText As String = EcBrowseDoubleCoordinateFile(txtSource.Text)
        pForm.labCommon.Text = pText
        pForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Skips leading blank lines, then joins up to 26 lines, each followed by the 116373 string.
    ''' When the end of the file is reached, one more empty entry and separator are added before
    ''' stopping. For a three-line file: line1, line2, line3, then an empty entry, giving four
    ''' separators in all. A missing file shows a message and returns empty, and any exception also
    ''' returns empty.
    ''' </summary>
    Private Function EcBrowseDoubleCoordinateFile(ByVal pFilePath As String) As String

        Dim pTestLine As String
        Dim pText As String = String.Empty

        Try
            Dim s As IO.TextReader
            Dim pExists As Boolean = My.Computer.FileSystem.FileExists(pFilePath)
            If pExists Then
                s = New IO.StreamReader(pFilePath)
                pTestLine = s.ReadLine()
                If Len(pTestLine) = 0 Then
                    ' Len of Nothing is 0, so the Nothing check is what ends the loop at end of
                    ' file.
                    While Len(pTestLine) = 0 And Not pTestLine Is Nothing
                        pTestLine = s.ReadLine()
                        If pTestLine Is Nothing Then
                            Dim pRes As MsgBoxResult = MsgBox(StringTable.GetString(220091), MsgBoxStyle.OkOnly, Nothing)
                            EcBrowseDoubleCoordinateFile = ""
                        End If
                    End While
                End If
                For c As Integer = 0 To 25
                    pText = pText & pTestLine & StringTable.GetString(116373)
                    If pTestLine Is Nothing Then
                        Exit For
                    Else
                        pTestLine = s.ReadLine()
                    End If
                Next
                s.Close()
            Else
                Dim pRes As MsgBoxResult = MsgBox(StringTable.GetString(220146), MsgBoxStyle.OkOnly, Nothing)
                EcBrowseDoubleCoordinateFile = ""
            End If
            EcBrowseDoubleCoordinateFile = pText
        Catch
            EcBrowseDoubleCoordinateFile = String.Empty
        End Try

    End Function

    Private Sub BrowseReferenceButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseReferenceButton.Click
        Dim pApp As IApplication = ApplicationHost.ArcApplication
        Dim pDoc As IMxDocument = DirectCast(pApp.Document, IMxDocument)
        Dim pMap As IMap = pDoc.FocusMap
        ' May be Nothing when the map has no spatial reference, which the Try block handles next.
        Dim pTempSr As ISpatialReference = pMap.SpatialReference

        Try
            If pTempSr Is Nothing Then
                ' Gives the coordinate picker a starting reference when the map has none.
                pTempSr = New UnknownCoordinateSystem
            End If

            ' The precision flags come from the starting reference, so the picker opens with its
            ' XY, Z and M settings.
            m_pOutputSpRef = ErrorReporter.EcSelectMapCoord(pTempSr, _
                                              pTempSr.HasXYPrecision, _
                                              pTempSr.HasZPrecision, _
                                              pTempSr.HasMPrecision, _
                                              Me.Handle.ToInt32)
            ' If the picker returns Nothing, the starting reference is kept, so after this block
            ' m_pOutputSpRef is not Nothing. The label changes only when a reference was actually
            ' picked.
            If Not (m_pOutputSpRef Is Nothing) Then
                Me.ReferenceLabel.Text = m_pOutputSpRef.Name
            Else
                m_pOutputSpRef = pTempSr
            End If
            EcEnableNext()
        Catch ex As Exception
            MsgBox(StringTable.GetString(190065) & ex.Message)
        Finally
            Dim pTestObj As Object
            pTestObj = pDoc
            ErrorReporter.ReleaseComObject(pTestObj)
            pTestObj = pMap
            ErrorReporter.ReleaseComObject(pTestObj)
        End Try

    End Sub

    ''' <summary>
    ''' Guesses the file's separator from its first non-blank line and up to 100 lines after it.
    ''' Each line casts one vote for the candidate that occurs most often in it. The return is
    ''' 87070, 87081 or 157098, the values BuildFieldMap tests for. A missing file, a file that is
    ''' blank after its first line, or an exception returns 87070.
    ''' </summary>
    Private Function FileCtl(ByVal FileName As String) As String
        Dim pLineCnt As Integer
        Dim pSemicolonCnt As Integer
        Dim pCommaCnt As Integer
        Dim pOtherCnt As Integer
        Dim pFileInfo As New System.IO.FileInfo(FileName)
        Try
            If (pFileInfo.Exists) Then
                Dim objReader As System.IO.StreamReader
                objReader = pFileInfo.OpenText
                Dim strLine As String
                strLine = objReader.ReadLine()
                If Len(strLine) = 0 Then
                    ' Stops at the first non-blank line. Reaching the end while still blank means
                    ' there is nothing to vote on.
                    Do While (Len(strLine) = 0 And objReader.EndOfStream = False)
                        strLine = objReader.ReadLine()
                        If objReader.EndOfStream And Len(strLine) = 0 Then
                            objReader.Close()
                            Return StringTable.GetString(87070)
                        End If
                    Loop
                End If

                pSemicolonCnt = 0
                pCommaCnt = 0
                Dim stringArray() As String
                Dim intValue As Long
                Dim intValue2 As Long
                Dim intValue3 As Long
                For pLineCnt = 0 To 100
                    If strLine Is Nothing Then Exit For

                    strLine = ErrorReporter.EcTrimAll(strLine)

                    ' The UBound of a Split equals the number of times that candidate occurs. For
                    ' example, "a;b;c" split on ";" gives UBound 2.
                    stringArray = Split(strLine, StringTable.GetString(53933))
                    intValue = UBound(stringArray)
                    stringArray = Split(strLine, StringTable.GetString(54618))
                    intValue2 = UBound(stringArray)
                    stringArray = Split(strLine, StringTable.GetString(62870))
                    intValue3 = UBound(stringArray)

                    ' Lines containing none of the three candidates cast no vote.
                    If (intValue = 0 And intValue2 = 0 And intValue3 = 0) Then
                        GoTo skip
                    End If

                    ' When the local separator equals the 53933 candidate, that candidate's count
                    ' is zeroed so it cannot win. Counts 2, 1 and 0 then become 0, 1 and 0, and
                    ' the vote goes to pCommaCnt.
                    If ErrorReporter.EcSeparator() = StringTable.GetString(53933) Then intValue = 0

                    ' The pSemicolonCnt candidate wins a line only when strictly above both
                    ' others, and the pCommaCnt candidate only when strictly above the third.
                    ' Every tie goes to pOtherCnt.
                    If intValue > intValue2 Then
                        If intValue > intValue3 Then
                            pSemicolonCnt += 1
                        Else
                            pOtherCnt += 1
                        End If
                    ElseIf intValue2 > intValue3 Then
                        pCommaCnt += 1
                    Else
                        pOtherCnt += 1
                    End If
skip:
                    strLine = objReader.ReadLine()
                Next
                objReader.Close()
            Else
                Return StringTable.GetString(87070)
            End If
        Catch
            Return StringTable.GetString(87070)
        End Try

        ' The same strict rule applies to the totals. For example, 6, 6 and 0 votes fail both
        ' comparisons and give 157098. A file whose only line is blank casts no votes and also
        ' ends here with 157098.
        If (pSemicolonCnt > pCommaCnt) Then
            If (pSemicolonCnt > pOtherCnt) Then
                Return StringTable.GetString(87070)
            Else
                Return StringTable.GetString(157098)
            End If
        Else
            If pCommaCnt > pOtherCnt Then
                Return StringTable.GetString(87081)
            Else
                Return StringTable.GetString(157098)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the first non-blank line trimmed and, through sSecondLine, the line after it: the
    ''' header and the sample row. Returns empty when the file is missing, holds only blank lines,
    ''' or an error occurs.
    ''' </summary>
    Private Function GetFirstLineDC(ByVal FileName As String, ByRef sSecondLine As String) As String
        Dim pFileInfo As New System.IO.FileInfo(FileName)
        Try
            If (pFileInfo.Exists) Then
                Dim objReader As System.IO.StreamReader
                objReader = pFileInfo.OpenText
                Dim strLine As String
                strLine = objReader.ReadLine()
                If Len(strLine) = 0 Then
                    Do While (Len(strLine) = 0 And objReader.EndOfStream = False)
                        strLine = objReader.ReadLine()
                    Loop
                End If

                If Len(strLine) = 0 Then
                    objReader.Close()
                    Return String.Empty
                End If

                ' Only one row after the header is read. BuildFieldMap compares its piece count
                ' with the header's to decide whether sample values can be paired with names.
                sSecondLine = objReader.ReadLine()
                objReader.Close()

                strLine = ErrorReporter.EcTrimAll(strLine)
                sSecondLine = ErrorReporter.EcTrimAll(sSecondLine)

                Return strLine

            Else
                Return String.Empty
            End If
        Catch
            Return String.Empty
        End Try

    End Function

    Private Sub AttachCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AttachCheck.Click

        Dim sSecondLine As String = String.Empty
        Dim pSeparator As String = ErrorReporter.EcSeparator()

        If Me.AttachCheck.Checked Then

            ' Detects the separator first so the header and sample row are split the same way as
            ' at build time.
            Dim pSeparatorType As String = FileCtl(txtSource.Text)

            Dim firstLine As String = GetFirstLineDC(txtSource.Text, sSecondLine)

            Dim pMapChoice As Dictionary(Of String, String) = BuildFieldMap(firstLine, _
                                                                 sSecondLine, _
                                                                 pSeparatorType)

            ' If the map cannot be built, the box is unticked and the grid stays as it was and
            ' hidden.
            If (Not pMapChoice Is Nothing) Then
                Me.FieldGrid.Rows.Clear()

                Dim pOpt As Integer = 0
                For Each pVal As String In pMapChoice.Keys

                    FieldGrid.Rows.Add()

                    Dim TextValue As String = pVal
                    Dim NumeralValue As String = pMapChoice.Item(pVal)
                    ' Guesses a pattern from each sample value. The no-value marker becomes 56073
                    ' and numbers containing the local separator become 56086 with 2 decimals.
                    ' Other numbers longer than five characters become 56099 and the rest 56119
                    ' with length 118144. Non-numeric text becomes 56073. For example, "12345"
                    ' gives 56119 and "123456" gives 56099.
                    If NumeralValue = StringTable.GetString(220175) Then
                        m_SelFormat = StringTable.GetString(56073)
                        FieldGrid.Item(2, pOpt).Value = StringTable.GetString(190138)
                    ElseIf IsNumeric(NumeralValue) Then
                        If InStr(NumeralValue, pSeparator) > 0 Then
                            m_SelFormat = StringTable.GetString(56086)
                            FieldGrid.Item(3, pOpt).Value = 2
                            FieldGrid.Item(2, pOpt).Value = StringTable.GetString(190138)
                        ElseIf Len(NumeralValue) > 5 Then
                            m_SelFormat = StringTable.GetString(56099)
                            FieldGrid.Item(2, pOpt).Value = StringTable.GetString(190138)
                        Else
                            m_SelFormat = StringTable.GetString(56119)
                            FieldGrid.Item(2, pOpt).Value = StringTable.GetString(118144)
                        End If
                    Else
                        m_SelFormat = StringTable.GetString(56073)
                        FieldGrid.Item(2, pOpt).Value = StringTable.GetString(190138)
                    End If

                    FieldGrid.Item(0, pOpt).Value = TextValue
                    FieldGrid.Item(1, pOpt).Value = m_SelFormat

                    ' Row index for the next value, in step with the rows added since the Clear.
                    pOpt += 1
                Next
            Else
                Me.AttachCheck.Checked = False
                Exit Sub
            End If

            Me.labFields.Visible = True
            Me.FieldGrid.Visible = True
        Else
            ' Unticking only hides the grid. Its rows stay, but FinishClick ignores them while the
            ' box is unchecked.
            Me.labFields.Visible = False
            Me.FieldGrid.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Splits both lines on the separator that FileCtl's result names, then makes a unique field
    ''' name of at most 10 characters from each header piece. Each name is paired with the matching
    ''' sample value, or with the 220175 marker when the two lines have different piece counts.
    ''' Returns Nothing on any exception.
    ''' </summary>
    Friend Function BuildFieldMap(ByVal firstLine As String, _
                                  ByVal secondLine As String, _
                                  ByVal result As String) As Dictionary(Of String, String)

        Dim pHasValues As Boolean
        Dim lineAttributes As Integer
        Dim n As Long
        Dim pMapChoice As New Dictionary(Of String, String)
        Try
            Dim stringArray1() As String
            Dim stringArray1_2() As String
            If result = StringTable.GetString(87070) Then
                stringArray1 = Split(firstLine, StringTable.GetString(53933))
                stringArray1_2 = Split(secondLine, StringTable.GetString(53933))
            ElseIf result = StringTable.GetString(87081) Then
                stringArray1 = Split(firstLine, StringTable.GetString(54618))
                stringArray1_2 = Split(secondLine, StringTable.GetString(54618))
            Else
                stringArray1 = Split(firstLine, StringTable.GetString(62870))
                stringArray1_2 = Split(secondLine, StringTable.GetString(62870))
            End If

            ' A different number of pieces means the sample cannot be paired by position, so every
            ' field gets the marker instead.
            If (UBound(stringArray1) <> UBound(stringArray1_2)) Then
                pHasValues = False
            Else
                pHasValues = True
            End If
            For lineAttributes = 0 To UBound(stringArray1)
                Dim substringArray1 As String = stringArray1(lineAttributes)
                Dim substringArray1Left As String
                substringArray1 = ErrorReporter.EcTrimAll(substringArray1)
                ' Long names keep their first 10 characters. For a repeat, the first 8 characters
                ' plus a counter are used; for example, "Station Name B" after "Station Name A"
                ' becomes "Station_1".
                If Len(substringArray1) > 10 Then
                    substringArray1Left = Strings.Left(substringArray1, 10)
                    If InStr(substringArray1Left, StringTable.GetString(54685)) <> 0 Then 'space
                        substringArray1Left = Replace(substringArray1Left, StringTable.GetString(54685), StringTable.GetString(54621)) 'space - underscore
                    End If
                    If pMapChoice.ContainsKey(substringArray1Left) Then
                        n = 1
                        While pMapChoice.ContainsKey(substringArray1Left)
                            substringArray1Left = Replace(Strings.Left(substringArray1, 8), StringTable.GetString(54685), StringTable.GetString(54621)) & n
                            n += 1
                            ' The counter stops after 98. If the name is still taken then, the Add
                            ' below throws on the duplicate key, and the Catch returns Nothing for
                            ' the whole map.
                            If n > 98 Then Exit While
                        End While
                    End If
                Else
                    ' Only names of 10 characters or fewer are checked against these three
                    ' uppercase forms and replaced. The check ignores case, but the replacement is
                    ' used as returned.
                    If UCase(substringArray1) = StringTable.GetString(153319) Then
                        substringArray1 = StringTable.GetString(86764)
                    ElseIf UCase(substringArray1) = StringTable.GetString(54016) Then
                        substringArray1 = StringTable.GetString(86764)
                    ElseIf UCase(substringArray1) = StringTable.GetString(153308) Then
                        substringArray1 = StringTable.GetString(220186)
                    End If
                    ' Cutting to 8 here leaves room for the counter appended to a duplicate.
                    If Len(substringArray1) > 8 Then
                        substringArray1 = Strings.Left(substringArray1, 8)
                    End If
                    substringArray1Left = substringArray1
                    If InStr(substringArray1Left, StringTable.GetString(54685)) <> 0 Then 'space
                        substringArray1Left = Replace(substringArray1Left, StringTable.GetString(54685), StringTable.GetString(54621)) 'space - underscore
                    End If
                    If pMapChoice.ContainsKey(substringArray1Left) Then
                        n = 1
                        While pMapChoice.ContainsKey(substringArray1Left)
                            ' Shorter names get the counter appended to the name (cut to 8, spaces
                            ' replaced), so the result stays within 10 characters.
                            substringArray1Left = Replace(substringArray1, StringTable.GetString(54685), StringTable.GetString(54621)) & n
                            n += 1
                            If n > 98 Then Exit While
                        End While
                    End If
                End If
                If pHasValues Then
                    pMapChoice.Add(substringArray1Left, stringArray1_2(lineAttributes))
                Else
                    pMapChoice.Add(substringArray1Left, StringTable.GetString(220175)) 'value not present
                End If
            Next lineAttributes

            Return pMapChoice
        Catch
            Return Nothing
        Finally
            ' The Return value has already been taken when Finally runs, so clearing the local
            ' here does not affect what the caller receives.
            pMapChoice = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Turns each grid row into an entry from the field name to its pattern, length and decimals,
    ''' joined by the 53933 string. A row with a Nothing or blank name shows a message and returns
    ''' Nothing. So does any exception, such as a Nothing pattern cell or a length that CInt cannot
    ''' convert.
    ''' </summary>
    Private Function EcSetFields() As Dictionary(Of String, String)
        Dim pMapChoice As Dictionary(Of String, String)
        Dim sTemp As String
        Dim x As Integer
        Dim pMsg As String = String.Empty
        pMapChoice = New Dictionary(Of String, String)

        Try
            pMsg = String.Empty
            Dim pMapRows As Integer = Me.FieldGrid.RowCount - 1

            For x = 0 To pMapRows
                If Me.FieldGrid.Rows.Item(x).Cells(0).Value Is Nothing Then
                    MsgBox(StringTable.GetString(153349), , StringTable.GetString(148))
                    Return Nothing
                Else
                    sTemp = Me.FieldGrid.Rows.Item(x).Cells(0).Value.ToString()
                End If

                If Len(Trim(sTemp)) > 0 Then
                    Dim txt As String = Me.FieldGrid.Rows.Item(x).Cells(1).Value.ToString()
                    Dim pLength As String

                    ' An empty or missing length falls back to the 61621 string. The decimals
                    ' below use the same fallback.
                    If Not (Me.FieldGrid.Rows.Item(x).Cells(2).Value Is Nothing) Then
                        If Len(Me.FieldGrid.Rows.Item(x).Cells(2).Value) = 0 Then
                            pLength = StringTable.GetString(61621)
                        Else
                            pLength = Me.FieldGrid.Rows.Item(x).Cells(2).Value.ToString()
                        End If
                    Else
                        pLength = StringTable.GetString(61621)
                    End If

                    Dim pDecimals As String
                    If Not (Me.FieldGrid.Rows.Item(x).Cells(3).Value Is Nothing) Then
                        If Len(Me.FieldGrid.Rows.Item(x).Cells(3).Value) = 0 Then
                            pDecimals = StringTable.GetString(61621)
                        Else
                            pDecimals = Me.FieldGrid.Rows.Item(x).Cells(3).Value.ToString
                        End If
                    Else
                        pDecimals = StringTable.GetString(61621)
                    End If

                    '
                    ' Check the chosen field type
                    '
                    Select Case txt
                        Case StringTable.GetString(56073), StringTable.GetString(56099), StringTable.GetString(56119)
                            ' A length of zero or less is replaced by the 190138 default for the
                            ' three text and whole-number patterns.
                            If CInt(pLength) <= 0 Then
                                pLength = StringTable.GetString(190138)
                            End If
                        Case StringTable.GetString(56086)
                            If CInt(pLength) <= 0 Then
                                pLength = StringTable.GetString(190138)
                            End If
                            ' Decimals must leave at least one digit of the length. For example,
                            ' length 5 with 6 decimals fails (6 > 4) and the decimals are reset.
                            If CInt(pDecimals) > CInt(pLength) - 1 Then
                                pDecimals = StringTable.GetString(61621)
                            End If

                        ' An unrecognised pattern is logged, but the row is still added below with
                        ' its values unchanged.
                        Case Else
                            pMsg = StringTable.GetString(58176) & sTemp & StringTable.GetString(190143)
                            Dim pCaption As String = StringTable.GetString(52104) & pMsg
                            Dim pTitle As String = StringTable.GetString(48941)
                            Dim pErr As Boolean = False
                            Dim pRes As Boolean = MessageHelper.LogAction(pCaption, pTitle, pErr)
                    End Select
                    Dim pValue As String = txt & StringTable.GetString(53933) & pLength & StringTable.GetString(53933) & pDecimals

                    ' Names are keys, so a repeated name is logged and only its first row is kept.
                    If pMapChoice.ContainsKey(sTemp) = False Then
                        '
                        'write an entry in the field
                        '
                        pMapChoice.Add(sTemp, pValue)
                    Else
                        pMsg = StringTable.GetString(58176) & sTemp & StringTable.GetString(190196)
                        Dim pCaption As String = StringTable.GetString(52104) & pMsg
                        Dim pTitle As String = StringTable.GetString(48941)
                        Dim pErr As Boolean = False
                        Dim pRes As Boolean = MessageHelper.LogAction(pCaption, pTitle, pErr)
                    End If
                Else
                    Dim result As MsgBoxResult = MsgBox(StringTable.GetString(153349), MsgBoxStyle.OkOnly, StringTable.GetString(148))
                    Return Nothing
                End If
            Next x

            Return pMapChoice
        Catch
            Return Nothing
        Finally
        End Try
    End Function
End Class
End Namespace
