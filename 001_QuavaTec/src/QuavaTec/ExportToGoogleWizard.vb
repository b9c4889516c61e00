' Exports the visible feature layers of the ArcMap focus map to a KML file or a zipped KMZ file,
' through a wizard form. The constructor fills a settings grid through getLayers, which stores one
' KmlLayerSettings per layer in m_layerList, keyed by layer name. Grid cell clicks open
' OptionsList or SymbolsList, and the chosen value is written back into the grid. On Finish,
' exportOutput merges each grid row into its stored settings, derives a style dictionary from the
' layer's renderer, and writes styles and then features through one XmlTextWriter. subExportLayer
' writes one KML folder per layer, with a nested folder per style, and hands coordinates over with
' the shared WGS84 reference m_WGS84CS.
Imports System.Xml
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports App

Namespace QuavaTec
    Partial Public Class ExportToGoogleWizard
        Private m_exportContext As ApplicationHost.ExportContext
        ''' <summary>
        ''' Holds the layer settings, keyed by layer name. getLayers adds one KmlLayerSettings per
        ''' listed layer, the grid handlers look entries up by the name in column 0, and
        ''' exportOutput replaces each entry with its filled-in copy. Because the key is the name, a
        ''' second layer whose name is already present is left out of the grid entirely.
        ''' </summary>
        Private m_layerList As Collection = New Collection
        ''' <summary>
        ''' Target geographic reference for every exported coordinate, built once in the
        ''' constructor. getLayers compares each layer's reference with it to pick a transformation,
        ''' and subExportLayer passes it to CreateKMLFeature.
        ''' </summary>
        Private m_WGS84CS As ESRI.ArcGIS.Geometry.ISpatialReference2
        ''' <summary>
        ''' Maps each symbol name shown in SymbolsList to the icon reference read from the message
        ''' table. The constructor fills it in the same order as the list items, and exportOutput
        ''' hands it to ErrorReporter.ExportLayerStyles.
        ''' </summary>
        Private m_layerDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
        ''' <summary>
        ''' Grid cell last clicked, recorded by ResultGrid_CellClick. OptionsList_Click and
        ''' SymbolsList_Click write their choice into this cell, and GridTextBox_KeyPress picks its
        ''' key filter from this column.
        ''' </summary>
        Private m_editColIndex As Integer
        Private m_editRowIndex As Integer
        ''' <summary>
        ''' One cancel tracker is shared by the progress dialog that exportOutput creates and the
        ''' per-feature Continue check in subExportLayer.
        ''' </summary>
        Private m_TrackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel = New ESRI.ArcGIS.Display.CancelTrackerClass
        ''' <summary>
        ''' A new dialog is created for each export in exportOutput, and subExportLayer uses it as a
        ''' step progressor.
        ''' </summary>
        Private m_progDlg As IProgressDialog2
        ''' <summary>
        ''' Holds the last result of m_TrackCancel.Continue; when it is False, subExportLayer stops
        ''' writing the current layer's features.
        ''' </summary>
        Private m_ContinueProgress As Boolean = True
        ''' <summary>
        ''' Set from the licence check in the constructor. When it is False, subExportLayer cuts
        ''' each layer off at a fixed feature count.
        ''' </summary>
        Private m_CompressFiles As Boolean
        ''' <summary>
        ''' Set once the feature-limit message has been logged, so the message appears only once per
        ''' wizard even though every later layer is cut at the same count.
        ''' </summary>
        Private m_NextFileFolder As Boolean = False
        Private m_ExportPageShowCount As Integer = 0

        Private Structure LabelInfo
            Dim labelName As String
            Dim attDictionary As Dictionary(Of String, String)
            Dim labelCoords As String
        End Structure

#Region "Form Code"

        ''' <summary>
        ''' Builds the WGS84 reference before getLayers runs, because getLayers compares every
        ''' layer's spatial reference with m_WGS84CS. When getLayers returns Nothing (an empty map,
        ''' an invalid layer or an error) or an empty collection, the user is warned and the form
        ''' closes from inside the constructor, and the rest of the setup is skipped.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            System.Windows.Forms.Application.DoEvents()
            '
            'Required by the Windows Form Designer
            '
            InitializeComponent()
            '
            'Add any initialization after the InitializeComponent() call
            'create a WGS84 spatial reference 
            Dim pSpatialEnv As ESRI.ArcGIS.Geometry.SpatialReferenceEnvironment = New ESRI.ArcGIS.Geometry.SpatialReferenceEnvironmentClass
            Dim pGeogCS As ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem = pSpatialEnv.CreateGeographicCoordinateSystem(ESRI.ArcGIS.Geometry.esriSRGeoCSType.esriSRGeoCS_WGS1984)
            m_WGS84CS = pGeogCS
            ' Sets the false origin at (-180, -90) with 1,000,000 storage units per degree, so
            ' stored coordinates resolve to one millionth of a degree over the whole longitude and
            ' latitude range.
            m_WGS84CS.SetFalseOriginAndUnits(-180, -90, 1000000)

            Dim pLayerCol As New Collection
            'check if any layers - if none then warn and close form
            With Me
                pLayerCol = .getLayers(g_oMsg.getMessage("all"))
            End With
            If pLayerCol Is Nothing Then
                Dim iRet As MsgBoxResult = MsgBox(g_oMsg.getMessage("toGoogle1"), MsgBoxStyle.OkOnly, g_oMsg.getMessage("toGoogle2"))
                Me.Close()
                Exit Sub
            Else
                If pLayerCol.Count = 0 Then
                    Dim iRet As MsgBoxResult = MsgBox(g_oMsg.getMessage("toGoogle1"), MsgBoxStyle.OkOnly, g_oMsg.getMessage("toGoogle2"))
                    Me.Close()
                    Exit Sub
                End If
            End If

            ' Dictionary.Add throws if two symbol names read from the message table are equal, so
            ' every name key must be distinct. Entry 5 uses the shapePolygon text as its name, and
            ' list item 5 below uses the same text, so names, references and image indexes stay
            ' aligned.
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol0"), g_oMsg.getMessage("googleSymbolHref0"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol1"), g_oMsg.getMessage("googleSymbolHref1"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol2"), g_oMsg.getMessage("googleSymbolHref2"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol3"), g_oMsg.getMessage("googleSymbolHref3"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol4"), g_oMsg.getMessage("googleSymbolHref4"))
            m_layerDictionary.Add(g_oMsg.getMessage("shapePolygon"), g_oMsg.getMessage("googleSymbolHref5"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol6"), g_oMsg.getMessage("googleSymbolHref6"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol7"), g_oMsg.getMessage("googleSymbolHref7"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol8"), g_oMsg.getMessage("googleSymbolHref8"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol9"), g_oMsg.getMessage("googleSymbolHref9"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol10"), g_oMsg.getMessage("googleSymbolHref10"))
            m_layerDictionary.Add(g_oMsg.getMessage("googleSymbol11"), g_oMsg.getMessage("googleSymbolHref11"))

            'load the symbol list using the images stored internally
            Me.SymbolsList.SmallImageList = Me.SymbolImages

            ' The second argument is the item's image index in SymbolImages, matching the number
            ' in its message key. SymbolsList_Click writes an item's text into the grid, so the
            ' grid ends up holding the same text used as m_layerDictionary keys.
            Dim symbolItem0 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol0"), 0)
            Dim symbolItem1 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol1"), 1)
            Dim symbolItem2 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol2"), 2)
            Dim symbolItem3 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol3"), 3)
            Dim symbolItem4 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol4"), 4)
            Dim symbolItem5 As ListViewItem = New ListViewItem(g_oMsg.getMessage("shapePolygon"), 5)
            Dim symbolItem6 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol6"), 6)
            Dim symbolItem7 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol7"), 7)
            Dim symbolItem8 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol8"), 8)
            Dim symbolItem9 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol9"), 9)
            Dim symbolItem10 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol10"), 10)
            Dim symbolItem11 As ListViewItem = New ListViewItem(g_oMsg.getMessage("googleSymbol11"), 11)

            ' A width of -2 tells the WinForms ListView to size the single column to its header,
            ' giving the small-icon list one column.
            Me.SymbolsList.Columns.Add("", -2, HorizontalAlignment.Left)
            Me.SymbolsList.Items.AddRange(New ListViewItem() {symbolItem0, symbolItem1, symbolItem2, symbolItem3, symbolItem4, symbolItem5, symbolItem6, symbolItem7, symbolItem8, symbolItem9, symbolItem10, symbolItem11})
            ' With more than five rows, the grid keeps its height and narrows columns 0, 1 and 4.
            ' Otherwise it shrinks to fit at 20 pixels per row plus 22, so three rows give a
            ' height of 82.
            If Me.ResultGrid.RowCount > 5 Then
                Me.ResultGrid.Columns(0).Width = 85
                Me.ResultGrid.Columns(1).Width = 85
                Me.ResultGrid.Columns(4).Width = 75
            Else
                Me.ResultGrid.Height = (Me.ResultGrid.RowCount * 20) + 22
            End If
            Me.ResultGrid.Refresh()

            ' The licence result decides whether subExportLayer caps the number of features
            ' written per layer.
            m_CompressFiles = LicenseChecker.IsLicensed()

            Me.FirstPage.HelpText = g_oMsg.getMessage("toGoogleDoneHelp")
            Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleHelp")

        End Sub

#End Region

        ''' <summary>
        ''' F1 opens the same help topic as the wizard's Help button.
        ''' </summary>
        Private Sub ExportToGoogle_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            If e.KeyCode = Keys.F1 Then
                Call HelpLauncher.ShowHelp(Me.Handle.ToInt32, g_oMsg.getMessage("toGoogleHelpFile"))
            End If
        End Sub

        Private Sub MainWizard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainWizard.Load
            Me.MainWizard.Width = 680
            Me.MainWizard.pnlHelp.Width = 380
            Me.MainWizard.labTitle.Width = 360
            Me.MainWizard.labDescription.Width = 360
        End Sub

        Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
            Call HelpLauncher.ShowHelp(Me.Handle.ToInt32, g_oMsg.getMessage("toGoogleHelpFile"))
        End Sub

        ''' <summary>
        ''' Cancel closes the wizard only after a Yes in the confirmation box; No leaves the wizard
        ''' on its current page.
        ''' </summary>
        Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
            Dim iRet As MsgBoxResult = MsgBox(g_oMsg.getMessage("closeCancel"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, g_oMsg.getMessage("closeCancelCaption"))
            If iRet = MsgBoxResult.Yes Then
                Me.Close()
            End If
        End Sub

        ''' <summary>
        ''' Leaving the second page enables Finish at once, shrinks the help panel to 50, and moves
        ''' the settings grid to the top so the grid fills the space the help text used. OnMoveBack
        ''' below restores the panel height to 250 from any page.
        ''' </summary>
        Private Sub MainWizard_OnMoveNext(ByVal CurrentPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
            If CurrentPage Is Me.SecondPage Then
                Call Me.checkWizardPageFinish()
                Me.MainWizard.pnlHelp.Height = 50
                Me.SecondPage.HelpText = ""
                Me.SecondPage.Width = 670
                Me.ResultGrid.Top = 10
                Me.ResultGrid.Visible = True
            End If
        End Sub

        Private Sub MainWizard_OnMoveBack(ByVal PreviousPage As ETwizard.WizardPage) Handles MainWizard.OnMoveBack
            Me.MainWizard.pnlHelp.Height = 250
        End Sub

        ''' <summary>
        ''' Gathers the page inputs, runs exportOutput and reports the result. The chosen spatial
        ''' option becomes the message text that exportOutput compares against. If no option is
        ''' checked, spatialRel stays empty and exportOutput treats it like All through its final
        ''' Else branch. CInt on the precision text throws for anything that is not a whole number,
        ''' and the Catch then exits without any message.
        ''' </summary>
        Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick

            'export the layers to KML
            Dim pApp As IApplication = ApplicationHost.ArcApplication
            Dim pMap As ESRI.ArcGIS.Carto.IMap
            Dim pDocument As IMxDocument = pApp.Document
            pMap = pDocument.FocusMap

            Try
                Dim sDlgTitle As String = Me.Text
                Dim sdocName As String = Me.NameTextBox.Text
                Dim sDocDesc As String = Me.DescriptionTextBox.Text
                Dim sOutputPath As String = Me.txtResult.Text
                Dim spatialRel As String = String.Empty
                If AllOption.Checked Then
                    spatialRel = g_oMsg.getMessage("spatialRelation0") 'All
                ElseIf DefaultOption.Checked Then
                    spatialRel = g_oMsg.getMessage("toGoogleWizard49") 'Definition
                ElseIf SelectedOption.Checked Then
                    spatialRel = g_oMsg.getMessage("toGoogleWizard50") 'Selection
                ElseIf VisibleOption.Checked Then
                    spatialRel = g_oMsg.getMessage("toGoogleWizard51") 'Visible
                End If
                Dim nDecimals As Integer = CInt(Me.PrecisionTextBox.Text)
                Dim stypeDefaultLabel As String = String.Empty
                Dim bSuccess As Boolean
                Dim pResultDialog As New ResultDialog
                pResultDialog.Text = sDlgTitle
                Dim sUserName As String = g_oMsg.getMessage("namesUserName")
                Dim bRet As Boolean = MessageHelper.LogAction(sUserName, sDlgTitle, True)

                ' Me.LayersTable and m_layerList are passed ByRef, and exportOutput swaps the
                ' entries in m_layerList for settings merged with the grid rows. Only its Boolean
                ' result decides which messages are logged and shown.
                bSuccess = exportOutput(sdocName, sDocDesc, sOutputPath, spatialRel, nDecimals, Me.LayersTable, m_layerList)
                If bSuccess Then
                    pResultDialog.lblText.Text = g_oMsg.getMessage("completeExp")
                    sUserName = g_oMsg.getMessage("completeMessage")
                    bRet = MessageHelper.LogAction(sUserName, sDlgTitle, True)
                    sUserName = g_oMsg.getMessage("doneExp")
                    bRet = MessageHelper.LogAction(sUserName, "", False)
                Else
                    pResultDialog.lblText.Text = g_oMsg.getMessage("incompExp")
                    sUserName = g_oMsg.getMessage("incompMessage")
                    bRet = MessageHelper.LogAction(sUserName, sDlgTitle, True)
                    sUserName = g_oMsg.getMessage("doneExp")
                    Call MessageHelper.LogAction(sUserName, "", False)
                End If
                ' The result dialog opens at the wizard's position and takes the wizard's owner,
                ' so it still has an owner after the wizard closes.
                pResultDialog.StartPosition = FormStartPosition.Manual
                pResultDialog.Left = Me.Left
                pResultDialog.Top = Me.Top
                pResultDialog.Owner = Me.Owner
                pResultDialog.ShowDialog()
                Call Me.Close()
                Call Me.Finalize()
                Exit Sub

            Catch ex As Exception
                Exit Sub
            Finally
                ' The COM references to the document and the map are released on every exit,
                ' including the early Exit Sub in the Catch.
                ErrorReporter.ReleaseComObject(pDocument)
                ErrorReporter.ReleaseComObject(pMap)
            End Try

        End Sub

        ''' <summary>
        ''' Every edit on the first page rechecks whether Next may be enabled.
        ''' </summary>
        Private Sub NameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NameTextBox.TextChanged
            Call checkWizardPage0()
        End Sub

        Private Sub DescriptionTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DescriptionTextBox.TextChanged
            Call checkWizardPage0()
        End Sub

        ''' <summary>
        ''' Only .kmz files are offered, and cancelling the dialog leaves txtResult unchanged.
        ''' exportOutput chooses between KMZ and plain KML from the last three letters of this path,
        ''' so a path with any other ending is written directly as the XML file.
        ''' </summary>
        Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
            Me.SaveDialog.Filter = "KML Output (*.kmz)|*.kmz" 'export to zip files
            Me.SaveDialog.Title = g_oMsg.getMessage("toKMLType2")
            If Me.SaveDialog.ShowDialog = DialogResult.OK Then
                If Me.SaveDialog.FileName <> String.Empty Then
                    Me.txtResult.Text = Me.SaveDialog.FileName
                Else
                    Me.txtResult.Text = String.Empty
                End If
            End If
            Call checkWizardPage0()
        End Sub

        ''' <summary>
        ''' e.Handled is set from ErrorReporter.CheckIntPoint, so a True result discards the typed
        ''' key before it reaches the box.
        ''' </summary>
        Private Sub PrecisionTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PrecisionTextBox.KeyPress
            Dim pTextBox As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)
            e.Handled = ErrorReporter.CheckIntPoint(pTextBox, e.KeyChar)
        End Sub

        Private Sub PrecisionTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrecisionTextBox.TextChanged
            Call checkWizardPage0()
        End Sub

        ''' <summary>
        ''' Next stays disabled until name, description, output path and precision are all
        ''' non-empty, and each check exits at the first empty box. The method acts on
        ''' MainWizard.CurrentPage, so it affects whichever page is showing when a box changes.
        ''' </summary>
        Private Sub checkWizardPage0()
            If Me.NameTextBox.Text = String.Empty Then
                Me.MainWizard.CurrentPage.NextEnabled = False
                Exit Sub
            End If
            If Me.DescriptionTextBox.Text = String.Empty Then
                Me.MainWizard.CurrentPage.NextEnabled = False
                Exit Sub
            End If
            If Me.txtResult.Text = String.Empty Then
                Me.MainWizard.CurrentPage.NextEnabled = False
                Exit Sub
            End If
            If Me.PrecisionTextBox.Text = String.Empty Then
                Me.MainWizard.CurrentPage.NextEnabled = False
                Exit Sub
            End If
            Me.MainWizard.CurrentPage.NextEnabled = True
        End Sub

        ''' <summary>
        ''' This is the only place Finish is enabled, and no shown code turns it off again.
        ''' </summary>
        Private Sub checkWizardPageFinish()
            Me.MainWizard.CurrentPage.FinishEnabled = True
        End Sub

#Region "Data Flex Grid Code"

        ''' <summary>
        ''' Walks the focus map's layers, including those inside group layers, and adds a grid row
        ''' plus a KmlLayerSettings in m_layerList for each visible feature layer. It returns the
        ''' names it added, or Nothing when the map has no layers, a layer is invalid, or an error
        ''' occurs. A layer with no spatial reference or with an unknown coordinate system jumps to
        ''' ExitLoop. The scan ends there, so later layers are not listed, but the names gathered so
        ''' far are still returned.
        ''' </summary>
        Private Function getLayers(ByVal sWGS84TransDirection As String) As Collection
            'get all layers and put them in the datagrid
            Dim iTransDirection As Integer
            Dim pApp As IApplication = ApplicationHost.ArcApplication
            Dim pEnumLayer As IEnumLayer
            Dim pFeatLayer As IFeatureLayer
            Dim pMap As ESRI.ArcGIS.Carto.IMap
            Dim pDocument As IMxDocument = pApp.Document
            pMap = pDocument.FocusMap
            Dim pLayerList As New Collection
            Try
                If pMap.LayerCount = 0 Then
                    Return Nothing 'exit this function
                End If
                Dim myuid As New ESRI.ArcGIS.esriSystem.UID
                myuid.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}" 'give us all the layers
                pEnumLayer = pMap.Layers(myuid, True)

                pEnumLayer.Reset()
                pFeatLayer = pEnumLayer.Next
                Do Until pFeatLayer Is Nothing
                    ' One invalid layer aborts the whole listing: the user is told, and Nothing is
                    ' returned, which makes the constructor close the wizard.
                    If Not pFeatLayer.Valid Then
                        Dim iRet As MsgBoxResult = MsgBox(g_oMsg.getMessage("invalidlayer") & pFeatLayer.Name & g_oMsg.getMessage("invalidlayer0"), MsgBoxStyle.OkOnly, g_oMsg.getMessage("error"))
                        Return Nothing
                    ElseIf TypeOf pFeatLayer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                        If pFeatLayer.Visible Then
                            'loop thru all layers and add them to the table
                            Dim clayerdef As New ErrorReporter.KmlLayerSettings
                            clayerdef.layerName = pFeatLayer.Name

                            ' Shape types other than these four leave layerType unset, so
                            ' getStyleDictionary skips its marker, line and fill branches for that
                            ' layer.
                            Select Case pFeatLayer.FeatureClass.ShapeType
                                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
                                    clayerdef.layerType = g_oMsg.getMessage("shapePoint")
                                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint
                                    clayerdef.layerType = g_oMsg.getMessage("shapeMultipoint")
                                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                                    clayerdef.layerType = g_oMsg.getMessage("shapePolyline")
                                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                                    clayerdef.layerType = g_oMsg.getMessage("shapePolygon")
                            End Select

                            'get the spatial reference 
                            Dim pFeatureClass As IFeatureClass
                            Dim pGeoDataset As IGeoDataset
                            Dim pSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference2
                            pFeatureClass = pFeatLayer.FeatureClass
                            pGeoDataset = pFeatureClass
                            pSpatialRef = pGeoDataset.SpatialReference
                            clayerdef.spatialReference = pSpatialRef
                            If pSpatialRef Is Nothing Then
                                GoTo ExitLoop
                            ElseIf TypeOf pSpatialRef Is ESRI.ArcGIS.Geometry.IUnknownCoordinateSystem Then
                                GoTo ExitLoop
                            ElseIf pSpatialRef.FactoryCode = m_WGS84CS.FactoryCode Then 'already in WGS84
                                clayerdef.transParam = Nothing
                                clayerdef.projectionType = g_oMsg.getMessage("shapeExportToShape13")
                            Else
                                'need the transformation
                                If Not ErrorReporter.AreSpatialReferencesEqual(pSpatialRef, m_WGS84CS) Then
                                    clayerdef.transParam = ErrorReporter.GetTransformation(pSpatialRef, m_WGS84CS, iTransDirection)
                                    clayerdef.projectionType = g_oMsg.getMessage("shapeExportToShape14")
                                    clayerdef.transDirection = iTransDirection
                                Else
                                    clayerdef.transParam = Nothing
                                    clayerdef.projectionType = g_oMsg.getMessage("style1")
                                End If
                            End If

                            'put information into grid and array for each layer (fieldName and type in Layer)
                            Dim pDataRow As DataRow = Me.LayerDataset.Tables(0).NewRow()
                            pDataRow.Item(g_oMsg.getMessage("toGoogleWizard2")) = pFeatLayer.Name
                            pDataRow.Item(g_oMsg.getMessage("toGoogleWizard3")) = getLayerNameField(pFeatureClass)
                            pDataRow.Item(g_oMsg.getMessage("ETGeoKMLCommon117")) = 0
                            Dim shapeFieldName As String = pFeatureClass.ShapeFieldName
                            Dim pFields As IFields
                            Dim iFieldIndex As Integer
                            Dim pField As IField
                            pFields = pFeatureClass.Fields
                            iFieldIndex = pFields.FindField(shapeFieldName)
                            pField = pFields.Field(iFieldIndex)
                            Dim pGeomDef As IGeometryDef
                            pGeomDef = pField.GeometryDef
                            If pGeomDef.HasZ Then
                                clayerdef.hasZ = True
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard5")) = g_oMsg.getMessage("meter")
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard6")) = g_oMsg.getMessage("meter")
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard9")) = g_oMsg.getMessage("ETGeoKMLCommon111")
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard10")) = False 'Extrude
                            Else
                                clayerdef.hasZ = False
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard5")) = g_oMsg.getMessage("label47") 'None
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard6")) = g_oMsg.getMessage("label47") 'None
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard9")) = g_oMsg.getMessage("label47") 'None
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard10")) = False 'Extrude
                            End If
                            ' layerFields feeds the name-field list in grid column 1, and
                            ' numFields feeds the Z value list; blob and geometry fields are
                            ' excluded from both. In esriFieldType, the types below
                            ' esriFieldTypeString are the integer and floating-point ones, so only
                            ' numeric fields can supply Z values.
                            clayerdef.layerFields = New List(Of String)
                            clayerdef.numFields = New List(Of String)
                            Dim iFieldIndex1 As Integer
                            For iFieldIndex1 = 0 To pFields.FieldCount - 1
                                pField = pFields.Field(iFieldIndex1)
                                If Not pField.Type = esriFieldType.esriFieldTypeBlob And Not pField.Type = esriFieldType.esriFieldTypeGeometry Then
                                    clayerdef.layerFields.Add(pField.Name)
                                    If pField.Type < esriFieldType.esriFieldTypeString Then
                                        clayerdef.numFields.Add(pField.Name)
                                    End If
                                End If
                            Next iFieldIndex1
                            pDataRow.Item(g_oMsg.getMessage("label73")) = g_oMsg.getMessage("vb117")

                            ' Every new row starts with scale 0.8 and labels on. Point layers get
                            ' symbol googleSymbol0 and all other layers googleSymbol9, the same
                            ' text ResultGrid_CellClick restores when labels are turned off for a
                            ' non-point layer.
                            pDataRow.Item(g_oMsg.getMessage("toGoogleWizard12")) = 0.8 'Scale
                            If pFeatLayer.FeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Then
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard11")) = g_oMsg.getMessage("googleSymbol0")
                                pDataRow.Item(g_oMsg.getMessage("vb6112")) = True 'Label
                            Else
                                pDataRow.Item(g_oMsg.getMessage("toGoogleWizard11")) = g_oMsg.getMessage("googleSymbol9")
                                pDataRow.Item(g_oMsg.getMessage("vb6112")) = True 'Label
                            End If
                            ' The row, the returned name and the settings are added together, so
                            ' all three stay in step. The check uses the name as key, so a second
                            ' layer with a name already in m_layerList gets none of them.
                            If m_layerList.Contains(pFeatLayer.Name) = False Then
                                pLayerList.Add(pFeatLayer.Name, pFeatLayer.Name)
                                Me.LayerDataset.Tables(0).Rows.Add(pDataRow)
                                m_layerList.Add(clayerdef, clayerdef.layerName)
                            End If

                        End If
                    End If
                    pFeatLayer = pEnumLayer.Next
                Loop
ExitLoop:
                getLayers = pLayerList

            Catch ex As Exception
                getLayers = Nothing
            Finally
                ErrorReporter.ReleaseComObject(pDocument)
            End Try
        End Function

        ''' <summary>
        ''' Writes the whole KML document and returns True only when every layer is processed
        ''' without an exception. Layers are walked three times in grid-row order. The first pass
        ''' fills each KmlLayerSettings from its row and writes styles through
        ''' ErrorReporter.ExportLayerStyles. The second calls ErrorReporter.AddLayerStyles. The
        ''' third queries features and hands them to subExportLayer. Any exception is logged and
        ''' gives False. An invalid layer returns bSuccess, which is still False at that point.
        ''' </summary>
        Private Function exportOutput(ByVal usrName As String, ByVal usrDesc As String, ByVal outputPath As String,
        ByVal spatialQuery As String, ByVal nDecimals As Integer, ByRef pLayersTable As DataTable, ByRef pLayerList As Collection) As Boolean
            Dim bSuccess As Boolean
            Dim pApp As IApplication = ApplicationHost.ArcApplication
            Dim pFeatLayer As IFeatureLayer
            Dim pMap As ESRI.ArcGIS.Carto.IMap
            Dim pDocument As IMxDocument = pApp.Document
            pMap = pDocument.FocusMap
            Dim sxmlFileName As String 'file
            Dim sFolder As String 'folder
            Dim writer As XmlTextWriter = Nothing
            Dim stmBegin As Double = DateAndTime.Timer
            sFolder = String.Empty
            Try
                ' KMZ output goes through a temporary folder: the XML is written there under the
                ' kmlInternalDoc name and zipped at the end. The folder name is the results
                ' folder, the commonCharDash text and the output name minus its last four
                ' characters, with a counter added if that exists. For Parcels.kmz, with both the
                ' base folder and the variant ending in 1 present, the loop stops at Parcels2.
                Dim sExtension As String = UCase(Strings.Right(outputPath, 3))
                If sExtension = g_oMsg.getMessage("commonKMZ") Then
                    Dim sResultPath As String = TempPathHelpers.GetTemporaryResultsFolder()
                    Dim myFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(outputPath)
                    sFolder = sResultPath & g_oMsg.getMessage("commonCharDash") & Strings.Left(myFileInfo.Name, Len(myFileInfo.Name) - 4)
                    Dim iCount As Integer = 1
                    If My.Computer.FileSystem.DirectoryExists(sFolder) Then
                        Dim sNewFolder As String = sFolder & iCount.ToString
                        While My.Computer.FileSystem.DirectoryExists(sNewFolder)
                            iCount = iCount + 1
                            sNewFolder = sFolder & iCount.ToString
                        End While
                        My.Computer.FileSystem.CreateDirectory(sNewFolder)
                        sFolder = sNewFolder
                    Else
                        My.Computer.FileSystem.CreateDirectory(sFolder)
                    End If
                    sxmlFileName = sFolder & g_oMsg.getMessage("kmlInternalDoc")
                Else
                    sxmlFileName = outputPath
                End If

                ' CheckTime sets how often m_TrackCancel polls for a cancel request when Continue
                ' is called.
                m_TrackCancel.CheckTime = 10

                Dim pProgDlgFactory As IProgressDialogFactory
                pProgDlgFactory = New ProgressDialogFactoryClass
                m_progDlg = pProgDlgFactory.Create(m_TrackCancel, 0)
                Dim sProgTitle As String = g_oMsg.getMessage("formatKML")
                With m_progDlg
                    .CancelEnabled = True
                    .Title = sProgTitle
                    .Description = g_oMsg.getMessage("scanningLayers")
                    .Animation = esriProgressAnimationTypes.esriProgressSpiral
                End With
                'use a system.XML.XMLTextWriter to write the file
                writer = New XmlTextWriter(sxmlFileName, System.Text.Encoding.UTF8)
                writer.Formatting = Formatting.Indented
                'Start the document
                writer.WriteStartDocument()

                ' The root element and the document element opened here stay open through all
                ' three passes, so every layer folder ends up inside the document element. The two
                ' WriteEndElement calls after the loops close them.
                writer.WriteStartElement(g_oMsg.getMessage("toGoogleWizard47"))
                writer.WriteAttributeString(g_oMsg.getMessage("toGoogleWizard48"), g_oMsg.getMessage("commonKMLUrl"))
                writer.WriteStartElement(g_oMsg.getMessage("layerProperty1"))
                writer.WriteElementString(g_oMsg.getMessage("results1"), usrName)

                writer.WriteElementString("visibility", g_oMsg.getMessage("ETGeoKMLCommon158"))

                writer.WriteElementString(g_oMsg.getMessage("snippet"), usrDesc & g_oMsg.getMessage("toGoogleWizard52"))
                m_progDlg.Description = g_oMsg.getMessage("formatLayers")
                Dim cLayerDef As ErrorReporter.KmlLayerSettings
                Dim sLayerName As String
                ' This first pass copies each grid row's values into the stored settings by column
                ' name. CInt, CDbl and CBool throw on an empty or non-numeric cell, which ends the
                ' export through the Catch.
                For Each pRow As DataRow In pLayersTable.Rows
                    sLayerName = pRow(g_oMsg.getMessage("toGoogleWizard2")).ToString
                    ' The layer is looked up again by the name in the row, so the grid name is the
                    ' only link between a row and its map layer.
                    pFeatLayer = LayerLookup.GetFeatureLayer(sLayerName)
                    cLayerDef = CType(pLayerList(sLayerName), ErrorReporter.KmlLayerSettings)
                    cLayerDef.layerFC = pFeatLayer.FeatureClass
                    cLayerDef.layerNameField = CStr(pRow(g_oMsg.getMessage("toGoogleWizard3")))
                    cLayerDef.layerTransparency = CInt(pRow(g_oMsg.getMessage("ETGeoKMLCommon117")))
                    cLayerDef.layerZFrom = CStr(pRow(g_oMsg.getMessage("toGoogleWizard5")))
                    cLayerDef.layerZValue = CStr(pRow(g_oMsg.getMessage("toGoogleWizard6")))
                    cLayerDef.layerZUnits = CStr(pRow(g_oMsg.getMessage("label73")))
                    cLayerDef.settingAltitude = CStr(pRow(g_oMsg.getMessage("toGoogleWizard9")))
                    cLayerDef.bExtrude = CBool(pRow(g_oMsg.getMessage("toGoogleWizard10")))
                    cLayerDef.bLabel = CBool(pRow(g_oMsg.getMessage("vb6112")))
                    cLayerDef.labelSymbol = CStr(pRow(g_oMsg.getMessage("toGoogleWizard11")))
                    cLayerDef.labelScale = CDbl(pRow(g_oMsg.getMessage("toGoogleWizard12")))
                    If Not pFeatLayer.Valid Then
                        Dim iRet As MsgBoxResult = MsgBox(g_oMsg.getMessage("invalidlayer") & pFeatLayer.Name & g_oMsg.getMessage("invalidlayer0"), MsgBoxStyle.OkOnly, g_oMsg.getMessage("error"))
                        Return bSuccess
                    End If
                    If TypeOf pFeatLayer Is IFeatureLayer Then
                        ' getStyleDictionary returns an empty dictionary for unsupported renderers
                        ' and Nothing on error. The third pass skips the empty case through its
                        ' style0 check, while Nothing makes that ContainsKey call throw and fails
                        ' the export.
                        cLayerDef.styleDictionary = getStyleDictionary(pFeatLayer, cLayerDef.layerType, cLayerDef.layerTransparency)
                        ErrorReporter.ExportLayerStyles(cLayerDef, writer, m_layerDictionary)
                    End If
                    ' In the call from MainWizard_FinishClick, pLayerList is m_layerList itself.
                    ' The entry is removed and added back under the same name, so the collection
                    ' the next two passes read holds the settings filled in here.
                    pLayerList.Remove(sLayerName)
                    m_layerList.Add(cLayerDef, sLayerName)
                Next

                m_progDlg.Description = g_oMsg.getMessage("closingLayerFile")
                ' This second pass starts only after every layer's ExportLayerStyles output is
                ' written, so all of that output comes before any AddLayerStyles output in the
                ' document.
                For Each pRow As DataRow In pLayersTable.Rows
                    sLayerName = pRow(g_oMsg.getMessage("toGoogleWizard2")).ToString
                    pFeatLayer = LayerLookup.GetFeatureLayer(sLayerName)
                    cLayerDef = CType(pLayerList(sLayerName), ErrorReporter.KmlLayerSettings)
                    ErrorReporter.AddLayerStyles(cLayerDef, writer)
                Next

                ' This third pass picks features by the spatial option. Definition filters the
                ' feature class with the layer's definition expression, and Selection uses the
                ' layer's selection set. Visible selects the features that intersect the current
                ' map extent. Anything else, including All, takes every feature with no filter.
                For Each pRow As DataRow In pLayersTable.Rows
                    sLayerName = pRow(g_oMsg.getMessage("toGoogleWizard2")).ToString
                    pFeatLayer = LayerLookup.GetFeatureLayer(sLayerName)
                    cLayerDef = CType(pLayerList(sLayerName), ErrorReporter.KmlLayerSettings)
                    Dim pFeatureLayerDefn As IFeatureLayerDefinition
                    Dim layerDefinition As String
                    Dim pFselection As IFeatureSelection
                    Dim pSelectionSet As ISelectionSet
                    Dim pFeatCursor As IFeatureCursor
                    Dim numLayerFeatures As Integer
                    m_progDlg.Description = g_oMsg.getMessage("scanningLayer") & sLayerName
                    Dim thisQueryFilter As IQueryFilter = Nothing
                    'Use the Layer Definition query Filter if any to extract the defined Features
                    If spatialQuery = g_oMsg.getMessage("toGoogleWizard49") Then
                        pFeatureLayerDefn = pFeatLayer
                        layerDefinition = pFeatureLayerDefn.DefinitionExpression
                        'Set the Query Filter
                        thisQueryFilter = New QueryFilter
                        thisQueryFilter.WhereClause = layerDefinition
                        pSelectionSet = Nothing
                        numLayerFeatures = cLayerDef.layerFC.FeatureCount(thisQueryFilter)
                    ElseIf spatialQuery = g_oMsg.getMessage("toGoogleWizard50") Then
                        pFselection = pFeatLayer ' QI
                        'get selection set
                        pSelectionSet = pFselection.SelectionSet
                        'get count 
                        numLayerFeatures = pSelectionSet.Count
                    ElseIf spatialQuery = g_oMsg.getMessage("toGoogleWizard51") Then
                        pFselection = pFeatLayer ' QI
                        'get the extent of the current view
                        Dim pActiveView As IActiveView = pMap
                        Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope = pActiveView.Extent
                        'FIRST we need to get the selection set for the current extent
                        Dim pSpatialFilter As ISpatialFilter = New SpatialFilter
                        pSpatialFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                        pSpatialFilter.Geometry = pEnvelope
                        'Select features but do not add them to the current selection
                        pFselection.SelectFeatures(pSpatialFilter, esriSelectionResultEnum.esriSelectionResultNew, False)
                        'Refresh the screen
                        pFselection.SelectionChanged()
                        'get the selection set 
                        pSelectionSet = pFselection.SelectionSet
                        'get count
                        numLayerFeatures = pSelectionSet.Count
                    Else
                        thisQueryFilter = Nothing
                        pSelectionSet = Nothing
                        numLayerFeatures = cLayerDef.layerFC.FeatureCount(Nothing)
                    End If
                    ' A layer with no matching features is only logged and skipped; it gets no
                    ' folder at all.
                    If numLayerFeatures = 0 Then 'no features at all
                        Dim bRet As Boolean = MessageHelper.LogAction(g_oMsg.getMessage("exportShape240"), g_oMsg.getMessage("vb221"), False)
                    ElseIf Not cLayerDef.styleDictionary.ContainsKey(g_oMsg.getMessage("style0")) Then
                        ' A renderer getStyleDictionary does not turn into styles (unique values of
                        ' several fields, or another type) gives no style0 header: the layer is left out.
                    Else
                        'sort by attribute  
                        pFeatCursor = Nothing
                        ' The style type is part 0 of the style0 header. Simple styles get an
                        ' unsorted cursor, taken from the selection set for Selection and Visible
                        ' and from the feature class otherwise. Unique-value and class-break
                        ' styles get a cursor sorted on the header's field (part 1), so features
                        ' of one style arrive together. Unique values always sort ascending, while
                        ' class breaks use part 3: 1 for ascending, 0 for descending.
                        Dim sStyleType As String = Split(cLayerDef.styleDictionary(g_oMsg.getMessage("style0")), g_oMsg.getMessage("styleSplitLabel"))(0)
                        If sStyleType = g_oMsg.getMessage("style1") Then
                            If spatialQuery = g_oMsg.getMessage("toGoogleWizard50") Or spatialQuery = g_oMsg.getMessage("toGoogleWizard51") Then
                                Dim pcursor As ICursor = Nothing
                                ' ISelectionSet.Search returns its cursor through the ByRef
                                ' argument. thisQueryFilter is Nothing for both Selection and
                                ' Visible, so the whole selection set is read.
                                pSelectionSet.Search(thisQueryFilter, False, pcursor)
                                pFeatCursor = pcursor
                            Else
                                pFeatCursor = cLayerDef.layerFC.Search(thisQueryFilter, False)
                            End If

                        Else
                            Dim labelField As String = Split(cLayerDef.styleDictionary(g_oMsg.getMessage("style0")), g_oMsg.getMessage("styleSplitLabel"))(1)
                            Dim sortOrder As Integer
                            If sStyleType = g_oMsg.getMessage("style2") Then
                                sortOrder = 1
                            Else
                                sortOrder = CInt(Split(cLayerDef.styleDictionary(g_oMsg.getMessage("style0")), g_oMsg.getMessage("styleSplitLabel"))(3))
                            End If
                            pFeatCursor = getExportCursor(cLayerDef.layerFC, labelField, sortOrder, spatialQuery, pSelectionSet, thisQueryFilter)

                        End If
                        'now ok we need to get the z if any

                        Dim dZValue As Double = 0
                        Dim sAltitudeMode As String = String.Empty
                        Dim sExtrude As String = g_oMsg.getMessage("vb112")
                        Dim sTessellate As String = g_oMsg.getMessage("vb112")
                        ' Only a Z From of toGoogleWizard67 takes a fixed number from the Z value
                        ' column, and CDbl throws if that cell does not hold a number. For any
                        ' other option, dZValue stays 0 and is passed on unchanged.
                        If cLayerDef.layerZFrom = g_oMsg.getMessage("toGoogleWizard67") Then
                            dZValue = CDbl(cLayerDef.layerZValue)
                        End If
                        ' Altitude modes ETGeoKMLCommon111 and ETGeoKMLCommon113 allow extrusion.
                        ' Any other mode, and a Z From of label47, give toGoogleWizard56 with
                        ' sTessellate set instead.
                        If Not cLayerDef.layerZFrom = g_oMsg.getMessage("label47") Then 'none
                            If cLayerDef.settingAltitude = g_oMsg.getMessage("ETGeoKMLCommon111") Then
                                sAltitudeMode = g_oMsg.getMessage("toGoogleWizard54")
                                If cLayerDef.bExtrude Then
                                    sExtrude = g_oMsg.getMessage("ETGeoKMLCommon158")
                                End If
                            ElseIf cLayerDef.settingAltitude = g_oMsg.getMessage("ETGeoKMLCommon113") Then
                                sAltitudeMode = g_oMsg.getMessage("toGoogleWizard55")
                                If cLayerDef.bExtrude Then
                                    sExtrude = g_oMsg.getMessage("ETGeoKMLCommon158")
                                End If
                            Else
                                sAltitudeMode = g_oMsg.getMessage("toGoogleWizard56")
                                sTessellate = g_oMsg.getMessage("ETGeoKMLCommon158")
                            End If
                        Else
                            sAltitudeMode = g_oMsg.getMessage("toGoogleWizard56")
                            sTessellate = g_oMsg.getMessage("ETGeoKMLCommon158")
                        End If
                        Dim layerlabelCoords As New Collection
                        Call subExportLayer(cLayerDef, pFeatCursor, numLayerFeatures, writer, nDecimals, dZValue, sAltitudeMode, sExtrude, sTessellate, layerlabelCoords)
                        ' The cursor is released after each layer, so its COM reference is not
                        ' held through the remaining layers.
                        ErrorReporter.ReleaseComObject(pFeatCursor)
                    End If
                Next
                m_progDlg.HideDialog()
                ' DateAndTime.Timer counts seconds since midnight; the difference is the elapsed
                ' export time printed to the debug output.
                Dim stmEnd As Double = DateAndTime.Timer
                Debug.Print(g_oMsg.getMessage("toGoogleWizard57"))
                Debug.Print(g_oMsg.getMessage("toGoogleWizard58") & (stmEnd - stmBegin).ToString)

                ' The first call closes the document element, and the second closes the root
                ' element opened before the layer passes.
                writer.WriteEndElement()
                ''close document 
                writer.WriteEndElement()

                writer.Flush()
                writer.Close()
                ' The writer was closed just above, so the archive reads the complete file. For
                ' KMZ, the archive holds only the temporary XML file, and the temporary folder is
                ' then deleted with everything in it.
                If sExtension = g_oMsg.getMessage("commonKMZ") Then
                    Dim zarchive As ESRI.ArcGIS.esriSystem.IZipArchive = New ESRI.ArcGIS.esriSystem.ZipArchive()
                    zarchive.CreateArchive(outputPath)
                    zarchive.AddFile(sxmlFileName)
                    zarchive.CloseArchive()
                    'now just delete the temporary folder
                    My.Computer.FileSystem.DeleteDirectory(sFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
                End If
                bSuccess = True

            Catch ex As Exception
                ' The exception message is logged through MessageHelper.LogAction; returning False
                ' from inside the Catch still runs the Finally block.
                Dim sMsg As String = g_oMsg.getMessage("incompMessage") & ex.Message
                Dim sSource As String = Me.Name
                Dim bQuery As Boolean = True
                Dim bRet As Boolean = MessageHelper.LogAction(sMsg, sSource, bQuery)
                Me.Name = sSource
                Return False
            Finally
                ' The progress dialog is hidden and the output file closed on every path, errors included.
                m_progDlg.HideDialog()
                If writer IsNot Nothing Then writer.Close()
            End Try

            Return bSuccess

        End Function

        ''' <summary>
        ''' Turns a layer's renderer into a string dictionary. Key style0 holds a header split on
        ''' styleSplitLabel. For unique values the header is the styleUniquePrefix text plus the
        ''' field. For class breaks it is the styleBreaksPrefix text, field, normalization field and
        ''' sort order; a simple renderer gets style1 alone. Other entries hold colour, outline
        ''' colour (the colour again for points and lines) and size, and break classes also add sort
        ''' order and bounds.
        ''' </summary>
        Private Function getStyleDictionary(ByVal pFeatLayer As IFeatureLayer, ByVal sLayerType As String, ByVal dTransparency As Double) As Dictionary(Of String, String)
            Dim bAscending As Boolean
            Dim dBreak, dMinBreak As Double
            Dim iSortOrder As Integer
            Dim pFillSymbol As ESRI.ArcGIS.Display.IFillSymbol
            Dim pLineSymbol As ESRI.ArcGIS.Display.ILineSymbol
            Dim pMarkerSymbol As ESRI.ArcGIS.Display.IMarkerSymbol
            Dim pSymbol As ESRI.ArcGIS.Display.ISymbol
            Dim sColor As String
            Dim styleDictionary As New Dictionary(Of String, String)
            Dim labelDictionary As New Dictionary(Of String, String)
            Dim sLabel, sField, sOutlineColor, sNormField, sSize, sBreakInfo, sFieldName, sValue As String
            Dim pRenderer As IFeatureRenderer
            Dim pGeoLayer As IGeoFeatureLayer
            Dim pLegendInfo As ILegendInfo
            Dim pUVRenderer As IUniqueValueRenderer
            Dim i As Integer
            Dim pCBRenderer As IClassBreaksRenderer
            Dim j As Integer
            Dim pSimpleRenderer As ISimpleRenderer
            Dim sSplit As String
            Try
                pGeoLayer = pFeatLayer
                pRenderer = pGeoLayer.Renderer
                pLegendInfo = pRenderer
                If TypeOf pRenderer Is IUniqueValueRenderer Then
                    pUVRenderer = pRenderer
                    ' A unique-value renderer over several fields is only logged, and the
                    ' dictionary stays empty, so exportOutput leaves the layer out.
                    If pUVRenderer.FieldCount > 1 Then
                        pUVRenderer = Nothing
                        MessageHelper.LogAction(g_oMsg.getMessage("rendererFields1"), g_oMsg.getMessage("rendererFields2"), False)
                    Else
                        sFieldName = pUVRenderer.Field(0)
                        styleDictionary.Add(g_oMsg.getMessage("style0"), g_oMsg.getMessage("styleUniquePrefix") & sFieldName)
                        sValue = pUVRenderer.DefaultLabel
                        pSymbol = pUVRenderer.DefaultSymbol
                        ' DefaultLabel is read but then replaced by the styleDefault text, so the
                        ' default symbol is always stored under that fixed key. getStyleName falls
                        ' back to the same key when a feature's value matches no other entry.
                        sValue = g_oMsg.getMessage("styleDefault")
                        sSplit = g_oMsg.getMessage("styleSplitLabel")
                        If sLayerType = g_oMsg.getMessage("shapePoint") Then
                            pMarkerSymbol = pSymbol
                            sColor = ErrorReporter.ConvertRgbColorToHex(pMarkerSymbol.Color, dTransparency)
                            ' The stored size is the marker size divided by 12, so a 24-point
                            ' marker gives 2 and an 18-point marker gives 1.5.
                            sSize = CStr(pMarkerSymbol.Size / 12)
                            styleDictionary.Add(sValue, sColor & sSplit & sColor & sSplit & sSize)
                        ElseIf sLayerType = g_oMsg.getMessage("shapePolyline") Then
                            pLineSymbol = pSymbol
                            sColor = ErrorReporter.ConvertRgbColorToHex(pLineSymbol.Color, dTransparency)
                            sSize = pLineSymbol.Width.ToString
                            styleDictionary.Add(sValue, sColor & sSplit & sColor & sSplit & sSize)
                        ElseIf sLayerType = g_oMsg.getMessage("shapePolygon") Then
                            pFillSymbol = pSymbol
                            sColor = ErrorReporter.ConvertRgbColorToHex(pFillSymbol.Color, dTransparency)
                            pLineSymbol = pFillSymbol.Outline
                            sOutlineColor = ErrorReporter.ConvertRgbColorToHex(pLineSymbol.Color, dTransparency)
                            sSize = pLineSymbol.Width.ToString
                            styleDictionary.Add(sValue, sColor & sSplit & sOutlineColor & sSplit & sSize)
                        End If
                        ' Each unique value becomes a key with its own symbol. Dictionary.Add
                        ' throws when a value repeats an existing key, such as one equal to the
                        ' styleDefault text, and the Catch then returns Nothing for the whole
                        ' layer.
                        For i = 0 To pUVRenderer.ValueCount - 1
                            sValue = pUVRenderer.Value(i)
                            pSymbol = pUVRenderer.Symbol(sValue)
                            If sLayerType = g_oMsg.getMessage("shapePoint") Then
                                pMarkerSymbol = pSymbol
                                sColor = ErrorReporter.ConvertRgbColorToHex(pMarkerSymbol.Color, dTransparency)
                                sSize = CStr(pMarkerSymbol.Size / 12)
                                styleDictionary.Add(sValue, sColor & g_oMsg.getMessage("styleSplitLabel") & sColor & g_oMsg.getMessage("styleSplitLabel") & sSize)
                            ElseIf sLayerType = g_oMsg.getMessage("shapePolyline") Then
                                pLineSymbol = pSymbol
                                sColor = ErrorReporter.ConvertRgbColorToHex(pLineSymbol.Color, dTransparency)
                                sSize = pLineSymbol.Width.ToString
                                styleDictionary.Add(sValue, sColor & g_oMsg.getMessage("styleSplitLabel") & sColor & g_oMsg.getMessage("styleSplitLabel") & sSize)
                            ElseIf sLayerType = g_oMsg.getMessage("shapePolygon") Then
                                pFillSymbol = pSymbol
                                sColor = ErrorReporter.ConvertRgbColorToHex(pFillSymbol.Color, dTransparency)
                                pLineSymbol = pFillSymbol.Outline
                                sOutlineColor = ErrorReporter.ConvertRgbColorToHex(pLineSymbol.Color, dTransparency)
                                sSize = pLineSymbol.Width.ToString
                                styleDictionary.Add(sValue, sColor & g_oMsg.getMessage("styleSplitLabel") & sOutlineColor & g_oMsg.getMessage("styleSplitLabel") & sSize)
                            End If
                        Next i
                    End If
                ElseIf TypeOf pRenderer Is IClassBreaksRenderer Then
                    pCBRenderer = pRenderer
                    sNormField = pCBRenderer.NormField
                    ' An empty or blank normalization field is stored as the styleNoNormField
                    ' marker. The header therefore always has four parts, and getStyleName can
                    ' tell no normalization apart from a named field.
                    If Len(Trim(sNormField)) = 0 Then
                        sNormField = g_oMsg.getMessage("styleNoNormField")
                    End If
                    sField = pCBRenderer.Field
                    dMinBreak = pCBRenderer.MinimumBreak
                    bAscending = pCBRenderer.SortClassesAscending
                    If bAscending Then
                        iSortOrder = 1
                    Else
                        iSortOrder = 0
                    End If
                    ' Adding style0 before any class means that, enumerated in insertion order,
                    ' style0 comes first. getStyleName counts keys on that basis: the first class
                    ' is at index 1 and the last at Count - 1.
                    styleDictionary.Add(g_oMsg.getMessage("style0"), g_oMsg.getMessage("styleBreaksPrefix") & sField & g_oMsg.getMessage("styleSplitLabel") & sNormField & g_oMsg.getMessage("styleSplitLabel") & CStr(iSortOrder))
                    For j = 0 To pCBRenderer.BreakCount - 1
                        dBreak = pCBRenderer.Break(j)
                        ' Any styleSplitLabel text is removed from a label so the label can serve
                        ' as a key without breaking the split format. A repeated label is skipped
                        ' entirely and dMinBreak is not advanced, so the next new class starts
                        ' from the last stored break. With MinimumBreak 0 and breaks 10, 20 and
                        ' 30, the classes are 0–10, 10–20 and 20–30.
                        sLabel = Replace(pCBRenderer.Label(j), g_oMsg.getMessage("styleSplitLabel"), "")
                        If Not labelDictionary.ContainsKey(sLabel) Then
                            labelDictionary.Add(sLabel, g_oMsg.getMessage("ETGeoKMLCommon158"))
                            sBreakInfo = CStr(iSortOrder) & g_oMsg.getMessage("styleSplitLabel") & CStr(dMinBreak) & g_oMsg.getMessage("styleSplitLabel") & CStr(dBreak)
                            pSymbol = pCBRenderer.Symbol(j)
                            If sLayerType = g_oMsg.getMessage("shapePoint") Then
                                pMarkerSymbol = pSymbol
                                sColor = ErrorReporter.ConvertRgbColorToHex(pMarkerSymbol.Color, dTransparency)
                                sSize = CStr(pMarkerSymbol.Size / 12)
                                ' Colour, outline colour and size go in front of the break data,
                                ' which puts the lower and upper bounds at parts 4 and 5, the
                                ' parts getStyleName reads.
                                sBreakInfo = sColor & g_oMsg.getMessage("styleSplitLabel") & sColor & g_oMsg.getMessage("styleSplitLabel") & sSize & g_oMsg.getMessage("styleSplitLabel") & sBreakInfo
                            ElseIf sLayerType = g_oMsg.getMessage("shapePolyline") Then
                                pLineSymbol = pSymbol
                                sColor = ErrorReporter.ConvertRgbColorToHex(pLineSymbol.Color, dTransparency)
                                sSize = pLineSymbol.Width.ToString
                                sBreakInfo = sColor & g_oMsg.getMessage("styleSplitLabel") & sColor & g_oMsg.getMessage("styleSplitLabel") & sSize & g_oMsg.getMessage("styleSplitLabel") & sBreakInfo
                            ElseIf sLayerType = g_oMsg.getMessage("shapePolygon") Then
                                pFillSymbol = pSymbol
                                sColor = ErrorReporter.ConvertRgbColorToHex(pFillSymbol.Color, dTransparency)
                                pLineSymbol = pFillSymbol.Outline
                                sOutlineColor = ErrorReporter.ConvertRgbColorToHex(pLineSymbol.Color, dTransparency)
                                sSize = pLineSymbol.Width.ToString
                                sBreakInfo = sColor & g_oMsg.getMessage("styleSplitLabel") & sOutlineColor & g_oMsg.getMessage("styleSplitLabel") & sSize & g_oMsg.getMessage("styleSplitLabel") & sBreakInfo
                            End If
                            styleDictionary.Add(sLabel, sBreakInfo)
                            dMinBreak = dBreak
                        End If
                    Next j
                ElseIf TypeOf pRenderer Is ISimpleRenderer Then
                    pSimpleRenderer = pRenderer
                    pSymbol = pSimpleRenderer.Symbol
                    ' style1 is both the header's type and the only style key, so every feature of
                    ' a simple layer shares one style, and subExportLayer writes those features
                    ' straight into the layer folder.
                    styleDictionary.Add(g_oMsg.getMessage("style0"), g_oMsg.getMessage("style1"))
                    If sLayerType = g_oMsg.getMessage("shapePoint") Then
                        pMarkerSymbol = pSymbol
                        sColor = ErrorReporter.ConvertRgbColorToHex(pMarkerSymbol.Color, dTransparency)
                        sSize = CStr(pMarkerSymbol.Size / 12)
                        styleDictionary.Add(g_oMsg.getMessage("style1"), sColor & g_oMsg.getMessage("styleSplitLabel") & sColor & g_oMsg.getMessage("styleSplitLabel") & sSize)
                    ElseIf sLayerType = g_oMsg.getMessage("shapePolyline") Then
                        pLineSymbol = pSymbol
                        sColor = ErrorReporter.ConvertRgbColorToHex(pLineSymbol.Color, dTransparency)
                        sSize = pLineSymbol.Width.ToString
                        styleDictionary.Add(g_oMsg.getMessage("style1"), sColor & g_oMsg.getMessage("styleSplitLabel") & sColor & g_oMsg.getMessage("styleSplitLabel") & sSize)
                    ElseIf sLayerType = g_oMsg.getMessage("shapePolygon") Then
                        pFillSymbol = pSymbol
                        sColor = ErrorReporter.ConvertRgbColorToHex(pFillSymbol.Color, dTransparency)
                        pLineSymbol = pFillSymbol.Outline
                        sOutlineColor = ErrorReporter.ConvertRgbColorToHex(pLineSymbol.Color, dTransparency)
                        sSize = pLineSymbol.Width.ToString
                        styleDictionary.Add(g_oMsg.getMessage("style1"), sColor & g_oMsg.getMessage("styleSplitLabel") & sOutlineColor & g_oMsg.getMessage("styleSplitLabel") & sSize)
                    End If
                Else
                    ' Any other renderer leaves the dictionary empty, and exportOutput skips
                    ' layers whose dictionary has no style0.
                    pRenderer = Nothing
                End If
                getStyleDictionary = styleDictionary
            Catch ex As Exception
                Dim sMsg As String = g_oMsg.getMessage("errMsg") & Err.Description & ErrorReporter.GetErrorLocation()
                Dim sSource As String = g_oMsg.getMessage("toGoogleWizard78")
                Dim bQuery As Boolean = False
                MessageHelper.LogAction(sMsg, sSource, bQuery)
                getStyleDictionary = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Finds the style for one feature and returns the layer name, the commonCharDash text and
        ''' the style key. It returns an empty string when the style field is missing, the value is
        ''' null, no class fits, the style type is neither style2 nor style3, or an error occurs.
        ''' subExportLayer uses the text after the name and dash as the subfolder name, so an empty
        ''' result puts the feature directly in the layer folder.
        ''' </summary>
        Private Function getStyleName(ByVal pFeature As IFeature, ByVal sLayerName As String, ByVal styleDictionary As Dictionary(Of String, String)) As String
            Dim iNormIndex As Integer
            Dim bFound, bNormalize As Boolean
            Dim dMaxBreak, dMinBreak, dNormValue, dRatio, dValue As Double
            Dim iKeyIndex As Long
            Dim sKey As String
            Dim pFields As IFields
            Dim sNormField As String
            Dim sStyleName As String = String.Empty
            Dim oValue As Object
            Dim sStyleKey As String = String.Empty
            Dim iFieldIndex As Integer
            Dim sField, sStyleType, sStyleInfo As String
            Try
                sStyleInfo = styleDictionary(g_oMsg.getMessage("style0"))
                sStyleType = Split(sStyleInfo, g_oMsg.getMessage("styleSplitLabel"))(0)
                sField = Split(sStyleInfo, g_oMsg.getMessage("styleSplitLabel"))(1)
                pFields = pFeature.Fields
                iFieldIndex = pFields.FindField(sField)
                If iFieldIndex = -1 Then
                    Return String.Empty
                End If
                ' Unique values compare the field value, as text, with every key except style0 in
                ' a linear search. A value with no matching key gets the styleDefault key; a null
                ' also does, since DBNull becomes empty text. A value of 3 matches a key "3" but
                ' not "3.0".
                If sStyleType = g_oMsg.getMessage("style2") Then
                    oValue = pFeature.Value(iFieldIndex).ToString
                    bFound = False
                    For Each sKey In styleDictionary.Keys
                        If Not sKey = g_oMsg.getMessage("style0") Then
                            If CStr(oValue) = sKey Then
                                bFound = True
                                sStyleKey = sKey
                                Exit For
                            End If
                        End If
                    Next
                    If Not bFound Then
                        sStyleKey = g_oMsg.getMessage("styleDefault")
                    End If
                    sStyleName = sLayerName & g_oMsg.getMessage("commonCharDash") & sStyleKey
                ElseIf sStyleType = g_oMsg.getMessage("style3") Then
                    If pFeature.Value(iFieldIndex) Is Nothing OrElse IsDBNull(pFeature.Value(iFieldIndex)) Then
                        Return String.Empty
                    End If
                    ' A null class-break value returns no style before any class is tested.
                    dValue = CDbl(pFeature.Value(iFieldIndex))
                    sNormField = Split(sStyleInfo, g_oMsg.getMessage("styleSplitLabel"))(2)
                    If sNormField = g_oMsg.getMessage("styleNoNormField") Then
                        bNormalize = False
                    Else
                        iNormIndex = pFields.FindField(sNormField)
                        If iNormIndex = -1 Then
                            bNormalize = False
                        Else
                            bNormalize = True
                        End If
                    End If
                    ' iKeyIndex counts every key, style0 included, so with style0 stored first,
                    ' the first class is index 1 and the last class is Count - 1.
                    iKeyIndex = 0
                    For Each sKey In styleDictionary.Keys
                        If Not sKey = g_oMsg.getMessage("style0") Then
                            sStyleInfo = styleDictionary(sKey)
                            dMinBreak = CDbl(Split(sStyleInfo, g_oMsg.getMessage("styleSplitLabel"))(4))
                            dMaxBreak = CDbl(Split(sStyleInfo, g_oMsg.getMessage("styleSplitLabel"))(5))
                            ' With normalization, the value is divided by the normalization field,
                            ' and a null or zero divisor gives no style. The first class takes any
                            ' ratio up to its upper bound, and the last any ratio from its lower
                            ' bound. With classes 0–10 and 10–20, a value of 50 over 10 gives 5
                            ' and lands in the first class, while 250 over 10 gives 25 and lands
                            ' in the last.
                            If bNormalize Then
                                If pFeature.Value(iNormIndex) Is Nothing OrElse IsDBNull(pFeature.Value(iNormIndex)) Then
                                    Return String.Empty
                                End If
                                dNormValue = CDbl(pFeature.Value(iNormIndex))
                                If dNormValue = 0 Then
                                    Return String.Empty
                                End If
                                dRatio = dValue / dNormValue
                                ' On the ratio path, the first class (iKeyIndex 1, after the style0
                                ' header) has no lower bound and the one at Count - 1 has no upper bound.
                                If iKeyIndex = 1 Then
                                    If dRatio <= dMaxBreak Then
                                        sStyleKey = sKey
                                        sStyleName = sLayerName & g_oMsg.getMessage("commonCharDash") & sStyleKey
                                        Exit For
                                    End If
                                ElseIf iKeyIndex = styleDictionary.Count - 1 Then
                                    If dRatio >= dMinBreak Then
                                        sStyleKey = sKey
                                        sStyleName = sLayerName & g_oMsg.getMessage("commonCharDash") & sStyleKey
                                        Exit For
                                    End If
                                ElseIf dRatio >= dMinBreak And dRatio <= dMaxBreak Then
                                    sStyleKey = sKey
                                    sStyleName = sLayerName & g_oMsg.getMessage("commonCharDash") & sStyleKey
                                    Exit For
                                End If
                            ElseIf dValue >= dMinBreak And dValue <= dMaxBreak Then
                                sStyleKey = sKey
                                sStyleName = sLayerName & g_oMsg.getMessage("commonCharDash") & sStyleKey
                                Exit For
                            End If
                        End If
                        iKeyIndex = iKeyIndex + 1
                    Next
                Else
                    Return String.Empty
                End If
                Return sStyleName
            Catch ex As Exception
                Dim sMsg As String = g_oMsg.getMessage("errMsg") & Err.Description & ErrorReporter.GetErrorLocation()
                Dim sSource As String = g_oMsg.getMessage("toGoogleWizard79")
                Dim bQuery As Boolean = False
                Dim bRet As Boolean = MessageHelper.LogAction(sMsg, sSource, bQuery)
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Picks the default label field. A field with the name message's text is tried first, then
        ''' one named with the vb6112 text, then the first field whose type comes before
        ''' esriFieldTypeDate in the enumeration, that is, a numeric or string field. It returns
        ''' empty text when no field qualifies or on error.
        ''' </summary>
        Private Function getLayerNameField(ByVal pFC As IFeatureClass) As String
            'here we look for a name field, then a label field, then the first string or numeric field and use that
            Dim layerField As String = String.Empty
            Try
                If Not pFC.FindField(g_oMsg.getMessage("name")) = -1 Then
                    Return g_oMsg.getMessage("name")
                ElseIf Not pFC.FindField(g_oMsg.getMessage("vb6112")) = -1 Then
                    Return g_oMsg.getMessage("vb6112")
                End If
                'go thru string attributes
                Dim pFields As IFields
                pFields = pFC.Fields
                Dim i As Integer
                For i = 0 To pFields.FieldCount - 1
                    Dim pField As IField
                    pField = pFields.Field(i)
                    If pField.Type < esriFieldType.esriFieldTypeDate Then
                        layerField = pField.Name
                        Exit For
                    End If
                Next i
                getLayerNameField = layerField

            Catch ex As Exception
                Dim sMsg As String = g_oMsg.getMessage("errMsg") & Err.Description & ErrorReporter.GetErrorLocation()
                Dim sSource As String = g_oMsg.getMessage("toGoogleWizard80")
                Dim bQuery As Boolean = False
                MessageHelper.LogAction(sMsg, sSource, bQuery)
                getLayerNameField = String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Returns a cursor sorted on the field named by sortField. It runs over the selection set
        ''' for the toGoogleWizard50 and 51 options, and over the whole table filtered by pQueryFilter
        ''' otherwise. OrderSortType 1 sorts ascending; any other value sorts descending. Returns
        ''' Nothing on error.
        ''' </summary>
        Private Function getExportCursor(ByVal pFeatureClass As IFeatureClass, ByVal sortField As String,
        ByVal OrderSortType As Integer, ByVal spatialQuery As String, ByVal pSelectionSet As ISelectionSet, ByVal pQueryFilter As IQueryFilter) As IFeatureCursor
            'sort the features on the given field
            Try
                Dim pTable As ITable
                pTable = pFeatureClass

                'Define a new table sort
                Dim pTableSort As ITableSort
                pTableSort = New TableSort

                'Set the properties based upon the object type
                With pTableSort
                    ' - Assign a chosen selection set or the entire table
                    If spatialQuery = g_oMsg.getMessage("toGoogleWizard50") Or spatialQuery = g_oMsg.getMessage("toGoogleWizard51") Then 'selected or visible
                        ' The sort runs over either the selection set or the whole table, never
                        ' both. The query filter applies in both cases and may be Nothing, which
                        ' means no filtering.
                        .SelectionSet = pSelectionSet
                    Else
                        .Table = pTable
                    End If

                    .QueryFilter = pQueryFilter
                    'Set the Fields to sort by
                    If OrderSortType = 1 Then
                        .Ascending(sortField) = True
                    Else
                        .Ascending(sortField) = False
                    End If

                    'Set the fields to query (will always be the sorted fields)
                    .Fields = sortField
                End With
                ''Sort the features
                pTableSort.Sort(Nothing)

                ' Rows hands the sorted rows back as a cursor. exportOutput passes it to
                ' subExportLayer, which reads it with NextFeature.
                getExportCursor = pTableSort.Rows
                Return getExportCursor

            Catch ex As Exception
                Dim sMsg As String = g_oMsg.getMessage("errMsg") & Err.Description & ErrorReporter.GetErrorLocation()
                Dim sSource As String = g_oMsg.getMessage("toGoogleWizard66")
                Dim bQuery As Boolean = False
                Dim bRet As Boolean = MessageHelper.LogAction(sMsg, sSource, bQuery)
                Return Nothing
            End Try

        End Function

        Private Sub ResultGrid_CellMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ResultGrid.CellMouseUp

        End Sub

        Private Sub ResultGrid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ResultGrid.CellContentClick

        End Sub

        Private Sub ResultGrid_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ResultGrid.CellLeave

        End Sub

        ''' <summary>
        ''' Runs on every grid click. It first normalises transparency (column 2), Z value (column
        ''' 4) and scale (column 10) in every row, then opens the editor for the clicked cell.
        ''' Columns 1, 3, 5 and 6 show OptionsList over the cell, and column 9 shows SymbolsList.
        ''' Columns 4, 7 and 8 either set the value or read-only state directly, or, for column 4,
        ''' list numeric fields. Any exception is swallowed, leaving the lists as they were.
        ''' </summary>
        Private Sub ResultGrid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ResultGrid.CellClick

            Try
                m_editColIndex = e.ColumnIndex
                m_editRowIndex = e.RowIndex
                'set defaults - transp, Z value and scale - if these are null (not set) set them to default;
                'a Z value that names the chosen numeric field (Z from the field option) is kept
                Dim rIndex As Integer
                For rIndex = 0 To Me.ResultGrid.RowCount - 1
                    If Not Me.ResultGrid.Rows(rIndex).Cells(2).Value Is Nothing Then
                        If Not IsNumeric(Me.ResultGrid.Rows(rIndex).Cells(2).Value) Then
                            Me.ResultGrid.Rows(rIndex).Cells(2).Value = 0
                        End If
                    Else
                        Me.ResultGrid.Rows(rIndex).Cells(2).Value = 0
                    End If
                    ' A non-numeric Z value is kept when column 3 holds the unitFeet option,
                    ' because that option stores a numeric field's name in column 4; any other
                    ' non-numeric entry becomes 0.
                    If Not Me.ResultGrid.Rows(rIndex).Cells(4).Value Is Nothing Then
                        If Not IsNumeric(Me.ResultGrid.Rows(rIndex).Cells(4).Value) AndAlso Convert.ToString(Me.ResultGrid.Rows(rIndex).Cells(3).Value) <> g_oMsg.getMessage("unitFeet") Then
                            Me.ResultGrid.Rows(rIndex).Cells(4).Value = 0
                        End If
                    Else
                        Me.ResultGrid.Rows(rIndex).Cells(4).Value = 0
                    End If
                    If Not Me.ResultGrid.Rows(rIndex).Cells(10).Value Is Nothing Then
                        If Not IsNumeric(Me.ResultGrid.Rows(rIndex).Cells(10).Value) Then
                            Me.ResultGrid.Rows(rIndex).Cells(10).Value = 0.8
                        End If
                    Else
                        Me.ResultGrid.Rows(rIndex).Cells(10).Value = 0.8
                    End If

                Next

                ' A click on a header (row index -1) only hides OptionsList; the defaults above
                ' have already been applied.
                If m_editRowIndex < 0 Then
                    Me.OptionsList.Visible = False
                    Exit Sub
                End If

                Dim sCurrentColVal As String = Me.ResultGrid.Item(m_editColIndex, m_editRowIndex).Value.ToString
                Me.OptionsList.Visible = False
                'reset the vis
                Me.SymbolsList.Visible = False

                Dim rFlex As Rectangle = Me.ResultGrid.GetCellDisplayRectangle(m_editColIndex, m_editRowIndex, True)

                Dim sLayerName As String = Me.ResultGrid(0, m_editRowIndex).Value.ToString

                ' The popup's top-left corner is the clicked cell's rectangle shifted by the
                ' wizard, page and grid offsets, so the list appears over the cell.
                Dim sLeft As Integer = (Me.MainWizard.Left + Me.SecondPage.Left + Me.ResultGrid.Left) + rFlex.Left
                Dim [sTop] As Integer = (Me.MainWizard.Top + Me.SecondPage.Top + Me.ResultGrid.Top) + rFlex.Top
                Dim sWidth As Integer = Me.ResultGrid.Item(m_editColIndex, m_editRowIndex).Size.Width
                Dim sHeight As Integer
                Dim sZUnits() As String = {g_oMsg.getMessage("meter"), g_oMsg.getMessage("unitFeet"), g_oMsg.getMessage("toGoogleWizard67"), g_oMsg.getMessage("label47")}
                Dim sZUnitsUS() As String = {g_oMsg.getMessage("unitFeet"), g_oMsg.getMessage("toGoogleWizard67"), g_oMsg.getMessage("label47")}
                ' The list is rebuilt on every click, so options removed for one layer come back
                ' for the next one.
                Dim sZUnitsislabel As New List(Of String) From {g_oMsg.getMessage("meter"), g_oMsg.getMessage("unitFeet"), g_oMsg.getMessage("toGoogleWizard67"), g_oMsg.getMessage("label47")}

                Dim ZUnitsIslabel() As String = {g_oMsg.getMessage("vb117"), g_oMsg.getMessage("vb118")}
                Dim sAltitude() As String = {g_oMsg.getMessage("ETGeoKMLCommon111"), g_oMsg.getMessage("ETGeoKMLCommon113")}

                Dim pLayerdef As ErrorReporter.KmlLayerSettings = CType(m_layerList(sLayerName), ErrorReporter.KmlLayerSettings)
                Select Case m_editColIndex
                    Case 1 'name field
                        Me.OptionsList.DataSource = pLayerdef.layerFields
                        ' Popup height is 80 for more than five items and 15 per item otherwise,
                        ' so four items give 60.
                        If Me.OptionsList.Items.Count > 5 Then
                            sHeight = 80
                        Else
                            sHeight = Me.OptionsList.Items.Count * 15
                        End If
                        Me.OptionsList.Location = New Point(sLeft, [sTop])
                        Me.OptionsList.Width = sWidth + 40
                        Me.OptionsList.Height = sHeight
                        Me.OptionsList.SelectedItem = sCurrentColVal
                        Me.OptionsList.Visible = True
                        Me.OptionsList.BringToFront()
                    Case 3 'z from
                        ' meter is offered only for layers whose shape field has Z values, the
                        ' same case in which getLayers makes it the default.
                        If Not pLayerdef.hasZ Then
                            Dim isremoved As Boolean = sZUnitsislabel.Remove(g_oMsg.getMessage("meter"))
                        End If
                        If pLayerdef.numFields.Count < 1 Then
                            sZUnitsislabel.Remove(g_oMsg.getMessage("commonField"))
                        End If
                        Me.OptionsList.DataSource = sZUnitsislabel
                        If Me.OptionsList.Items.Count > 5 Then
                            sHeight = 80
                        Else
                            sHeight = Me.OptionsList.Items.Count * 15
                        End If
                        Me.OptionsList.Location = New Point(sLeft, [sTop])
                        Me.OptionsList.Width = sWidth + 40
                        Me.OptionsList.Height = sHeight
                        Me.OptionsList.SelectedItem = sCurrentColVal
                        Me.OptionsList.Visible = True
                        Me.OptionsList.BringToFront()

                    ' The Z value cell depends on the Z From option in column 3. meter and label47
                    ' fix the cell to that text and lock it. unitFeet lists the numeric fields,
                    ' with a height of 30 for a single field. toGoogleWizard67 unlocks the cell
                    ' for a typed number, which GridTextBox_KeyPress filters.
                    Case 4 'z value
                        Dim sOption As String = Me.ResultGrid(3, m_editRowIndex).Value.ToString
                        If sOption = g_oMsg.getMessage("meter") Then
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).Value = g_oMsg.getMessage("meter")
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).ReadOnly = True
                        ElseIf sOption = g_oMsg.getMessage("unitFeet") Then  'field?
                            Me.OptionsList.DataSource = pLayerdef.numFields
                            If Me.OptionsList.Items.Count > 5 Then
                                sHeight = 80
                            ElseIf Me.OptionsList.Items.Count > 1 Then
                                sHeight = Me.OptionsList.Items.Count * 15
                            Else
                                sHeight = 30
                            End If
                            Me.OptionsList.Location = New Point(sLeft, [sTop])
                            Me.OptionsList.Width = sWidth + 40
                            Me.OptionsList.Height = sHeight
                            If Me.OptionsList.Items.Contains(sCurrentColVal) Then
                                Me.OptionsList.SelectedItem = sCurrentColVal
                            End If
                            Me.OptionsList.Visible = True
                            Me.OptionsList.BringToFront()
                        ElseIf sOption = g_oMsg.getMessage("toGoogleWizard67") Then
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).Selected = True
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).ReadOnly = False
                        ElseIf sOption = g_oMsg.getMessage("label47") Then
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).Value = g_oMsg.getMessage("label47")
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).ReadOnly = True
                        End If

                    Case 5 'z units
                        Me.OptionsList.DataSource = ZUnitsIslabel
                        If Me.OptionsList.Items.Count > 5 Then
                            sHeight = 80
                        Else
                            sHeight = Me.OptionsList.Items.Count * 15
                        End If
                        Me.OptionsList.Location = New Point(sLeft, [sTop])
                        Me.OptionsList.Width = sWidth + 40
                        Me.OptionsList.Height = sHeight
                        Me.OptionsList.SelectedItem = sCurrentColVal
                        Me.OptionsList.Visible = True
                        Me.OptionsList.BringToFront()
                    ' Altitude modes are offered only when Z From is meter, unitFeet or
                    ' toGoogleWizard67. Otherwise the cell is forced to label47, matching
                    ' exportOutput, which uses toGoogleWizard56 when Z From is label47.
                    Case 6 'altitude mode
                        Dim sZFROM As String = Me.ResultGrid(3, m_editRowIndex).Value.ToString
                        If sZFROM = g_oMsg.getMessage("meter") Or sZFROM = g_oMsg.getMessage("unitFeet") _
                        Or sZFROM = g_oMsg.getMessage("toGoogleWizard67") Then
                            Me.OptionsList.DataSource = sAltitude
                            If Me.OptionsList.Items.Count > 5 Then
                                sHeight = 80
                            Else
                                sHeight = Me.OptionsList.Items.Count * 15
                            End If
                            Me.OptionsList.Location = New Point(sLeft, [sTop])
                            Me.OptionsList.Width = sWidth + 40
                            Me.OptionsList.Height = sHeight
                            Me.OptionsList.SelectedItem = sCurrentColVal
                            Me.OptionsList.Visible = True
                            Me.OptionsList.BringToFront()
                        Else
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).Value = g_oMsg.getMessage("label47")
                        End If
                    ' Extrude is forced off and locked while Z From is label47, since exportOutput
                    ' applies extrusion only for the two altitude modes ETGeoKMLCommon111 and
                    ' ETGeoKMLCommon113.
                    Case 7 'extrude
                        Dim sZFROM As String = Me.ResultGrid(3, m_editRowIndex).Value.ToString
                        If sZFROM = g_oMsg.getMessage("label47") Then
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).Value = False
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).ReadOnly = True
                        Else
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).ReadOnly = False
                        End If
                    ' Point layers are always labelled, and their cell is locked. For other
                    ' layers, the symbol in column 9 follows the label box: checked gives label47,
                    ' unchecked gives googleSymbol9. EditedFormattedValue includes an uncommitted
                    ' checkbox edit.
                    Case 8 'label
                        If pLayerdef.layerType = g_oMsg.getMessage("shapePoint") Then
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).Value = True
                            Me.ResultGrid(m_editColIndex, m_editRowIndex).ReadOnly = True
                        Else
                            Dim pChecked As Boolean = CBool(Me.ResultGrid(m_editColIndex, m_editRowIndex).EditedFormattedValue)
                            If pChecked Then
                                Me.ResultGrid.Item(9, m_editRowIndex).Value = g_oMsg.getMessage("label47")
                            Else
                                Me.ResultGrid.Item(9, m_editRowIndex).Value = g_oMsg.getMessage("googleSymbol9")
                            End If
                        End If
                    ' The symbol picker opens for point layers, and for other layers only while
                    ' column 8 (label) is checked; the empty branch is the case in which nothing
                    ' opens.
                    Case 9 'symbol
                        Dim pCheck As Boolean = CBool(Me.ResultGrid.Item(8, m_editRowIndex).Value)
                        If Not pLayerdef.layerType = g_oMsg.getMessage("shapePoint") And Not pCheck Then
                        Else
                            Me.SymbolsList.Location = New Point(sLeft, [sTop])
                            Me.SymbolsList.Width = sWidth + 40
                            Me.SymbolsList.Height = 80
                            Me.SymbolsList.Visible = True
                            Me.SymbolsList.BringToFront()
                        End If

                End Select

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Writes the chosen text into the cell recorded by CellClick and hides the list. For the Z
        ''' From column, it also keeps columns 4, 6 and 7 consistent. meter copies meter into Z
        ''' value, and unitFeet clears a Z value that is not a numeric field name. toGoogleWizard67
        ''' replaces a non-numeric Z value with vb112. label47 sets Z value and altitude to label47
        ''' and extrude to off. Every option except label47 turns an altitude of label47 into
        ''' ETGeoKMLCommon111.
        ''' </summary>
        Private Sub OptionsList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionsList.Click
            Try
                Me.ResultGrid(m_editColIndex, m_editRowIndex).Value = Me.OptionsList.Text
                Me.OptionsList.Visible = False
                Dim pLayerdef As ErrorReporter.KmlLayerSettings
                Dim sLayerName As String = Me.ResultGrid(0, m_editRowIndex).Value.ToString
                pLayerdef = CType(m_layerList(sLayerName), ErrorReporter.KmlLayerSettings)
                If m_editColIndex = 3 Then 'z from
                    'set the value and altitude columns
                    If Me.OptionsList.Text = g_oMsg.getMessage("meter") Then
                        Me.ResultGrid(4, m_editRowIndex).Value = g_oMsg.getMessage("meter")
                        If Me.ResultGrid(6, m_editRowIndex).Value.ToString = g_oMsg.getMessage("label47") Then
                            Me.ResultGrid(6, m_editRowIndex).Value = g_oMsg.getMessage("ETGeoKMLCommon111")
                        End If
                    ElseIf Me.OptionsList.Text = g_oMsg.getMessage("unitFeet") Then
                        Dim testValue As String = Me.ResultGrid(4, m_editRowIndex).Value.ToString
                        If Not pLayerdef.numFields.Contains(testValue) Then Me.ResultGrid(4, m_editRowIndex).Value = String.Empty
                        If Me.ResultGrid(6, m_editRowIndex).Value.ToString = g_oMsg.getMessage("label47") Then
                            Me.ResultGrid(6, m_editRowIndex).Value = g_oMsg.getMessage("ETGeoKMLCommon111")
                        End If
                    ElseIf Me.OptionsList.Text = g_oMsg.getMessage("toGoogleWizard67") Then
                        If Not IsNumeric(Me.ResultGrid(4, m_editRowIndex).Value) Then Me.ResultGrid(4, m_editRowIndex).Value = g_oMsg.getMessage("vb112")
                        'set the altitude mode to the default value to avoid confusion
                        If Me.ResultGrid(6, m_editRowIndex).Value.ToString = g_oMsg.getMessage("label47") Then
                            Me.ResultGrid(6, m_editRowIndex).Value = g_oMsg.getMessage("ETGeoKMLCommon111")
                        End If
                    ElseIf Me.OptionsList.Text = g_oMsg.getMessage("label47") Then
                        Me.ResultGrid(4, m_editRowIndex).Value = g_oMsg.getMessage("label47")
                        Me.ResultGrid(6, m_editRowIndex).Value = g_oMsg.getMessage("label47")
                        Me.ResultGrid(7, m_editRowIndex).Value = False
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Writes the picked item's text, one of the names used as m_layerDictionary keys, into the
        ''' symbol cell recorded by CellClick, then hides the list.
        ''' </summary>
        Private Sub SymbolsList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SymbolsList.Click
            Dim item As System.Windows.Forms.ListViewItem = Me.SymbolsList.SelectedItems.Item(0)
            Me.ResultGrid(m_editColIndex, m_editRowIndex).Value = item.Text
            Me.SymbolsList.Visible = False

        End Sub

        ''' <summary>
        ''' Column indices here follow the same layout CellClick uses, so each help text matches the
        ''' column being edited.
        ''' </summary>
        Private Sub ResultGrid_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ResultGrid.CellMouseEnter
            'update the description part of the row!

            Select Case e.ColumnIndex
                Case 0
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleHelp")
                Case 1
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard59")
                Case 2
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard68")
                Case 3
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard69")
                Case 4
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard70")
                Case 5
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard71")
                Case 6
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard72")
                Case 7
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard73")
                Case 8
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard74")
                Case 9
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard75")
                Case 10
                    Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleWizard76")
                Case Else
                    Me.HelpLabel.Text = String.Empty
            End Select

        End Sub

        Private Sub ResultGrid_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ResultGrid.CellMouseLeave
            Me.HelpLabel.Text = g_oMsg.getMessage("toGoogleHelp")
        End Sub

        Private Sub ResultGrid_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ResultGrid.Click
            'so if we leave the grid element as in the case of clicking outside the grid's cells, hide the lists;
            'a click on a cell keeps the list that its CellClick has just opened
            Dim pMouse As MouseEventArgs = TryCast(eventArgs, MouseEventArgs)
            If pMouse IsNot Nothing AndAlso Me.ResultGrid.HitTest(pMouse.X, pMouse.Y).Type = DataGridViewHitTestType.Cell Then Exit Sub
            Me.OptionsList.Visible = False
            Me.SymbolsList.Visible = False
        End Sub

        ''' <summary>
        ''' DataGridView reuses one TextBox editing control across cells, so the handler is removed
        ''' before it is added. This keeps a single copy attached; otherwise each edit would add
        ''' another handler and every key would be filtered repeatedly.
        ''' </summary>
        Private Sub ResultGrid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles ResultGrid.EditingControlShowing
            If Not TypeOf e.Control Is TextBox Then Exit Sub
            'Add an event handler to the text box so that we can track what the user has typed

            RemoveHandler CType(e.Control, TextBox).KeyPress, AddressOf GridTextBox_KeyPress
            AddHandler CType(e.Control, TextBox).KeyPress, AddressOf GridTextBox_KeyPress

        End Sub

        Private Sub GridTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            ' Check for key press. 
            Dim pTextBox As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)
            Dim key As Char = e.KeyChar
            ' Transparency takes whole numbers up to 100. The check appends the key to the end of
            ' the current text, so typing 5 after 10 gives 105 and is refused, while 9 after 9
            ' gives 99 and is allowed. A control key such as Backspace makes the combined text
            ' non-numeric and so skips the limit check.
            If m_editColIndex = 2 Then 'transp only integers
                e.Handled = ErrorReporter.CheckIntPoint(pTextBox, key)
                'also we check to make sure the entry does not go over 100 percent
                If IsNumeric(pTextBox.Text & key) Then
                    If CInt(pTextBox.Text & key) > 100 Then
                        e.Handled = True
                    End If
                End If
            ElseIf m_editColIndex = 4 Or m_editColIndex = 10 Then
                ' Z value and scale take decimals through ErrorReporter.CheckDouble; other columns
                ' accept any key.
                e.Handled = ErrorReporter.CheckDouble(pTextBox, key, False)
            End If

        End Sub

        ''' <summary>
        ''' Writes one layer as a KML Folder holding its name and visibility, then streams features
        ''' from the cursor into ErrorReporter.CreateKMLFeature, stepping the progressor once per
        ''' feature. Styled layers get a subfolder per style key inside the layer folder. The loop
        ''' ends at the cursor's end, on cancel, or at the unlicensed limit. Any open style folder
        ''' and the layer folder are then closed, so the XML stays balanced even when the loop stops
        ''' early.
        ''' </summary>
        Private Sub subExportLayer(ByRef cLayerDef As ErrorReporter.KmlLayerSettings,
        ByRef pFCursor As IFeatureCursor, ByVal numFeatures As Integer,
        ByRef writer As System.Xml.XmlTextWriter,
        ByVal nDecimals As Integer,
        ByVal zValue As Double,
        ByVal sAltitudeMode As String, ByVal sExtrude As String, ByVal sTessellate As String,
        ByRef layerlabels As Collection)
            'each layer gets its own folder, with a sub folder for each style if the layer is symbolized by attribute
            Try
                Dim sCurrentFolder As String
                Dim iCnt As Integer = 0
                writer.WriteStartElement("Folder")
                writer.WriteElementString(g_oMsg.getMessage("results1"), cLayerDef.layerName)
                writer.WriteElementString("visibility", g_oMsg.getMessage("vb112"))

                Dim nextFeature As IFeature
                Dim pStepProg As ESRI.ArcGIS.esriSystem.IStepProgressor = m_progDlg
                Dim sStyleType, labelString, styleLayerName As String
                ' The progressor runs from 0 to numFeatures in steps of 1, and numFeatures is the
                ' count exportOutput took with the same filter, so the bar fills as the counted
                ' features are written.
                With pStepProg
                    .MinRange = 0
                    .MaxRange = numFeatures
                    .StepValue = 1
                End With

                nextFeature = pFCursor.NextFeature
                sStyleType = Split(cLayerDef.styleDictionary(g_oMsg.getMessage("style0")), g_oMsg.getMessage("styleSplitLabel"))(0)
                sCurrentFolder = String.Empty
                Do Until nextFeature Is Nothing
                    pStepProg.Message = CStr(iCnt) & g_oMsg.getMessage("commonOf") & CStr(numFeatures) & g_oMsg.getMessage("exportShp0")
                    ' Continue is read before each feature is written, so a cancel stops the layer
                    ' before its next write. Features already written stay, and the folders are
                    ' still closed below.
                    m_ContinueProgress = m_TrackCancel.Continue
                    pStepProg.Step() 'the feedback is set 
                    If Not m_ContinueProgress Then
                        Exit Do
                    End If
                    'labels and symbols for layer
                    labelString = String.Empty
                    ' For a simple style, the label string is the layer name alone and no style
                    ' folder is opened.
                    If sStyleType = g_oMsg.getMessage("style1") Then
                        labelString = cLayerDef.layerName
                    Else
                        'get style and symbolization
                        labelString = getStyleName(nextFeature, cLayerDef.layerName, cLayerDef.styleDictionary)
                        ' labelString is the layer name, the commonCharDash text and the style
                        ' key, so the text after the layer name and the dash is the style key and
                        ' becomes the subfolder name. An empty style name gives an empty key.
                        styleLayerName = Mid(labelString, Len(cLayerDef.layerName & g_oMsg.getMessage("commonCharDash")) + 1)
                        ' A new style key closes the previous style folder (none is open before
                        ' the first feature) and opens one named after the key. A feature with an
                        ' empty key is written straight into the layer folder. With the sorted
                        ' cursor, each key gets a single folder.
                        If Not styleLayerName = sCurrentFolder Then
                            If Not sCurrentFolder = String.Empty Then
                                writer.WriteEndElement()
                            End If
                            sCurrentFolder = styleLayerName
                            If Not sCurrentFolder = String.Empty Then
                                writer.WriteStartElement("Folder")
                                writer.WriteElementString(g_oMsg.getMessage("results1"), sCurrentFolder)
                                writer.WriteElementString("visibility", g_oMsg.getMessage("vb112"))
                            End If
                        End If
                    End If

                    ' The label string and the layer settings go to CreateKMLFeature along with
                    ' the wizard's precision, the Z and altitude settings and m_WGS84CS.
                    ErrorReporter.CreateKMLFeature(nextFeature, cLayerDef, writer, nDecimals,
                    zValue, sAltitudeMode, sExtrude, sTessellate, labelString, m_WGS84CS)

                    iCnt = iCnt + 1
                    ' Without a licence, the 101st feature of each layer is still written before
                    ' the loop ends, because iCnt is raised after the write and then compared with
                    ' 100. The limit applies to every layer, while the message is logged only
                    ' once.
                    If Not m_CompressFiles Then
                        If iCnt > 100 Then
                            If Not m_NextFileFolder Then
                                'warn user max count
                                Dim sTitle As String = g_oMsg.getMessage("checkKML1")
                                Dim sMsg As String = g_oMsg.getMessage("checkKML2")
                                MessageHelper.LogAction(sTitle, sMsg, False)
                                m_NextFileFolder = True
                            End If
                            Exit Do
                        End If
                    End If
                    nextFeature = pFCursor.NextFeature

                Loop
                ' Hiding the progressor here ends the display for this layer; exportOutput hides
                ' the dialog again after all layers are done.
                pStepProg.Hide()
                ' Only a styled layer can have a style folder still open here. Simple layers wrote
                ' their features straight into the layer folder.
                If Not sCurrentFolder = String.Empty Then
                    writer.WriteEndElement()
                End If
                ''close layer
                writer.WriteEndElement()
            Catch ex As Exception
                ' exportOutput's handler logs the error and reports the export as not completed.
                Throw
            End Try
        End Sub

#End Region

    End Class
End Namespace
