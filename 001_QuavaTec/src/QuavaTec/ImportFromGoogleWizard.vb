' Imports placemark data from an XML document, given as a single file or extracted from an
' archive, into new feature classes in a chosen workspace, and can add the results to the focus
' map as layers. The wizard collects the input path and an output workspace, then hands them to
' ImportFile, which loads each XML file and starts the recursive node walk in searchNodes. The
' walk registers field schemas in m_pGSroot or m_pGSsub, builds geometry through getPoint, getLine
' or getPolygon and setGotCoord, creates or reuses a feature class per document, geometry kind and
' schema key, and writes one feature per geometry through insertMeasureGoogleShape. Schema
' elements must appear in the document before the elements that use them, and m_xNsmg and
' m_wsGoogle must be set for a file before any XPath helper runs on it.
Option Strict Off
Option Explicit On

Imports System.IO

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports App


Namespace QuavaTec
''' <summary>
''' Holds the state of one import run between the wizard pages and the helper methods below; the
''' dictionaries it fills are kept for the life of the form.
''' </summary>
Public Class ImportFromGoogleWizard

    'keep a private static reference count of all the opened forms
    Private Shared sformRefs As New List(Of System.WeakReference)

    ''' <summary>
    ''' Passed to ChooseWorkspace when the output is chosen. Its wsName, wsCategory and wsValid
    ''' drive the import target and the Finish button.
    ''' </summary>
    Private m_pWorkspace As ApplicationHost.ExportContext
    ''' <summary>
    ''' Namespace URI of the loaded document's root element, set per file in ImportFile. Every XPath
    ''' helper registers it under the same prefix so that prefixed queries match the namespaced
    ''' elements.
    ''' </summary>
    Private m_wsGoogle As String
    ''' <summary>
    ''' Name table of the reader that loaded the current file. The namespace managers in searchNodes
    ''' and the geometry and value helpers are built on it, so it must be set before searchNodes
    ''' runs.
    ''' </summary>
    Private m_xNsmg As Xml.XmlNameTable
    ''' <summary>
    ''' Schemas declared by the document, keyed by a fixed prefix plus the schema name or its
    ''' alternative attribute, each mapping field name to type name. createGoogleOutputShape later
    ''' replaces each entry with the copyNiceDict result, whose values read "type, separator, output
    ''' field name".
    ''' </summary>
    Private m_pGSroot As Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>
    ''' Schemas inferred from untyped extended data, keyed by document name, separator and a running
    ''' number. Every field is given the same text type name.
    ''' </summary>
    Private m_pGSsub As Dictionary(Of String, Dictionary(Of String, String))

    ''' <summary>
    ''' Feature classes created during the run, keyed by document name, geometry kind and schema key
    ''' joined by a separator, so each combination gets a single class across placemarks, recursion
    ''' levels and files. ImportFile walks it to add layers.
    ''' </summary>
    Private m_outputWS As Dictionary(Of String, IFeatureClass)
    ''' <summary>
    ''' Names of schema elements that carry a particular flag attribute. Child elements with one of
    ''' these names are processed like placemarks.
    ''' </summary>
    Private m_listSubName As List(Of String)
    ''' <summary>
    ''' Set from LicenseChecker.IsLicensed in the constructor; when False, searchNodes stops after
    ''' more than 100 placemarks.
    ''' </summary>
    Private m_bSilentMode As Boolean
    ''' <summary>
    ''' Raised once per placemark in searchNodes. Compared against 100 for the unlicensed limit.
    ''' </summary>
    Private m_iErrFeat As Integer
    ''' <summary>
    ''' Makes the limit message appear once per wizard instance, although every recursion level
    ''' checks the limit.
    ''' </summary>
    Private m_bstop As Boolean
    Private m_pXML As Xml.XmlDocument
    ''' <summary>
    ''' Sum of seconds spent building geometries in insertMeasureGoogleShape over all calls on this
    ''' instance.
    ''' </summary>
    Private m_dRuntime As Double

    ''' <summary>
    ''' Creates empty collections before the controls are built. They are filled during an import
    ''' and not cleared by it, so a further ImportFile call on the same instance starts with the
    ''' earlier run's schemas and feature classes.
    ''' </summary>
    Sub New()
        MyBase.New()

        ' To add any forms to the static references collection, add a weak
        ' reference to a new instance of themselves to the static collection
        SyncLock sformRefs
            ' A weak reference lets the shared list count open wizards without keeping a closed
            ' form alive.
            sformRefs.Add(New System.WeakReference(Me))
        End SyncLock

        m_pGSroot = New Dictionary(Of String, Dictionary(Of String, String))
        m_pGSsub = New Dictionary(Of String, Dictionary(Of String, String))
        m_outputWS = New Dictionary(Of String, IFeatureClass)
        m_listSubName = New List(Of String)
        m_iErrFeat = 0
        m_bstop = False
        m_pXML = New Xml.XmlDocument
        m_dRuntime = 0
        System.Windows.Forms.Application.DoEvents()

        'setup the dialog
        Me.InitializeComponent()
        ' Decides whether the placemark limit applies in searchNodes.
        Me.m_bSilentMode = LicenseChecker.IsLicensed()
        InputPage.HelpText = StringTable.GetString(222866)
    End Sub

    ''' <summary>
    ''' F1 opens the same help topic as the wizard's Help button.
    ''' </summary>
    Private Sub ImportFromGoogleWizard_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                HelpLauncher.ShowHelp(Me.Handle.ToInt32, StringTable.GetString(221162))
        End Select
    End Sub

    Private Sub WizardControl_HelpClick() Handles WizardControl.HelpClick
        HelpLauncher.ShowHelp(Me.Handle.ToInt32, StringTable.GetString(221162))
    End Sub

    ''' <summary>
    ''' Asks for confirmation; on No the wizard stays open unchanged.
    ''' </summary>
    Private Sub WizardControl_CancelClick() Handles WizardControl.CancelClick
        'Abbruch des Wizards und schließen
        Dim x As MsgBoxResult = MsgBox(StringTable.GetString(180663), MsgBoxStyle.Question + MsgBoxStyle.YesNo, StringTable.GetString(180748))
        If x = MsgBoxResult.Yes Then
            Me.Close()
        Else
            Exit Sub
        End If
    End Sub

    Private Sub WizardControl_OnMoveNext(ByVal nextPage As ETwizard.WizardPage) Handles WizardControl.OnMoveNext

    End Sub

    ''' <summary>
    ''' Runs the import with the chosen input, workspace and load option, shows a result dialog with
    ''' the success or failure text, logs the outcome and then closes the wizard. Exceptions inside
    ''' the Try are swallowed, and the document and map references are released in either case.
    ''' </summary>
    Private Sub WizardControl_FinishClick() Handles WizardControl.FinishClick
        'finish
        Dim pApp As IApplication = ApplicationHost.ArcApplication
        Dim pMap As IMap
        Dim pDoc As IMxDocument = pApp.Document
        pMap = pDoc.FocusMap
        Try

            Dim winCap As String = Me.Text
            Dim sInputFile As String = txtIn.Text
            Dim catalog As String = String.Empty
            If Me.m_pWorkspace.wsCategory = StringTable.GetString(113105) Then
                catalog = StringTable.GetString(53743)
            ElseIf Me.m_pWorkspace.wsCategory = StringTable.GetString(113138) Then
                catalog = StringTable.GetString(53651)
            ElseIf Me.m_pWorkspace.wsCategory = StringTable.GetString(113092) Then
                catalog = StringTable.GetString(56307)
            Else
                catalog = StringTable.GetString(56283)
            End If
            ' Decides whether ImportFile adds each created feature class to the focus map.
            Dim bLoad As Boolean = LoadCheckBox.Checked
            Dim strResult As String = String.Empty
            '
            Dim pResultDialog As New ResultDialog
            pResultDialog.Text = winCap
            '
            Call MessageHelper.LogAction(StringTable.GetString(139784), winCap, True)
            ' ImportFile returns False for an unsupported extension or any exception, and both
            ' lead to the failure branch.
            If Me.ImportFile(sInputFile,
                               Me.m_pWorkspace.wsName,
                               Me.m_pWorkspace.wsCategory,
                              bLoad,
                              pMap) Then
                '
                pResultDialog.lblText.Text = StringTable.GetString(122590)
                Call MessageHelper.LogAction(StringTable.GetString(138790), winCap, True)
                Call MessageHelper.LogAction(StringTable.GetString(138699), "", False)
            Else
                pResultDialog.lblText.Text = StringTable.GetString(180998)
                Call MessageHelper.LogAction(StringTable.GetString(138684), winCap, True)
                Call MessageHelper.LogAction(StringTable.GetString(138699), "", False)
            End If
            'show the dialog
            pResultDialog.StartPosition = FormStartPosition.Manual
            ' Placed at the wizard's top-left corner with the wizard's owner, so the result
            ' appears where the wizard was.
            pResultDialog.Left = Me.Left
            pResultDialog.Top = Me.Top
            pResultDialog.Owner = Me.Owner
            '
            Dim dr1 As System.Windows.Forms.DialogResult = pResultDialog.ShowDialog()
            'the end
            Me.Close()
            Me.Finalize()
        Catch

        Finally
            ' Released in Finally so the COM references are freed even when the import or the
            ' dialog throws.
            ErrorReporter.ReleaseComObject(pDoc)
            ErrorReporter.ReleaseComObject(pMap)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick the input file and then re-evaluates the Finish button, including when
    ''' the dialog was cancelled.
    ''' </summary>
    Private Sub cmdInput_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdInput.Click
        Try
            Me.FileOpenDialog.Filter = StringTable.GetString(221213)
        Catch ex As ArgumentException
            ' A text that is no valid filter (the string table's numbers) leaves all files listed.
        End Try
        ' The output controls stay hidden until a file has been chosen. cmdResultShape_Click also
        ' refuses to run while the input path is empty.
        If FileOpenDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtIn.Text = Me.FileOpenDialog.FileName
            Me.ResultLabel.Visible = True
            Me.txtResult.Visible = True
            Me.cmdResultShape.Visible = True
            Me.LoadCheckBox.Visible = True
        End If
        'Autoname
        Me.autoSetWS()
    End Sub

    ''' <summary>
    ''' Asks for the output workspace through ChooseWorkspace, which receives m_pWorkspace. On True
    ''' its wsName is shown, on False the text box is cleared, and the Finish button is re-evaluated
    ''' either way.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        'if the textbox is empty then notify the User this is a required
        'field
        If Me.txtIn.Text = String.Empty Then
            Dim iMsg As MsgBoxResult = MsgBox(StringTable.GetString(221302), MsgBoxStyle.OkOnly, StringTable.GetString(148))
            'choose another workspace
            Exit Sub
            '
        End If
        Dim caption As String = StringTable.GetString(144514)
        If ApplicationHost.ChooseWorkspace(caption, Me.m_pWorkspace, Me) Then
            Me.txtResult.Text = Me.m_pWorkspace.wsName
        Else
            Me.txtResult.Text = String.Empty
        End If
        'Autoname
        Me.autoSetWS()
    End Sub

    ''' <summary>
    ''' Enables Finish only when an input path is present and m_pWorkspace reports wsValid. For
    ''' example, a chosen file with no workspace yet leaves Finish disabled.
    ''' </summary>
    Private Sub autoSetWS()
        If Me.txtIn.Text = String.Empty Then
            'choose another workspace
            Me.WizardControl.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If Me.m_pWorkspace.wsValid = False Then
            Me.WizardControl.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        Me.WizardControl.CurrentPage.FinishEnabled = True
    End Sub

    ''' <summary>
    ''' Imports the given file (plain or compressed archive) into feature classes of the target workspace.
    ''' </summary>
    Friend Function ImportFile(ByVal fileName As String, _
                      ByVal wsName As String, _
                      ByVal wsCategory As String, _
                      ByVal bLoadLayer As Boolean, _
                      ByVal pMap As IMap) As Boolean
        ' IgnoreWhitespace and IgnoreComments keep ChildNodes free of whitespace and comment
        ' nodes. searchNodes compares child names by index, and getPolygon casts every child to
        ' XmlElement, which would fail on a comment node. CloseInput closes the file when the
        ' reader is disposed.
        Dim settings As New Xml.XmlReaderSettings
        settings.CheckCharacters = True
        settings.IgnoreWhitespace = True
        settings.IgnoreComments = True
        settings.CloseInput = True
        ' One XmlDocument is reused for every file. Each Load replaces its content.
        Dim nodestack As New Xml.XmlDocument
        Dim strXMLFileName As String = String.Empty, arrayFiles As New List(Of String)
        Dim sFileExt As String
        '
        Try
            ' The last three characters, uppercased, select the path: the first accepted extension
            ' is extracted as an archive, the second is read directly, and any other extension is
            ' logged and returns False.
            sFileExt = UCase(Strings.Right(fileName, 3))
            'Input-File Zip or not
            If sFileExt <> StringTable.GetString(156169) And sFileExt <> StringTable.GetString(156707) Then
                Call MessageHelper.LogAction(StringTable.GetString(221371), StringTable.GetString(221416), False)
                Return False
            ElseIf sFileExt = StringTable.GetString(156169) Then
                '
                Dim tempDir As String = TempPathHelpers.GetTemporaryResultsFolder()
                Dim dZipFile As FileInfo = My.Computer.FileSystem.GetFileInfo(fileName)
                ' The extraction folder is the temporary results folder, a fixed separator string
                ' and the archive name minus its last four characters, so "area.xyz" gives a
                ' folder named "area".
                Dim newZDir As String = tempDir & StringTable.GetString(221455) & Strings.Left(dZipFile.Name, Len(dZipFile.Name) - 4)
                ' If the folder exists, counters are appended until a name is free. When "area"
                ' and "area1" exist, "area2" is created and used.
                Dim idir As Integer = 1
                If My.Computer.FileSystem.DirectoryExists(newZDir) Then
                    Dim newZDirNo As String = newZDir & idir.ToString
                    Do While My.Computer.FileSystem.DirectoryExists(newZDirNo)
                        idir += 1
                        newZDirNo = newZDir & idir.ToString
                    Loop
                    My.Computer.FileSystem.CreateDirectory(newZDirNo)
                    newZDir = newZDirNo
                Else
                    My.Computer.FileSystem.CreateDirectory(newZDir)
                End If

                'zipfile extrahieren
                Dim zipWS As IZipArchive = New ESRI.ArcGIS.esriSystem.ZipArchive
                'open the Zip file to unzip
                zipWS.OpenArchive(fileName)
                'get a list of files in the archive
                Dim fileNames As IEnumBSTR = zipWS.GetFileNames()
                Dim fname As String = fileNames.Next
                '
                Do Until (fname Is Nothing) Or (fname = String.Empty)
                    ' Only entries whose last four characters match the configured suffix and
                    ' whose resolved path stays inside the extraction folder are extracted. Other
                    ' entries are ignored, and an archive with no match leaves the file list
                    ' empty.
                    If (Strings.Right(fname, 4) = StringTable.GetString(221458)) AndAlso IsInsideFolder(newZDir, fname) Then
                        'Extract the file to the output folder
                        zipWS.ExtractFile(fname, newZDir)
                        ' The path recorded for loading is the extraction folder, a separator
                        ' string and the entry name as stored in the archive.
                        strXMLFileName = newZDir & StringTable.GetString(54098) & fname
                        arrayFiles.Add(strXMLFileName)
                    End If
                    fname = fileNames.Next
                Loop
                zipWS.CloseArchive()
            Else
                arrayFiles.Add(fileName)
            End If
            ' Start time, used only for the elapsed-time debug output below.
            Dim tStart As Double = DateAndTime.Timer
            '
            For Each strXMLFileName In arrayFiles
                ' An empty entry is logged and stops the remaining files, but layers are still
                ' added and the function still returns True.
                If strXMLFileName = String.Empty Then
                    Call MessageHelper.LogAction(StringTable.GetString(221467), StringTable.GetString(221416), False)
                    Exit For
                End If
                '
                Dim xmlRead As Xml.XmlReader = Xml.XmlReader.Create(strXMLFileName, settings)
                Using xmlRead
                    If (Not (xmlRead Is Nothing)) Then
                        Dim iencoding As System.Text.Encoding = System.Text.Encoding.Default()
                        nodestack.Load(xmlRead)
                    End If
                    ' The name table and namespace must be captured before searchNodes, because
                    ' every helper builds its namespace manager from them. The namespace set here
                    ' is replaced below with the root element's namespace, which is the value the
                    ' helpers use.
                    m_xNsmg = xmlRead.NameTable
                    Dim xns As New Xml.XmlNamespaceManager(m_xNsmg)
                    Me.m_wsGoogle = nodestack.NamespaceURI
                    xns.AddNamespace(StringTable.GetString(156274), Me.m_wsGoogle)
                End Using
                'modify the namespace to point to the one we are loading.
                Dim root As Xml.XmlElement = nodestack.DocumentElement
                m_wsGoogle = root.NamespaceURI
                Dim rootNode As Xml.XmlNode
                ' The walk starts at the root's first child, not at the root, and siblings of that
                ' first child are not visited.
                rootNode = root.FirstChild
                'this procedure contains the conversion itself
                Dim bformatGoogle As Boolean = Me.searchNodes(rootNode, wsName, wsCategory)
            Next strXMLFileName
            'Selected Data into Mapdocument
            If bLoadLayer Then
                For Each wsLayerS As String In m_outputWS.Keys
                    Dim fc As IFeatureClass = m_outputWS(wsLayerS)
                    'Add Layer to the map
                    Dim docMA As IActiveView = pMap
                    '
                    Dim pLayer As IFeatureLayer = New FeatureLayer
                    pLayer.FeatureClass = fc
                    pLayer.Name = pLayer.FeatureClass.AliasName
                    '
                    pMap.AddLayer(pLayer)
                    docMA.Refresh()
                Next wsLayerS
            End If
            'Zeit
            Dim dRuntime As Double = DateAndTime.Timer
            Debug.Print(StringTable.GetString(212792))
            ' Prints the elapsed seconds for all files, measured with DateAndTime.Timer.
            Debug.Print(StringTable.GetString(212821) + (dRuntime - tStart).ToString)
            'sucessfull ended
            Return True
        Catch ex As Exception
            ' Any exception is logged with its message and the import reports failure.
            Call MessageHelper.LogAction(StringTable.GetString(138684) + ex.Message, Me.Name, True)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the entry name, combined with the base folder and fully resolved,
    ''' still lies inside that folder. Adding the trailing separator before the prefix test matters:
    ''' for base "C:\tmp\area", the path "C:\tmp\area2\x" would otherwise pass because it starts
    ''' with "C:\tmp\area". An entry such as "..\other.ext" resolves outside and gives False, and
    ''' paths that GetFullPath rejects give False through the Catch. The comparison ignores case.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal baseDir As String, ByVal entryName As String) As Boolean
        Try
            Dim basePath As String = System.IO.Path.GetFullPath(baseDir)
            If Not basePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
                basePath &= System.IO.Path.DirectorySeparatorChar
            End If
            Dim targetPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(basePath, entryName))
            Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks the child nodes of documentNode by index and dispatches on each child's name. One
    ''' element sets the document name, schema elements register fields in m_pGSroot, container
    ''' elements recurse, and placemark elements (or names in m_listSubName) get geometry and
    ''' attributes, a cached or new feature class and an inserted feature. Each call has its own
    ''' progress dialog. It returns True on completion; on any exception it hides the dialog and
    ''' rethrows, which ends the whole import.
    ''' </summary>
    Private Function searchNodes(ByRef documentNode As Xml.XmlNode, ByVal wsName As String, ByVal wsCategory As String) As Boolean
        Dim xNsmg2 As New Xml.XmlNamespaceManager(Me.m_xNsmg)
        xNsmg2.AddNamespace(StringTable.GetString(156274), Me.m_wsGoogle)

        'FeatureClassName
        Dim wsDocName As String = String.Empty
        Dim pFeatCl As IFeatureClass
        Dim geodatatypKML As Type = Nothing
        Dim pLayerWSName As String = String.Empty
        Dim wsFolderName As String = String.Empty
        Dim _wsLayerSetOrName As String = String.Empty
        Dim wsDictKind As String = String.Empty
        Dim fname As String = String.Empty
        pFeatCl = Nothing
        Dim _iErrCount As Integer = 0
        Dim _iErrRows As Integer = 0
        Dim iCounter As Integer = 0
        Dim pProgDlg As IProgressDialog2 = Nothing
        '
        searchNodes = False
        '
        Try
            ' The XPath count only sets the progress maximum and appears in the message. The loop
            ' itself runs over ChildNodes, so the shown counter can differ from this count.
            Dim xmlStyleListD As System.Xml.XmlNodeList = documentNode.SelectNodes(StringTable.GetString(221542), xNsmg2)
            Dim anzahl As Integer = xmlStyleListD.Count
            ' The tracker is polled for cancellation at every placemark. Once the user cancels,
            ' Continue returns False and the loop stops before the next child.
            Dim pTrackCanc As ITrackCancel = New ESRI.ArcGIS.Display.CancelTracker
            Dim bContinue As Boolean = True
            pTrackCanc.CheckTime = 10
            'Init Fortschrittsdialog
            Dim pProgDlgFact As IProgressDialogFactory = New ProgressDialogFactory
            ' Every recursion level creates a separate dialog, which is hidden and released at the
            ' end of its call.
            pProgDlg = pProgDlgFact.Create(pTrackCanc, 0)
            Dim progbartitle As String = StringTable.GetString(221569)
            With pProgDlg
                .CancelEnabled = True
                .Title = progbartitle
                .Description = StringTable.GetString(221654)
                .Animation = esriProgressAnimationTypes.esriProgressSpiral
            End With
            bContinue = True
            'Stepprogessor holen
            Dim pStepPro As IStepProgressor = pProgDlg
            With pStepPro
                .MinRange = 1
                .MaxRange = anzahl
                .StepValue = 1
            End With
            '
            For i As Integer = 0 To documentNode.ChildNodes.Count - 1
                If Not bContinue Then
                    Exit For
                End If
                Dim pXMLFolder As Xml.XmlNode = documentNode.ChildNodes(i)
                ' The cleaned document name becomes part of feature class keys and names and of
                ' inferred schema keys. It is local to this call, so placemarks that come before
                ' it, and nested levels without their own name element, use an empty document
                ' name.
                If pXMLFolder.Name = StringTable.GetString(63286) Then
                    'Dokumentname
                    wsDocName = System.Text.RegularExpressions.Regex.Replace(pXMLFolder.InnerText, StringTable.GetString(221675), StringTable.GetString(54621))
                ElseIf pXMLFolder.Name = StringTable.GetString(63273) Then
                    'Foldername or Layersetname
                    wsFolderName = pXMLFolder.Attributes(StringTable.GetString(63286)).Value
                    _wsLayerSetOrName = String.Empty

                    ' When the alternative attribute is present, it replaces the name as the
                    ' schema key.
                    If Not (pXMLFolder.Attributes.GetNamedItem(StringTable.GetString(63093)) Is Nothing) Then
                        _wsLayerSetOrName = pXMLFolder.Attributes(StringTable.GetString(63093)).Value
                    End If

                    ' The flag attribute makes elements whose name equals this schema's name count
                    ' as placemarks further on.
                    If Not (pXMLFolder.Attributes.GetNamedItem(StringTable.GetString(221694)) Is Nothing) Then
                        m_listSubName.Add(wsFolderName)
                    End If
                    'Get the field definitions
                    Dim _wsAttribTextStyle As New Dictionary(Of String, String)
                    ' Each field entry supplies a field name attribute and a type attribute. The
                    ' type later picks the column type and length.
                    For Each pXSubFolder As System.Xml.XmlNode In pXMLFolder.ChildNodes
                        If pXSubFolder.Name = StringTable.GetString(63304) Then
                            Dim wsFirst As String = pXSubFolder.Attributes(StringTable.GetString(63286)).Value
                            Dim wsSecond As String = pXSubFolder.Attributes(StringTable.GetString(63327)).Value
                            ' A duplicate field name inside one schema makes Add throw and ends
                            ' the import.
                            _wsAttribTextStyle.Add(wsFirst, wsSecond)
                        End If
                    Next pXSubFolder
                    ' The key is the fixed prefix plus the folder or alternative name; for "roads"
                    ' without an alternative it is prefix plus "roads". Registering the same key
                    ' twice, in one document or across files of one run, makes Add throw and ends
                    ' the import.
                    If _wsLayerSetOrName = String.Empty Then
                        wsFolderName = StringTable.GetString(58619) & wsFolderName
                        m_pGSroot.Add(wsFolderName, _wsAttribTextStyle)
                    Else
                        _wsLayerSetOrName = StringTable.GetString(58619) & _wsLayerSetOrName
                        m_pGSroot.Add(_wsLayerSetOrName, _wsAttribTextStyle)
                    End If
                ElseIf pXMLFolder.Name = StringTable.GetString(113092) Then
                    'rekursive suche
                    If Not m_bSilentMode And m_iErrFeat > 100 Then
                        GoTo ExitFor
                    End If
                    ' Recursion uses the same workspace. Its result is ignored, and its exceptions
                    ' propagate through this call's Catch.
                    Dim bFound As Boolean = Me.searchNodes(pXMLFolder, wsName, wsCategory)
