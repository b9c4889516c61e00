Imports App
Imports ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri
Imports System.Windows.Forms

''' <summary>
''' Each test writes line shapefiles at SplitTests' paths. It then checks CleanToolStr directly, the
''' geoprocessing gate around it, and the wizard that drives it from a map.
''' </summary>
Public Class CleanPseudoTests
    ''' <summary>
    ''' Only its Path and Shapes helpers are used, so every input and output file lands where
    ''' SplitTests places it.
    ''' </summary>
    ReadOnly Data As New SplitTests

    Function Path(ByVal name As String) As String
        Return Data.Path(name)
    End Function

    ''' <summary>A line shapefile: per line its shape, NAME, POP, FROMV and TOV.</summary>
    Function Lines(ByVal name As String, ParamArray rows As Object()()) As IFeatureClass
        ' Each row gives its shape as well-known text in r(0), then NAME, POP, FROMV and TOV from
        ' r(1) to r(4). The file is written and then reopened, so the test works on a feature
        ' class read from disk.
        Dim reader As New NetTopologySuite.IO.WKTReader
        Shapefile.WriteAllFeatures(rows.Select(Function(r) CType(New Feature(reader.Read(CStr(r(0))), New AttributesTable From {{"NAME", r(1)}, {"POP", r(2)}, {"FROMV", r(3)}, {"TOV", r(4)}}), NetTopologySuite.Features.IFeature)), Path(name))
        Return ShapefileClass.Open(Path(name))
    End Function

    <Fact>
    Public Sub MergeJoinsAChainOfThreeAndLeavesAThreeWayNodeAndADifferentNameAlone()
        ' The ends at x = 10 and x = 20 each join exactly two lines named a, so the first three
        ' lines merge even though the second and third run backwards. At x = 30 three lines meet,
        ' and at x = 40 the names a and b differ, so those lines stay apart.
        Dim fc As IFeatureClass = Lines("lines", {"LINESTRING (0 0, 10 0)", "a", 1.0, 0.0, 10.0}, {"LINESTRING (20 0, 10 0)", "a", 2.0, 20.0, 10.0}, {"LINESTRING (30 0, 20 0)", "a", 4.0, 30.0, 20.0},
            {"LINESTRING (30 0, 40 0)", "a", 8.0, 0.0, 0.0}, {"LINESTRING (30 0, 30 10)", "a", 16.0, 0.0, 0.0}, {"LINESTRING (40 0, 50 0)", "b", 32.0, 0.0, 0.0})
        Dim rules As New Dictionary(Of String, String) From {{"NAME", "99286"}, {"POP", "101179"}, {"FROMV", "171461" & "52233" & "TOV"}}
        Assert.NotNull(FeatureClassBuilder.CleanToolStr(fc, Path("out"), New List(Of String) From {"NAME"}, rules))
        Assert.Equal({"MULTILINESTRING ((0 0, 10 0, 20 0, 30 0))", "MULTILINESTRING ((30 0, 40 0))", "MULTILINESTRING ((30 0, 30 10))", "MULTILINESTRING ((40 0, 50 0))"}, Data.Shapes("out"))
        ' POP of the chain is 1 + 2 + 4 = 7; the three untouched lines keep 8, 16 and 32.
        Assert.Equal({7.0, 8.0, 16.0, 32.0}, GeoprocessingTests.Column(Path("out"), "POP"))
        ' The chain's FROMV of 0 is the first line's. Its TOV of 30 is the FROMV of the third
        ' line, which is drawn from 30 to 20 and so is reversed in the chain, where the FROMV rule
        ' pairs it with TOV.
        Assert.Equal({0.0, 30.0}, {GeoprocessingTests.Column(Path("out"), "FROMV")(0), GeoprocessingTests.Column(Path("out"), "TOV")(0)})
        ' The values are 0 for the chain merged from inputs 0 to 2, then 3, 4 and 5 for the lines
        ' left as they were.
        Assert.Equal({0, 3, 4, 5}, GeoprocessingTests.Column(Path("out"), "54859"))
        ' Run again into the output the first call wrote, the same call gives Nothing.
        Assert.Null(FeatureClassBuilder.CleanToolStr(fc, Path("out"), New List(Of String) From {"NAME"}, rules))
    End Sub

    <Fact>
    Public Sub GateRefusesTheToolWithoutOutput()
        Lines("lines", {"LINESTRING (0 0, 10 0)", "a", 1.0, 0.0, 0.0})
        ' Through tool 2391, the gate ends the run with nothing in the third item and 148 as the
        ' last error.
        Assert.Equal(0, GeoprocessingTests.Run("2391", Path("lines"), Path("out")).Item3.Count)
        Assert.Equal("148", ErrorReporter.LastError)
        ' Two pair rules on one partner field also come to the gate.
        Assert.Equal(0, GeoprocessingTests.Run("2391", Path("lines"), Path("out"), "NAME", "POP 171461 TOV;FROMV 171461 TOV").Item3.Count)
        Assert.Equal("148", ErrorReporter.LastError)
        ' Neither gated run wrote the output.
        Assert.False(IO.File.Exists(Path("out")))
    End Sub

    ''' <summary>The wizard on a map of the layer, shown, with the output chosen and the layer picked.</summary>
    Function Wizard(ByVal layer As IFeatureClass, ByVal app As ESRI.ArcGIS.ArcMapUI.MxApplication) As QuavaTec.CleanPseudoWizard
        ' The layer goes on the focus map, and the application to ApplicationHost, before the
        ' wizard is built, so that LayerCombo has the layer at index 0 to pick.
        LayerLookup.AddFeatureClassToMap(layer, CType(app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap)
        ApplicationHost.MxApplication = app
        Dim w As New QuavaTec.CleanPseudoWizard
        w.Show()
        w.txtResult.Text = Path("out")
        w.LayerCombo.SelectedIndex = 0
        ' With the output and the layer set, Next leads on to the page of available fields.
        w.MainWizard.btnNext.PerformClick()
        Return w
    End Function

    <Fact>
    Public Sub WizardMergesByItsDefaultPoliciesAndAddsTheResultToTheMap()
        Dim app As New ESRI.ArcGIS.ArcMapUI.MxApplication
        ' An empty file already sits at the output path, and the finish below still succeeds over
        ' it.
        IO.File.WriteAllText(Path("out"), "")
        Using w = Wizard(Lines("lines", {"LINESTRING (0 0, 10 0)", "a", 1.0, 0.0, 0.0}, {"LINESTRING (10 0, 20 0)", "a", 2.0, 0.0, 0.0}), app)
        w.AvailableFieldsList.SetSelected(0, True)
        w.AddFieldButton.PerformClick()
        w.MainWizard.btnNext.PerformClick()
        ' The next page lists POP with its default rule, 101179, in the grid's first row.
        Assert.Equal({"POP", "101179"}, {w.FieldGrid(0, 0).Value, w.FieldGrid(1, 0).Value})
        ' Finish opens a modal ResultDialog that would block PerformClick. The timer ticks inside
        ' that dialog's loop and closes it, so the click returns.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub() Application.OpenForms.OfType(Of QuavaTec.ResultDialog)().FirstOrDefault()?.Close()
            t.Start()
            w.MainWizard.btnFinish.PerformClick()
        End Using
        End Using
        Assert.Equal({"MULTILINESTRING ((0 0, 10 0, 20 0))"}, Data.Shapes("out"))
        ' The two lines meet end to end with the same name, so they merge and POP sums to 1 + 2 =
        ' 3.
        Assert.Equal({3.0}, GeoprocessingTests.Column(Path("out"), "POP"))
        ' The result is added to the map as a layer named after the output file.
        Assert.Equal("out", CType(app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap.Layer(0).Name)
    End Sub

    <Fact>
    Public Sub WizardReportsAFinishThatFails()
        Dim app As New ESRI.ArcGIS.ArcMapUI.MxApplication
        LayerLookup.AddFeatureClassToMap(Lines("lines", {"LINESTRING (0 0, 10 0)", "a", 1.0, 0.0, 0.0}), CType(app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap)
        ApplicationHost.MxApplication = app
        ErrorReporter.ClearErrors()
        Using w As New QuavaTec.CleanPseudoWizard
            w.Show()
            ' Finish is on from the first page, before a layer is picked.
            w.MainWizard.btnFinish.PerformClick()
            ' A failed finish leaves the wizard open and records an error instead of writing
            ' output.
            Assert.False(w.IsDisposed)
        End Using
        Assert.NotEmpty(ErrorReporter.LastError)
        Assert.False(IO.File.Exists(Path("out")))
    End Sub

    <Fact>
    Public Sub WizardRefusesALayerOverItsUnregisteredLimit()
        ' The input is 101 one-unit lines, each touching the next end to end.
        Using w = Wizard(Lines("lines", Enumerable.Range(0, 101).Select(Function(i) New Object() {"LINESTRING (" & i & " 0, " & i + 1 & " 0)", "a", 1.0, 0.0, 0.0}).ToArray()), New ESRI.ArcGIS.ArcMapUI.MxApplication)
        ' Moves the available fields across one at a time until the list is empty.
        Do While w.AvailableFieldsList.Items.Count > 0
            w.AvailableFieldsList.SetSelected(0, True)
            w.AddFieldButton.PerformClick()
        Loop
        w.MainWizard.btnFinish.PerformClick()
        ' This finish closes and disposes the wizard, unlike the failed one, yet writes nothing
        ' and leaves the text below as the last error.
        Assert.True(w.IsDisposed)
        End Using
        Assert.Equal("Clean Roads network dataset", ErrorReporter.LastError)
        Assert.False(IO.File.Exists(Path("out")))
    End Sub
End Class
