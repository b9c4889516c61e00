Imports System.Reflection
Imports System.Windows.Forms
Imports App
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports QuavaTec

Public Class KmlImportTests
    ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "kmlin" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>The wizard, shown, with its file dialog set up to open the KML named in the folder.</summary>
    Function Wizard(ByVal kml As String) As ImportFromGoogleWizard
        IO.File.WriteAllText(IO.Path.Combine(Folder, kml), "<kml xmlns=""http://www.opengis.net/kml/2.2""><Document><Placemark><Point><coordinates>8.5,47.3</coordinates></Point></Placemark></Document></kml>")
        Dim w As New ImportFromGoogleWizard
        w.FileOpenDialog.InitialDirectory = Folder
        w.FileOpenDialog.FileName = kml
        w.Show()
        Return w
    End Function

    ''' <summary>Runs action while a timer answers its modal dialogs: the file dialog is accepted, the folder
    ''' dialog takes the next of folders (Nothing cancels), other forms are closed (their texts returned).</summary>
    Shared Function Answering(ByVal action As Action, ParamArray folders As String()) As List(Of String)
        Dim closed As New List(Of String), queue As New Queue(Of String)(folders)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                    ' Mono's common dialogs show a form that knows its dialog as owner.
                    Dim dlg = f.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)
                    If TypeOf dlg Is FolderBrowserDialog AndAlso queue.Peek() IsNot Nothing Then
                        CType(dlg, FolderBrowserDialog).SelectedPath = queue.Dequeue()
                        CType(f.AcceptButton, Button).PerformClick()
                    ElseIf TypeOf dlg Is FileDialog Then
                        CType(f.AcceptButton, Button).PerformClick()
                    Else
                        If dlg IsNot Nothing Then queue.Dequeue()
                        closed.Add(If(TypeOf f Is ResultDialog, CType(f, ResultDialog).lblText.Text, f.Text))
                        f.Close()
                    End If
                Next
            End Sub
            t.Start()
            action()
        End Using
        Return closed
    End Function

    Shared Function Member(ByVal w As ImportFromGoogleWizard, ByVal name As String, ParamArray args As Object()) As Object
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        If args.Length = 0 Then Return GetType(ImportFromGoogleWizard).GetField(name, flags).GetValue(w)
        Return GetType(ImportFromGoogleWizard).GetMethod(name, flags).Invoke(w, args)
    End Function

    <Fact>
    Public Sub KmlFromFileChoiceToFinishStopsAtTheExtensionCheckOnTheseStrings()
        ApplicationHost.MxApplication = New ESRI.ArcGIS.ArcMapUI.MxApplication
        Dim w = Wizard("route.kml")
        Assert.False(w.WizardControl.CurrentPage.FinishEnabled)
        Dim shown = Answering(Sub()
            w.cmdInput.PerformClick()
            Assert.Equal(IO.Path.Combine(Folder, "route.kml"), w.txtIn.Text)
            Assert.False(w.WizardControl.CurrentPage.FinishEnabled)
            w.cmdResultShape.PerformClick()
            Assert.True(w.WizardControl.CurrentPage.FinishEnabled)
            w.LoadCheckBox.Checked = True
            w.WizardControl.btnFinish.PerformClick()
        End Sub, Folder)
        ' The extension (last three characters) never equals the table's numbers: the failure text.
        Assert.Equal({"180998"}, shown)
        Assert.True(w.IsDisposed)
        Assert.Equal({"route.kml"}, IO.Directory.GetFiles(Folder).Select(Function(f) IO.Path.GetFileName(f)))
        Assert.Equal(0, CType(ApplicationHost.ArcApplication.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap.LayerCount)
    End Sub

    <Fact>
    Public Sub WorkspaceChoiceSetsTheCategoryAndCancelDisablesFinish()
        Dim w = Wizard("a.kml")
        Dim gdb As String = IO.Directory.CreateDirectory(IO.Path.Combine(Folder, "out.gdb")).FullName
        Dim mdb As String = IO.Directory.CreateDirectory(IO.Path.Combine(Folder, "out.mdb")).FullName
        Dim categories As New List(Of String)
        Answering(Sub()
            w.cmdInput.PerformClick()
            For Each expected In {gdb, mdb, Folder}
                w.cmdResultShape.PerformClick()
                Assert.Equal(expected, w.txtResult.Text)
                categories.Add(CType(Member(w, "m_pWorkspace"), ApplicationHost.ExportContext).wsCategory)
            Next
            w.cmdResultShape.PerformClick()
        End Sub, gdb, mdb, Folder, Nothing)
        Assert.Equal({"113138", "113105", "113092"}, categories)
        Assert.Equal("", w.txtResult.Text)
        Assert.False(w.WizardControl.CurrentPage.FinishEnabled)
        w.Close()
    End Sub

    <Fact>
    Public Sub UnregisteredPlacemarkCountsOnceTowardsTheLimit()
        Dim w As New ImportFromGoogleWizard
        Assert.False(CBool(Member(w, "m_bSilentMode")))
        ' The shapefile category: its factory by ProgId, a point class named after the document.
        Dim fc As IFeatureClass = Member(w, "createGoogleOutputShape", Folder, "113092", "doc", "16102", "", "")
        Dim pts As IPointCollection = New Multipoint
        pts.AddPoint(New ESRI.ArcGIS.Geometry.Point With {.X = 8.5, .Y = 47.3})
        ' The two fixed text fields hold names of 100 and styles of 250 characters.
        Dim pName As New String("a"c, 100), pStyle As New String("b"c, 250)
        Member(w, "insertMeasureGoogleShape", fc, "16102", pName, pStyle, pts, Nothing, Nothing)
        Assert.Equal(1, fc.FeatureCount(Nothing))
        Dim pRow = NetTopologySuite.IO.Esri.Shapefile.ReadAllFeatures(IO.Path.Combine(Folder, "doc.shp")).Single()
        Assert.Equal({pName, pStyle}, {pRow.Attributes("222722"), pRow.Attributes("222737")})
        ' Only searchNodes raises the counter, once per placemark.
        Assert.Equal(0, CInt(Member(w, "m_iErrFeat")))
        w.Dispose()
    End Sub

    <Fact>
    Public Sub AFailureWhileWalkingAContainerEndsTheImport()
        Dim w As New ImportFromGoogleWizard
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<kml xmlns=""http://www.opengis.net/kml/2.2""><Document><name>doc</name><Placemark><Point><coordinates>8.5,47.3</coordinates></Point></Placemark></Document></kml>")
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(ImportFromGoogleWizard).GetField("m_xNsmg", flags).SetValue(w, doc.NameTable)
        GetType(ImportFromGoogleWizard).GetField("m_wsGoogle", flags).SetValue(w, doc.DocumentElement.NamespaceURI)
        ' The element paths are the table's numbers, so selecting the container's placemarks fails:
        ' the failure reaches ImportFile, which reports it and returns False.
        Assert.Throws(Of TargetInvocationException)(Sub() Member(w, "searchNodes", doc.DocumentElement.FirstChild, Folder, "113092"))
        w.Dispose()
    End Sub
End Class