ExitFor:
                ElseIf pXMLFolder.Name = StringTable.GetString(63374) Or m_listSubName.Contains(pXMLFolder.Name) Then
                    ' The message shows the counter before it is incremented, so the first
                    ' placemark of a level reads zero.
                    pStepPro.Message = StringTable.GetString(221707) & wsDocName & StringTable.GetString(62321) & iCounter.ToString & StringTable.GetString(55739) & anzahl.ToString & StringTable.GetString(221724)
                    bContinue = pTrackCanc.Continue
                    pStepPro.Step()
                    'Alle Variablen reinit.
                    iCounter += 1
                    pLayerWSName = String.Empty
                    wsFolderName = String.Empty
                    Dim subName As String = String.Empty
                    Dim textstyle As String = String.Empty
                    Dim fldStyleUrl As String = String.Empty
                    Dim _pGeometryBagCollP As IGeometryCollection = New GeometryBag
                    Dim _pGeometryBagCollL As IGeometryCollection = New GeometryBag
                    Dim _pGeometryBagCollPo As IGeometryCollection = New GeometryBag
                    Dim simpleData As New Dictionary(Of String, String)
                    Dim _subSchemaDict As New Dictionary(Of String, String)
                    Dim _simpleDict As New Dictionary(Of String, String)
                    Dim _pGeoCollG As IGeometryCollection = Nothing
                    Dim _pGeometryBagDica As New Dictionary(Of IGeometryCollection, String)

                    ' The name and style texts are optional children, trimmed. When they are
                    ' absent, empty strings are written to the two fixed text fields.
                    Dim xmlNode As System.Xml.XmlNode = pXMLFolder.SelectSingleNode(StringTable.GetString(221763), xNsmg2)
                    If Not xmlNode Is Nothing Then
                        subName = Trim(xmlNode.InnerText)
                    Else
                        subName = String.Empty
                    End If
                    xmlNode = pXMLFolder.SelectSingleNode(StringTable.GetString(221780), xNsmg2)
                    If Not xmlNode Is Nothing Then
                        textstyle = Trim(xmlNode.InnerText)
                    End If
                    'Get the Geometries
                    xmlNode = pXMLFolder.SelectSingleNode(StringTable.GetString(221811), xNsmg2)
                    ' Geometry children are probed as point, then line, then polygon, then
                    ' multi-geometry, and the first one found wins. fldStyleUrl records the kind,
                    ' which later selects the geometry type and the class key. A helper returning
                    ' Nothing adds to _iErrCount, which is logged once after the loop.
                    If Not xmlNode Is Nothing Then
                        fldStyleUrl = StringTable.GetString(16102)
                        _pGeoCollG = Me.getPoint(xmlNode)
                        If _pGeoCollG Is Nothing Then
                            _iErrCount += 1
                        End If
                    Else
                        xmlNode = pXMLFolder.SelectSingleNode(StringTable.GetString(221830), xNsmg2)
                        If Not xmlNode Is Nothing Then
                            fldStyleUrl = StringTable.GetString(8981)
                            _pGeoCollG = Me.getLine(xmlNode)
                            If _pGeoCollG Is Nothing Then
                                _iErrCount += 1
                            End If
                        Else
                            xmlNode = pXMLFolder.SelectSingleNode(StringTable.GetString(221859), xNsmg2)
                            If Not xmlNode Is Nothing Then
                                fldStyleUrl = StringTable.GetString(8814)
                                _pGeoCollG = Me.getPolygon(xmlNode)
                                If _pGeoCollG Is Nothing Then
                                    _iErrCount += 1
                                End If
                            Else
                                xmlNode = pXMLFolder.SelectSingleNode(StringTable.GetString(221882), xNsmg2)
                                If Not xmlNode Is Nothing Then
                                    fldStyleUrl = StringTable.GetString(63576)
                                    Dim _valueStyleUrl As String = String.Empty
                                    'For each part
                                    For k As Integer = 0 To xmlNode.ChildNodes.Count - 1
                                        Dim _newParentsubXML As Xml.XmlNode = xmlNode.ChildNodes(k)
                                        If _newParentsubXML.Name = StringTable.GetString(16102) Then
                                            _valueStyleUrl = StringTable.GetString(16102)
                                            _pGeoCollG = Me.getPoint(_newParentsubXML)
                                            If _pGeoCollG Is Nothing Then
                                                _iErrCount += 1
                                            Else
                                                _pGeometryBagDica.Add(_pGeoCollG, _valueStyleUrl)
                                            End If
                                        ElseIf _newParentsubXML.Name = StringTable.GetString(63603) Then
                                            _valueStyleUrl = StringTable.GetString(8981)
                                            _pGeoCollG = Me.getLine(_newParentsubXML)
                                            If _pGeoCollG Is Nothing Then
                                                _iErrCount += 1
                                            Else
                                                _pGeometryBagDica.Add(_pGeoCollG, _valueStyleUrl)
                                            End If
                                        ElseIf _newParentsubXML.Name = StringTable.GetString(8814) Then
                                            _valueStyleUrl = StringTable.GetString(8814)
                                            _pGeoCollG = Me.getPolygon(_newParentsubXML)
                                            If _pGeoCollG Is Nothing Then
                                                _iErrCount += 1
                                            Else
                                                _pGeometryBagDica.Add(_pGeoCollG, _valueStyleUrl)
                                            End If
                                        End If
                                    Next k
                                Else
                                    ' A placemark with none of the four geometry children counts
                                    ' as a row error. fldStyleUrl stays empty, so no feature is
                                    ' written, but the placemark still counts toward the limit.
                                    _iErrRows += 1
                                End If
                            End If
                        End If
                    End If
                    'Daten als Tabelle lesen
                    If pXMLFolder.Name = StringTable.GetString(63374) Then
                        xmlNode = pXMLFolder.SelectSingleNode(StringTable.GetString(221917), xNsmg2)
                        If Not xmlNode Is Nothing Then
                            Dim xmlSchemaNode As Xml.XmlNode = xmlNode.SelectSingleNode(StringTable.GetString(221950), xNsmg2)
                            If Not xmlSchemaNode Is Nothing Then
                                ' The schema reference attribute is used as it stands as the key
                                ' into m_pGSroot, so it must equal a registered key. The later
                                ' lookup of _simpleDict uses the same key.
                                wsFolderName = xmlSchemaNode.Attributes(StringTable.GetString(63456)).Value
                                wsDictKind = StringTable.GetString(221979)
                                If m_pGSroot.ContainsKey(wsFolderName) Then
                                    Dim xmlDataList As Xml.XmlNodeList = xmlSchemaNode.SelectNodes(StringTable.GetString(221990), xNsmg2)
                                    If xmlDataList.Count > 0 Then
                                        simpleData = Me.getSchemaData(xmlDataList)
                                    End If
                                End If
                            Else
                                ' Untyped data infers a schema with every field typed as text. The
                                ' schema is matched against earlier inferred schemas of the same
                                ' document, and the first one whose fields all occur in the new
                                ' set is reused. Example: with "Trips", separator, 1 holding {a,
                                ' b}, a placemark with {a, b, c} reuses that key and c gets no
                                ' column; a placemark with {a} does not match and creates "Trips",
                                ' separator, 2.
                                Dim xmlDataList As Xml.XmlNodeList = xmlNode.SelectNodes(StringTable.GetString(222019), xNsmg2)
                                If xmlDataList.Count > 0 Then
                                    simpleData = Me.getExtendedData(xmlDataList)
                                    If simpleData.Count > 0 Then
                                        Dim bSameSchema As Boolean = False
                                        Dim iSubNo As Integer = 1
                                        For Each wsKey As String In simpleData.Keys
                                            _subSchemaDict.Add(wsKey, StringTable.GetString(63846))
                                        Next wsKey
                                        wsFolderName = wsDocName & StringTable.GetString(52233) & iSubNo.ToString
                                        wsDictKind = StringTable.GetString(222036)
                                        If m_pGSsub.Count > 0 Then
                                            For Each wsSubKey As String In m_pGSsub.Keys
                                                Dim wsSubParts() As String = Split(wsSubKey, StringTable.GetString(52233))
                                                If wsSubParts(0) = wsDocName Then
                                                    Dim existingDict As Dictionary(Of String, String) = m_pGSsub(wsSubKey)
                                                    bSameSchema = Me.compareDict(existingDict, _subSchemaDict)
                                                    If bSameSchema Then
                                                        wsFolderName = wsSubKey
                                                        Exit For
                                                    End If
                                                    ' The next number is one above the number of the
                                                    ' last key of this document that was checked, in the
                                                    ' dictionary's enumeration order.
                                                    iSubNo = CInt(wsSubParts(1)) + 1
                                                    wsFolderName = wsDocName & StringTable.GetString(52233) & iSubNo.ToString
                                                End If
                                            Next wsSubKey
                                            If Not bSameSchema Then
                                                m_pGSsub.Add(wsFolderName, _subSchemaDict)
                                            End If
                                        Else
                                            m_pGSsub.Add(wsFolderName, _subSchemaDict)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' The root schema must already be registered under the prefix plus this
                        ' element name. Otherwise getPlacemarkValues throws and the import
                        ' ends.
                        wsFolderName = StringTable.GetString(58619) & pXMLFolder.Name
                        wsDictKind = StringTable.GetString(221979)
                        simpleData = Me.getPlacemarkValues(pXMLFolder)
                    End If
                    'Create Outdata
                    If fldStyleUrl = StringTable.GetString(63576) Then
                        For Each geoKey As IGeometryCollection In _pGeometryBagDica.Keys
                            Dim _pGeoBag As IGeometryCollection = geoKey
                            Dim _geomType As String = _pGeometryBagDica(geoKey)
                            ' The class key joins document name, part kind and schema key with the
                            ' separator, so the same schema used with two geometry kinds gives two
                            ' classes.
                            pLayerWSName = wsDocName & StringTable.GetString(52233) & _geomType & StringTable.GetString(52233) & wsFolderName
                            If m_outputWS.ContainsKey(pLayerWSName) Then
                                pFeatCl = m_outputWS(pLayerWSName)
                            Else
                                pFeatCl = Me.createGoogleOutputShape(wsName, wsCategory, wsDocName, _geomType, wsFolderName, wsDictKind)
                                m_outputWS.Add(pLayerWSName, pFeatCl)
                            End If
                            ' With an empty schema key, simpleData is still the empty dictionary
                            ' made above, so the insert never looks up fields in the Nothing
                            ' schema. The lookup must follow class creation, because
                            ' createGoogleOutputShape stores the dictionary with output field
                            ' names.
                            If Not wsFolderName = String.Empty Then
                                If wsDictKind = StringTable.GetString(221979) Then
                                    _simpleDict = Me.m_pGSroot(wsFolderName)
                                ElseIf wsDictKind = StringTable.GetString(222036) Then
                                    _simpleDict = Me.m_pGSsub(wsFolderName)
                                Else
                                    _simpleDict = Nothing
                                End If
                            Else
                                _simpleDict = Nothing
                            End If
                            ' Writes and flushes one feature for this part. Insert errors are
                            ' logged there and do not stop the walk.
                            Me.insertMeasureGoogleShape(pFeatCl, _geomType, subName, textstyle, _pGeoBag, simpleData, _simpleDict)
                        Next geoKey
                    ElseIf Not fldStyleUrl = String.Empty Then
                        ' Same key scheme as the multi-geometry branch, using the single geometry
                        ' kind found for this placemark.
                        pLayerWSName = wsDocName & StringTable.GetString(52233) & fldStyleUrl & StringTable.GetString(52233) & wsFolderName
                        If m_outputWS.ContainsKey(pLayerWSName) Then
                            pFeatCl = m_outputWS(pLayerWSName)
                        Else
                            pFeatCl = Me.createGoogleOutputShape(wsName, wsCategory, wsDocName, fldStyleUrl, wsFolderName, wsDictKind)
                            m_outputWS.Add(pLayerWSName, pFeatCl)
                        End If
                        If Not wsFolderName = String.Empty Then
                            If wsDictKind = StringTable.GetString(221979) Then
                                _simpleDict = Me.m_pGSroot(wsFolderName)
                            ElseIf wsDictKind = StringTable.GetString(222036) Then
                                _simpleDict = Me.m_pGSsub(wsFolderName)
                            Else
                                _simpleDict = Nothing
                            End If
                        Else
                            _simpleDict = Nothing
                        End If
                        ' Writes the single geometry of this placemark with its name, style and
                        ' attributes.
                        Me.insertMeasureGoogleShape(pFeatCl, fldStyleUrl, subName, textstyle, _pGeoCollG, simpleData, _simpleDict)
                    End If
                    '
                    m_iErrFeat += 1
                    If Not m_bSilentMode Then
                        If m_iErrFeat > 100 Then
                            If Not m_bstop Then
                                Call MessageHelper.LogAction(StringTable.GetString(222051), StringTable.GetString(222363), False)
                                m_bstop = True
                            End If
                            ' Exit For ends only the current level. Each enclosing level sees the
                            ' counter on its next placemark, processes that one and then stops
                            ' too.
                            Exit For
                        End If
                    End If
                End If
            Next i
            ' Geometry and row errors are reported once per level as a summary, not per placemark.
            If _iErrCount > 0 Then
                Call MessageHelper.LogAction(StringTable.GetString(222406), StringTable.GetString(222493), False)
            End If
            If _iErrRows > 0 Then
                Call MessageHelper.LogAction(StringTable.GetString(222516), StringTable.GetString(222493), False)
            End If
            'hide the progress dialogbox
            pProgDlg.HideDialog()
            ' The dialog is hidden and released before returning True, so each level removes its
            ' own dialog.
            ErrorReporter.ReleaseComObject(pProgDlg)
            'Alles in Ordnung
            searchNodes = True
        Catch ex As Exception
            searchNodes = False
            If Not pProgDlg Is Nothing Then pProgDlg.HideDialog()
            ErrorReporter.ReleaseComObject(pProgDlg)
            ' The failure ends the import, which reports it with its message.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses the coordinate child of a line element. The result is a multipoint viewed as a
    ''' geometry collection, one geometry per point, which the insert joins into a polyline in
    ''' order. A missing coordinate node throws inside the Try, and both that case and zero points
    ''' give Nothing.
    ''' </summary>
    Private Function getLine(ByRef xmlLineNode As Xml.XmlNode) As IGeometryCollection
        Try
            Dim retLine As IGeometryCollection = New GeometryBag
            Dim pXmlNameSpace As New Xml.XmlNamespaceManager(m_xNsmg)
            pXmlNameSpace.AddNamespace(StringTable.GetString(156274), m_wsGoogle)
            '
            Dim xmlLinecoordinateNode As System.Xml.XmlNode = xmlLineNode.SelectSingleNode(StringTable.GetString(222603), pXmlNameSpace)
            Dim _pPolylineColl As IPointCollection = Me.setGotCoord(xmlLinecoordinateNode.InnerXml)
            '
            If _pPolylineColl Is Nothing Then
                getLine = Nothing
            ElseIf _pPolylineColl.PointCount > 0 Then
                retLine = _pPolylineColl
                getLine = retLine
            Else
                getLine = Nothing
            End If
        Catch ex As Exception
            'Gemischte oder nicht aufgezeichnete Geometrien.
            getLine = Nothing
        End Try

        Return getLine
    End Function

    ''' <summary>
    ''' Collects one point collection per boundary child of the two accepted boundary names, outer
    ''' or inner, in document order. Each becomes one ring in insertMeasureGoogleShape. An empty
    ''' ring list, or any exception such as a missing coordinate node, gives Nothing.
    ''' </summary>
    Private Function getPolygon(ByRef xmlLineNode As Xml.XmlNode) As IGeometryCollection
        Dim xmlLinecoordinateNode As Xml.XmlNode, retpolygon As IGeometryCollection
        Dim pXmlNameSpace As Xml.XmlNamespaceManager
        Try
            retpolygon = New GeometryBag
            pXmlNameSpace = New Xml.XmlNamespaceManager(m_xNsmg)
            pXmlNameSpace.AddNamespace(StringTable.GetString(156274), m_wsGoogle)
            For Each boundaryNode As Xml.XmlElement In xmlLineNode.ChildNodes
                ' Children with other names are skipped. Non-element children would already fail
                ' the cast in the For Each, which the reader settings avoid by dropping comments
                ' and whitespace.
                If boundaryNode.Name = StringTable.GetString(63654) Or boundaryNode.Name = StringTable.GetString(63726) Then
                    xmlLinecoordinateNode = boundaryNode.SelectSingleNode(StringTable.GetString(222634), pXmlNameSpace)
                    Dim _pPolygonRing As IPointCollection = Me.setGotCoord(xmlLinecoordinateNode.InnerXml)
                    If Not _pPolygonRing Is Nothing Then
                        retpolygon.AddGeometry(_pPolygonRing)
                    End If
                End If
            Next boundaryNode
            If retpolygon.GeometryCount > 0 Then
                getPolygon = retpolygon
            Else
                getPolygon = Nothing
            End If
        Catch ex As Exception
            getPolygon = Nothing
        End Try
        Return getPolygon
    End Function

    ''' <summary>
    ''' Same parsing as getLine. The insert uses only the first point of the returned collection.
    ''' </summary>
    Private Function getPoint(ByRef xmlLineNode As Xml.XmlNode) As IGeometryCollection
        Dim pPointColl As IGeometryCollection

        Try
            pPointColl = New GeometryBag
            Dim pXmlNameSpace As New Xml.XmlNamespaceManager(m_xNsmg)
            pXmlNameSpace.AddNamespace(StringTable.GetString(156274), m_wsGoogle)
            Dim xmlLinecoordinateNode As System.Xml.XmlNode = xmlLineNode.SelectSingleNode(StringTable.GetString(222603), pXmlNameSpace)
            Dim _pPointColl As IPointCollection = Me.setGotCoord(xmlLinecoordinateNode.InnerXml)
            '
            If _pPointColl Is Nothing Then
                getPoint = Nothing
            ElseIf _pPointColl.PointCount > 0 Then
                pPointColl = _pPointColl
                getPoint = pPointColl
            Else
                getPoint = Nothing
            End If
        Catch ex As Exception
            getPoint = Nothing
        End Try

        Return getPoint
    End Function

    ''' <summary>
    ''' Parses a coordinate text into a Z-aware multipoint. Two regular expressions first normalise
    ''' the separators, then the text is split into tuples and each tuple into parts. A tuple needs
    ''' at least two parts that parse as invariant-culture doubles, which become X and Y. Exactly
    ''' three parts take the third as Z; two or four parts, or an unparsable third part, give Z = 0.
    ''' For example, the parts 7.5, 47.1 and 300 give X 7.5, Y 47.1, Z 300, while a one-part tuple
    ''' is skipped without counting. Any exception returns Nothing.
    ''' </summary>
    Private Function setGotCoord(ByRef strcoordinate As String) As IPointCollection
        Dim dX As Double, dY As Double, bParse As Boolean, dZ As Double
        Dim bValid As Boolean
        Dim pOprovider As System.IFormatProvider = System.Globalization.CultureInfo.InvariantCulture
        Try
            Dim _pPolylineColl As IPointCollection = New Multipoint
            Dim strPointsEe As String = System.Text.RegularExpressions.Regex.Replace(strcoordinate, StringTable.GetString(222695), StringTable.GetString(54618))
            strPointsEe = System.Text.RegularExpressions.Regex.Replace(strPointsEe, StringTable.GetString(80336), StringTable.GetString(53933))
            Dim arrayPoints() As String = Split(Trim(strPointsEe), StringTable.GetString(54618))
            If arrayPoints.Length > 0 Then
                For k As Integer = 0 To arrayPoints.Length - 1
                    Dim arrayPoint As String = Trim(arrayPoints(k))
                    If Len(Trim(arrayPoint)) > 0 Then
                        Dim arrayCoord() As String = Split(arrayPoint, StringTable.GetString(53933))
                        If UBound(arrayCoord) > 0 Then
                            ' Invariant culture makes the decimal point independent of the user's
                            ' locale settings. And evaluates both TryParse calls, so both are
                            ' always attempted.
                            bParse = Double.TryParse(arrayCoord(0), System.Globalization.NumberStyles.Any, pOprovider, dX) And Double.TryParse(arrayCoord(1), System.Globalization.NumberStyles.Any, pOprovider, dY)
                            If bParse Then
                                bValid = True
                            Else
                                bValid = False
                            End If
                        Else
                            'i call this error and jump to the next
                            bValid = False
                        End If
                        If bValid Then
                            If UBound(arrayCoord) = 2 Then
                                bParse = Double.TryParse(arrayCoord(2), System.Globalization.NumberStyles.Any, pOprovider, dZ)
                                If bParse Then
                                    'Nothing 
                                Else
                                    dZ = 0.0
                                End If
                            Else
                                dZ = 0.0
                            End If
                            'Create the new coordinate with attribute Z
                            Dim _iPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
                            _iPoint.PutCoords(dX, dY)
                            Dim _izawareAttentPoint As IZAware = _iPoint
                            _izawareAttentPoint.ZAware = True
                            _iPoint.Z = dZ
                            _pPolylineColl.AddPoint(_iPoint)
                        End If
                    End If
                Next k
            Else
                Return Nothing
            End If
            'correction z aware
            Dim _izawareAttent As IZAware = _pPolylineColl
            _izawareAttent.ZAware = True
            Return _pPolylineColl
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps each data entry's name attribute to its inner text. A repeated name makes Add throw,
    ''' and the exception ends the import through searchNodes.
    ''' </summary>
    Private Function getSchemaData(ByRef xmlDataList As Xml.XmlNodeList) As Dictionary(Of String, String)
        Dim dataDict As New Dictionary(Of String, String)
        Dim wsName As String, wsValue As String
        For Each dataNode As Xml.XmlNode In xmlDataList
            wsName = dataNode.Attributes(StringTable.GetString(63286)).Value
            wsValue = dataNode.InnerText
            dataDict.Add(wsName, wsValue)
        Next dataNode
        getSchemaData = dataDict
    End Function

    ''' <summary>
    ''' Reads one value per field of the root schema registered under the prefix plus this element's
    ''' name. Each value is the inner text of the child found by the XPath prefix plus the field
    ''' name, and a missing child gives an empty string.
    ''' </summary>
    Private Function getPlacemarkValues(ByRef placemarkNode As Xml.XmlNode) As Dictionary(Of String, String)
        Dim valueDict As Dictionary(Of String, String)
        Dim xPath As String
        Dim valueNode As Xml.XmlNode
        Dim wsValue As String
        Dim pXmlNameSpace As New Xml.XmlNamespaceManager(m_xNsmg)
        pXmlNameSpace.AddNamespace(StringTable.GetString(156274), m_wsGoogle)
        valueDict = New Dictionary(Of String, String)
        Dim schemaKey As String = StringTable.GetString(58619) & placemarkNode.Name
        Dim schemaDict As Dictionary(Of String, String) = m_pGSroot(schemaKey)
        For Each fieldName As String In schemaDict.Keys
            xPath = StringTable.GetString(222702) & fieldName
            valueNode = placemarkNode.SelectSingleNode(xPath, pXmlNameSpace)
            If Not valueNode Is Nothing Then
                wsValue = valueNode.InnerText
            Else
                wsValue = String.Empty
            End If
            valueDict.Add(fieldName, wsValue)
        Next fieldName
        getPlacemarkValues = valueDict
    End Function

    ''' <summary>
    ''' Maps each entry's name attribute to the inner text of its value child. For a repeated name
    ''' the first value is kept. A missing value child throws and ends the import.
    ''' </summary>
    Private Function getExtendedData(ByRef xmlDataList As Xml.XmlNodeList) As Dictionary(Of String, String)
        Dim dataDict As New Dictionary(Of String, String)
        Dim wsName As String, wsValue As String
        For Each dataNode As Xml.XmlNode In xmlDataList
            wsName = dataNode.Attributes(StringTable.GetString(63286)).Value
            wsValue = dataNode.Item(StringTable.GetString(222711)).InnerText
            If Not dataDict.ContainsKey(wsName) Then
                dataDict.Add(wsName, wsValue)
            End If
        Next dataNode
        getExtendedData = dataDict
    End Function

#Region "Output Creation"

    ''' <summary>
    ''' Opens the target workspace by category, picks a free feature class name from the document
    ''' name and creates a Z-enabled class in WGS 1984 geographic coordinates. The class gets an
    ''' object ID, the shape field, two fixed text fields and one field per schema entry. Because
    ''' the name comes from the document alone, several classes of one document become "Tour",
    ''' "Tour1", "Tour2" and so on. Errors are logged and Nothing is returned, which callers still
    ''' cache.
    ''' </summary>
    Private Function createGoogleOutputShape(ByVal wsName As String,
                                     ByVal wsCategory As String,
                                     ByVal wsDocName As String,
                                     ByVal geomType As String,
                                     ByVal schemaKey As String,
                                     ByVal dictKind As String) As IFeatureClass
        Dim bExists As Boolean
        ' Declare new object variables
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pFeatureWorkspace As IFeatureWorkspace = Nothing
        Dim pWGS84 As ISpatialReference2
        ' Declare local variables
        Dim wsSourcWS As String = String.Empty
        Dim wsDocWS As String = String.Empty
        Dim pObject As Object
        Dim pType As Type
        '
        Try
            'Spatial Reference
            Dim pSpatialreferenceSys As ISpatialReferenceFactory = New SpatialReferenceEnvironment
            pWGS84 = pSpatialreferenceSys.CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
            ' False origin at -180, -90 with 1000000 units per degree, which gives a coordinate
            ' resolution of one millionth of a degree.
            pWGS84.SetFalseOriginAndUnits(-180, -90, 1000000)
            ' Z values must lie between -1000000 and 1000000 to fit the domain.
            pWGS84.SetZDomain(-1000000, 1000000)
            Dim pWorkspaceFactory As IWorkspaceFactory = Nothing
            'check the Workspace file GDB or SHP connection
            If wsCategory = StringTable.GetString(113105) Or wsCategory = StringTable.GetString(113138) Then
                If wsCategory = StringTable.GetString(113105) Then
                    pType = ApplicationHost.GetTypeFromProgID(StringTable.GetString(53752))
                    pObject = Activator.CreateInstance(pType)
                    pWorkspaceFactory = CType(pObject, IWorkspaceFactory)
                ElseIf wsCategory = StringTable.GetString(113138) Then
                    pType = ApplicationHost.GetTypeFromProgID(StringTable.GetString(53660))
                    pObject = Activator.CreateInstance(pType)
                    pWorkspaceFactory = CType(pObject, IWorkspaceFactory)
                End If
                pFeatureWorkspace = pWorkspaceFactory.OpenFromFile(wsName, 0)
                Dim pWorkspace2 As IWorkspace2 = pFeatureWorkspace
                'find a free featureclass name
                wsSourcWS = wsDocName
                ' A taken name gets an increasing suffix: when "D" and "D1" exist, the class is
                ' named "D2".
                bExists = pWorkspace2.NameExists(esriDatasetType.esriDTFeatureClass, wsDocName)
                If bExists Then
                    Dim iCounter As Integer = 0
                    Do While bExists
                        iCounter += 1
                        wsSourcWS = wsDocName & iCounter
                        bExists = pWorkspace2.NameExists(esriDatasetType.esriDTFeatureClass, wsSourcWS)
                    Loop
                End If
            ElseIf wsCategory = StringTable.GetString(113092) Then
                'Shapefile
                pType = ApplicationHost.GetTypeFromProgID(StringTable.GetString(53560))
                pObject = Activator.CreateInstance(pType)
                pWorkspaceFactory = CType(pObject, IWorkspaceFactory)
                '
                wsSourcWS = wsDocName
                ' File-based targets are checked by building the path from the folder, a
                ' separator, the candidate name and a file suffix, with the same counter scheme as
                ' above.
                wsDocWS = wsName & StringTable.GetString(221455) & wsDocName & StringTable.GetString(54089)
                bExists = FieldHelper.FileExists(wsDocWS)
                If bExists Then
                    Dim iCounter As Integer = 0
                    Do While bExists
                        iCounter += 1
                        wsSourcWS = wsDocName & iCounter
                        wsDocWS = wsName & StringTable.GetString(221455) & wsSourcWS & StringTable.GetString(54089)
                        bExists = FieldHelper.FileExists(wsDocWS)
                    Loop
                End If
                pFeatureWorkspace = pWorkspaceFactory.OpenFromFile(wsName, 0)
            End If
            'Create the required fields
            Dim pFields As IFields = New Fields
            Dim pFieldsE As IFieldsEdit = pFields
            Dim pGeomDef As IGeometryDef = New GeometryDef
            Dim pGeomDefE As IGeometryDefEdit = pGeomDef
            With pGeomDefE
                'Depends on Type
                If geomType = StringTable.GetString(8814) Then
                    .GeometryType = esriGeometryType.esriGeometryPolygon
                ElseIf geomType = StringTable.GetString(8981) Then
                    .GeometryType = esriGeometryType.esriGeometryPolyline
                ElseIf geomType = StringTable.GetString(16102) Then
                    .GeometryType = esriGeometryType.esriGeometryPoint
                ElseIf geomType = StringTable.GetString(53988) Then
                    .GeometryType = esriGeometryType.esriGeometryMultipoint
                End If
                .SpatialReference = pWGS84
                .HasM = False
                .HasZ = True
            End With
            'ID field
            Dim featureFd As IField = New ESRI.ArcGIS.Geodatabase.Field
            Dim fieldE As IFieldEdit = featureFd
            fieldE.Name = StringTable.GetString(54009)
            fieldE.Type = esriFieldType.esriFieldTypeOID
            pFieldsE.AddField(featureFd)
            'shape field
            featureFd = New ESRI.ArcGIS.Geodatabase.Field
            fieldE = featureFd
            fieldE.Name = StringTable.GetString(153308)
            fieldE.Type = esriFieldType.esriFieldTypeGeometry
            fieldE.GeometryDef = pGeomDefE
            pFieldsE.AddField(featureFd)
            'Create the feature class
            pFeatureClass = pFeatureWorkspace.CreateFeatureClass(wsSourcWS, pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, StringTable.GetString(153308), "")
            If (Not (pFeatureClass Is Nothing)) Then
                ' The two fixed text fields receive the element's name text (length 100) and style
                ' text (length 250) in insertMeasureGoogleShape.
                Me.addFieldTextbox(pFeatureClass, StringTable.GetString(222722), StringTable.GetString(63846), 100, 0, StringTable.GetString(7511), 0)
                '
                Me.addFieldTextbox(pFeatureClass, StringTable.GetString(222737), StringTable.GetString(63846), 250, 0, StringTable.GetString(7511), 0)
                'Note: Field valueType = length of the string + precision
                If Not (schemaKey = String.Empty) Then
                    Dim simpledata As New Dictionary(Of String, String)
                    If dictKind = StringTable.GetString(221979) Then
                        simpledata = Me.m_pGSroot(schemaKey)
                    Else
                        simpledata = Me.m_pGSsub(schemaKey)
                    End If
                    If Not simpledata Is Nothing Then
                        ' copyNiceDict derives valid, unique output names. Each value becomes
                        ' "type, separator, output name", split here into striv(0) and striv(1).
                        simpledata = copyNiceDict(simpledata, wsCategory)
                        'Make fields now
                        For Each var As String In simpledata.Keys
                            Dim wsFieldName As String = var
                            Dim wsValue As String = simpledata(var)
                            Dim striv() As String = Split(wsValue, StringTable.GetString(52233))
                            'len and column
                            Dim iLen As Integer, iPrec As Integer
                            ' The four pairs of type names match the branches of addFieldTextbox:
                            ' text with length 50, double with 16 and scale 8, integer with 16,
                            ' and short integer with 8. Any other type name becomes text with
                            ' length 50.
                            If striv(0) = StringTable.GetString(63846) Or striv(0) = StringTable.GetString(222754) Then
                                iLen = 50
                                iPrec = 0
                            ElseIf striv(0) = StringTable.GetString(63822) Or striv(0) = StringTable.GetString(63835) Then
                                iLen = 16
                                iPrec = 8
                            ElseIf striv(0) = StringTable.GetString(57629) Or striv(0) = StringTable.GetString(222769) Then
                                iLen = 16
                                iPrec = 0
                            ElseIf striv(0) = StringTable.GetString(222778) Or striv(0) = StringTable.GetString(222789) Then
                                iLen = 8
                                iPrec = 0
                            Else
                                iLen = 50
                                iPrec = 0
                            End If
                            Me.addFieldTextbox(pFeatureClass, striv(1), striv(0), iLen, iPrec, StringTable.GetString(7511), 0)
                        Next var
                    End If
                    ' Storing the renamed dictionary back is what lets insertMeasureGoogleShape
                    ' map source field names to output columns. It has to happen before the first
                    ' insert for this schema.
                    If dictKind = StringTable.GetString(221979) Then
                        Me.m_pGSroot(schemaKey) = simpledata
                    Else
                        Me.m_pGSsub(schemaKey) = simpledata
                    End If
                End If
            End If
            'return it
            createGoogleOutputShape = pFeatureClass

        Catch ex As Exception
            ' Err.Description carries the caught exception's message into the log.
            Dim winCaption As String = StringTable.GetString(52104) & Err.Description & ErrorReporter.GetErrorLocation()
            Call MessageHelper.LogAction(winCaption, StringTable.GetString(222802), False)
            createGoogleOutputShape = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps every source field name to its original type plus a workspace-safe output name. The
    ''' output name is the cleaned name, cut to 10 characters for the third workspace category.
    ''' Short names equal to one of three fixed names, compared uppercased, are replaced. Collisions
    ''' get a numeric suffix. Keys stay the source names, so placemark data still matches them.
    ''' </summary>
    Private Function copyNiceDict(ByRef originalDict As Dictionary(Of String, String), ByRef wsCategory As String) As Dictionary(Of String, String)
        Dim sFldvalue As String = String.Empty 'neuer Name
        Dim usedNames As New List(Of String)
        Dim nicedict As New Dictionary(Of String, String) 'Original Feldername, Wert + neuer Kurzname
        For Each var As String In originalDict.Keys
            Dim cleanName As String = System.Text.RegularExpressions.Regex.Replace(var, StringTable.GetString(221675), StringTable.GetString(54621))
            If Len(cleanName) > 10 Then
                If wsCategory = StringTable.GetString(113092) Then
                    'cut the longName
                    sFldvalue = Strings.Left(cleanName, 10)
                Else
                    'Copy the longName
                    sFldvalue = cleanName
                End If
            Else
                If UCase(cleanName) = StringTable.GetString(153319) Then
                    'value reserve own Fieldname...
                    sFldvalue = StringTable.GetString(86764)
                ElseIf UCase(cleanName) = StringTable.GetString(54016) Then
                    'value reserve own Fieldname...
                    sFldvalue = StringTable.GetString(86764)
                ElseIf UCase(cleanName) = StringTable.GetString(153308) Then
                    sFldvalue = StringTable.GetString(220186)
                Else
                    'Copy the longName
                    sFldvalue = cleanName
                End If
            End If

            ' Collision example for the third category: cleaned names "temperaturemax" and
            ' "temperaturemin" both cut to "temperatur", so the second becomes the first 8
            ' characters plus 1, "temperat1". After the suffix passes 98 the loop gives up and the
            ' duplicate name is kept, so creating that field later fails and is logged.
            If usedNames.Contains(sFldvalue) Then
                Dim z As Integer = 1
                Do While usedNames.Contains(sFldvalue)
                    If wsCategory = StringTable.GetString(113092) Then
                        'cut the longName
                        sFldvalue = Strings.Left(cleanName, 8) & z
                    Else
                        sFldvalue = cleanName & z
                    End If
                    z += 1
                    If z > 98 Then
                        Exit Do
                    End If
                Loop
            End If
            '
            usedNames.Add(sFldvalue)
            ' The value joins the original type name and the new output name with the separator
            ' that createGoogleOutputShape and the insert split on.
            nicedict.Add(var, originalDict(var) & StringTable.GetString(52233) & sFldvalue)
        Next var
        Return nicedict
    End Function

    ''' <summary>
    ''' An existing field name returns silently. Failures are logged; the field is then absent and
    ''' its values are skipped on insert.
    ''' </summary>
    Private Sub addFieldTextbox(ByVal pGisData As IFeatureClass, ByVal textNameField As String, ByVal typeOfLen As String, ByVal len1 As Integer, ByVal Precision As Integer, ByVal defaultText As String, ByVal defaultvalue As Integer)
        Try
            Dim _pField As IField = New ESRI.ArcGIS.Geodatabase.Field
            Dim _pFieldC As IFieldEdit = _pField
            'check if field exists
            If Not (pGisData.FindField(textNameField) = -1) Then
                Exit Sub
            End If
            With _pFieldC
                .Editable = True
                ' Precision takes the length argument for every type. Only the double branch also
                ' sets Scale from the precision argument.
                .Precision = len1
                .IsNullable = True
                .Name = textNameField
                If typeOfLen = StringTable.GetString(63846) Or typeOfLen = StringTable.GetString(222754) Then
                    .Type = esriFieldType.esriFieldTypeString
                    .Length = len1
                    .DefaultValue = defaultText
                ElseIf typeOfLen = StringTable.GetString(63822) Or typeOfLen = StringTable.GetString(63835) Then
                    .Type = esriFieldType.esriFieldTypeDouble
                    .Scale = Precision
                    .DefaultValue = defaultvalue
                ElseIf typeOfLen = StringTable.GetString(57629) Or typeOfLen = StringTable.GetString(222769) Then
                    .Type = esriFieldType.esriFieldTypeInteger
                    .DefaultValue = defaultvalue
                ElseIf typeOfLen = StringTable.GetString(222778) Or typeOfLen = StringTable.GetString(222789) Then
                    .Type = esriFieldType.esriFieldTypeSmallInteger
                    .DefaultValue = defaultvalue
                Else
                    .Type = esriFieldType.esriFieldTypeString
                    .Length = len1
                    .DefaultValue = defaultText
                End If
            End With
            '
            pGisData.AddField(_pField)

        Catch
            Call MessageHelper.LogAction(StringTable.GetString(52104) & Err.Description & ErrorReporter.GetErrorLocation(), StringTable.GetString(222802), False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes exactly one feature per call. The insert cursor is opened, flushed and released each
    ''' time. Any exception reports the error and skips the feature.
    ''' </summary>
    Private Sub insertMeasureGoogleShape(ByVal pNewShapeclass As IFeatureClass, ByVal geomType As String, ByVal subName As String, ByVal textstyle As String, ByVal _pGeoCol As IGeometryCollection, ByRef pAttributeFields As Dictionary(Of String, String), ByRef pSchemaFields As Dictionary(Of String, String))
        ' Builds the shape by kind: a point from the bag's first geometry, a polyline from all
        ' points in order, or a polygon from closed rings simplified at the end. It then fills the
        ' two fixed text fields and the schema fields present in the class, and inserts through a
        ' buffered cursor. A Nothing geometry bag throws on first use and is logged like any other
        ' error.
        Dim insertCursor As IFeatureCursor = Nothing
        Dim rowbuffer As IFeatureBuffer = Nothing
        Dim wsLayerSetField As IField = Nothing
        '
        Try
            Dim tStart As Double = DateAndTime.Timer
            ' Indexes are -1 when the fixed fields could not be created, and those fields are then
            ' skipped.
            Dim iSubNameField As Integer = pNewShapeclass.FindField(StringTable.GetString(222722))
            Dim iTextStyleField As Integer = pNewShapeclass.FindField(StringTable.GetString(222737))
            '
            insertCursor = pNewShapeclass.Insert(True)
            rowbuffer = pNewShapeclass.CreateFeatureBuffer
            'Point Line oder Poly
            If geomType = StringTable.GetString(16102) Then
                Dim _pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
                _pPoint = _pGeoCol.Geometry(0)
                'is not empty?
                If _pPoint.IsEmpty = False Then
                    Dim izaw As IZAware = _pPoint
                    izaw.ZAware = True
                    If ErrorReporter.IsZNaN(_pPoint) Then
                        _pPoint.Z = 0.0
                    End If
                    rowbuffer.Shape = _pPoint
                End If
            ElseIf geomType = StringTable.GetString(8981) Then
                Dim _pPolyline As IPolyline = New Polyline
                Dim _pPolyLineColl As IPointCollection = New Polyline
                For p As Integer = 0 To _pGeoCol.GeometryCount - 1
                    ' All points become a single path in input order, so no multi-part lines are
                    ' produced.
                    _pPolyLineColl.AddPoint(_pGeoCol.Geometry(p))
                Next p
                'Nun der Datensatz zusammenbauen
                _pPolyline = _pPolyLineColl
                Dim izaw As IZAware = _pPolyline
                izaw.ZAware = True
                rowbuffer.Shape = _pPolyline
            ElseIf geomType = StringTable.GetString(8814) Then
                Dim _pPolygon As IPolygon = New Polygon
                Dim _pPolygonColl As IGeometryCollection = New Polygon
                'Aus den einzelnen Komponenten wird hier das Polygon zusammengebaut
                For p As Integer = 0 To _pGeoCol.GeometryCount - 1
                    Dim _pSegColl As ISegmentCollection = New Ring
                    Dim _pPointColK As IPointCollection = _pGeoCol.Geometry(p)
                    'Mindestens aus 3 Punkten besteht das Ganze
                    If _pPointColK.PointCount > 2 Then
                        _pPointColK.AddPoint(_pPointColK.Point(0))
                        For k As Integer = 0 To (_pPointColK.PointCount - 2)
                            Dim _pStrtPoint As IPoint = _pPointColK.Point(k)
                            Dim _pEndPoint As IPoint = _pPointColK.Point(k + 1)
                            Dim _Line As ILine = New Line
                            _Line.PutCoords(_pStrtPoint, _pEndPoint)
                            'add the segment to the ring
                            _pSegColl.AddSegment(_Line)
                        Next k
                        Dim zaware As IZAware = _pSegColl
                        zaware.ZAware = True
                        Dim _pRingGeom As IGeometry = _pSegColl
                        _pPolygonColl.AddGeometries(1, _pRingGeom)
                    End If
                Next p
                If Not _pPolygonColl Is Nothing Then
                    'Korrektur von Selbstüberkreuzung
                    Dim _zaware As IZAware = _pPolygonColl
                    _zaware.ZAware = True
                    Dim _ITopoOperateCAll As ITopologicalOperator2 = _pPolygonColl
                    _ITopoOperateCAll.IsKnownSimple = False
                    ' Simplify runs over all rings of the polygon together. IsKnownSimple is
                    ' cleared first so the operation is carried out.
                    _ITopoOperateCAll.Simplify()
                End If
                rowbuffer.Shape = _pPolygonColl
            End If
            Dim tEnd As Double = DateAndTime.Timer
            ' Only geometry building is timed, and the time is added to the instance total.
            m_dRuntime += (tEnd - tStart)
            If iSubNameField <> -1 Then
                rowbuffer.Value(iSubNameField) = subName
            End If
            If iTextStyleField <> -1 Then
                rowbuffer.Value(iTextStyleField) = textstyle
            End If
            'Auch Attribute einspielen
            If Not (pAttributeFields Is Nothing) Then
                For Each simpleField As String In pAttributeFields.Keys
                    If pSchemaFields.ContainsKey(simpleField) Then
                        Dim infoStream As String = pSchemaFields(simpleField)
                        Dim wsSplit() As String = Split(infoStream, StringTable.GetString(52233))
                        Dim wsFieldName As String = wsSplit(1)
                        Dim simplemultiAttrib As String = pAttributeFields(simpleField)
                        If Not simplemultiAttrib Is Nothing Then
                            Dim ifieldNumber As Integer = pNewShapeclass.FindField(wsFieldName)
                            If Not (ifieldNumber = -1) Then
                                wsLayerSetField = pNewShapeclass.Fields.Field(ifieldNumber)
                                If wsLayerSetField.Editable = True Then
                                    'numeric field types
                                    If wsLayerSetField.Type < esriFieldType.esriFieldTypeString Then
                                        If Not IsNumeric(Trim(simplemultiAttrib)) Then
                                            simplemultiAttrib = StringTable.GetString(61621)
                                        End If
                                    End If
                                    'check type
                                    If wsLayerSetField.Type = esriFieldType.esriFieldTypeInteger Then
                                        ' Conversion follows VB rules: CLng rounds "12.7" to 13,
                                        ' and a value out of range throws, which skips the whole
                                        ' feature.
                                        rowbuffer.Value(ifieldNumber) = CLng(simplemultiAttrib)
                                    ElseIf wsLayerSetField.Type = esriFieldType.esriFieldTypeSmallInteger Then
                                        rowbuffer.Value(ifieldNumber) = CInt(simplemultiAttrib)
                                    ElseIf wsLayerSetField.Type = esriFieldType.esriFieldTypeDouble Or wsLayerSetField.Type = esriFieldType.esriFieldTypeSingle Then
                                        rowbuffer.Value(ifieldNumber) = CDbl(simplemultiAttrib)
                                    Else
                                        rowbuffer.Value(ifieldNumber) = simplemultiAttrib
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next simpleField
            End If
            ' Flush writes the buffered insert, so each call commits its single feature.
            Dim rowid As Object = insertCursor.InsertFeature(rowbuffer)
            insertCursor.Flush()
        Catch ex As Exception
            Dim winCaption As String = StringTable.GetString(52104) & Err.Description & ErrorReporter.GetErrorLocation()
            Call MessageHelper.LogAction(winCaption, StringTable.GetString(222831), False)
        Finally
            ' Cursor and buffer are released in Finally, even after an error.
            ErrorReporter.ReleaseComObject(insertCursor)
            ErrorReporter.ReleaseComObject(rowbuffer)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when every key of dict1 is also in dict2; extra keys in dict2 are ignored, and
    ''' an empty dict1 gives True. For example, {a, b} against {a, b, c} is True, while {a, b}
    ''' against {a} is False.
    ''' </summary>
    Private Function compareDict(ByRef dict1 As Dictionary(Of String, String), ByRef dict2 As Dictionary(Of String, String)) As Boolean
        For Each varname As String In dict1.Keys
            If dict2.ContainsKey(varname) = False Then
                Return False
            End If
        Next varname
        Return True
    End Function

#End Region


End Class
End Namespace
