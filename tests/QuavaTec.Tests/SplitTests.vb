Imports App
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri

''' <summary>
''' Tests for the line-splitting operations of FeatureClassBuilder and for the geoprocessing tools
''' that wrap them. Each test writes small shapefile layers into its own temporary folder with
''' Layer, runs a split, then reads the output back in file order as well-known text through Shapes
''' and as attribute columns through GeoprocessingTests.Column. Because every input feature has POP
''' 100, FROMV 0 and TOV 20, the expected output values can be worked out by hand from piece
''' lengths. The gate tests check that both tools return no output, set ErrorReporter.LastError and
''' write no file.
''' </summary>
Public Class SplitTests
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets a fresh GUID-named folder
    ''' and can reuse layer names such as "lines" without clashing.
    ''' </summary>
    ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "split" & Guid.NewGuid().ToString("N"))).FullName

    Function Path(ByVal name As String) As String
        Return IO.Path.Combine(Folder, name & ".shp")
    End Function

    ''' <summary>A class of the shapes (well-known text), each with NAME "a", POP 100, FROMV 0 and TOV 20.</summary>
    Function Layer(ByVal name As String, ParamArray wkt As String()) As IFeatureClass
        Dim reader As New NetTopologySuite.IO.WKTReader
        Shapefile.WriteAllFeatures(wkt.Select(Function(w) CType(New Feature(reader.Read(w), New AttributesTable From {{"NAME", "a"}, {"POP", 100.0}, {"FROMV", 0.0}, {"TOV", 20.0}}), NetTopologySuite.Features.IFeature)), Path(name))
        ' Reopens the file just written so that the split methods get an IFeatureClass rather than
        ' NetTopologySuite features.
        Return New ShapefileWorkspace(Folder).OpenFeatureClass(name)
    End Function

    Function Shapes(ByVal name As String) As String()
        Return Shapefile.ReadAllFeatures(Path(name)).Select(Function(f) f.Geometry.AsText()).ToArray()
    End Function

    <Fact>
    Public Sub SplitPolylineCutsAtTheDistanceAndSharesANumericValue()
        Dim lines As IFeatureClass = Layer("lines", "LINESTRING (0 0, 10 0, 10 10)", "LINESTRING (20 0, 24 0)")
        ' The line of length 20 is cut once, 5 units from its start, giving pieces of 5 and 15.
        ' The line of length 4 is shorter than 5 and stays whole.
        Assert.NotNull(FeatureClassBuilder.ET_SplitPolyline(lines, Path("out"), "104976", 5, New Dictionary(Of String, String) From {{"POP", "55426"}}, New Dictionary(Of String, String)))
        Assert.Equal({"MULTILINESTRING ((0 0, 5 0))", "MULTILINESTRING ((5 0, 10 0, 10 10))", "MULTILINESTRING ((20 0, 24 0))"}, Shapes("out"))
        ' POP is shared in proportion to length: 100 × 5/20 = 25 and 100 × 15/20 = 75. The uncut
        ' line keeps its full 100.
        Assert.Equal({25.0, 75.0, 100.0}, GeoprocessingTests.Column(Path("out"), "POP"))
        Assert.Equal({"a", "a", "a"}, GeoprocessingTests.Column(Path("out"), "NAME"))
        ' The two pieces of the first input hold 0 and the uncut second line holds 1, so each
        ' piece carries the zero-based index of the feature it came from.
        Assert.Equal({0, 0, 1}, GeoprocessingTests.Column(Path("out"), "FID_flanne"))
    End Sub

    <Fact>
    Public Sub SplitWithFeatureClassCutsAtPointsInReachAndInterpolatesAPartnerPair()
        Dim lines As IFeatureClass = Layer("lines", "LINESTRING (0 0, 10 0)")
        Dim pair As New Dictionary(Of String, String) From {{"FROMV", "171461" & "52233" & "TOV"}}
        ' The tolerance is 2. POINT (5 1) lies 1 unit from the line and cuts it at x = 5. POINT (8
        ' 3) lies 3 units away, so it is out of reach and makes no cut.
        Assert.NotNull(FeatureClassBuilder.SplitPolylinesWithFeatureClass(lines, Layer("pts", "POINT (5 1)", "POINT (8 3)"), Path("out"), 2, pair, New Dictionary(Of String, String) From {{"TOV", "105176"}}))
        Assert.Equal({"MULTILINESTRING ((0 0, 5 0))", "MULTILINESTRING ((5 0, 10 0))"}, Shapes("out"))
        Assert.Equal({0.0, 10.0}, GeoprocessingTests.Column(Path("out"), "FROMV"))
        ' FROMV and TOV are interpolated along the line, from 0 to 20 over length 10, so the cut
        ' at x = 5 takes the value 10. That gives 0–10 for the first piece and 10–20 for the
        ' second.
        Assert.Equal({10.0, 20.0}, GeoprocessingTests.Column(Path("out"), "TOV"))
        Assert.Equal({0, 0}, GeoprocessingTests.Column(Path("out"), "54859"))

        ' With tolerance 0, a polygon cuts the line where the line crosses its boundary, at x = 2
        ' and x = 4, giving three pieces.
        FeatureClassBuilder.SplitPolylinesWithFeatureClass(lines, Layer("poly", "POLYGON ((2 -1, 4 -1, 4 1, 2 1, 2 -1))"), Path("out2"), 0, New Dictionary(Of String, String), New Dictionary(Of String, String))
        Assert.Equal({"MULTILINESTRING ((0 0, 2 0))", "MULTILINESTRING ((2 0, 4 0))", "MULTILINESTRING ((4 0, 10 0))"}, Shapes("out2"))
    End Sub

    <Fact>
    Public Sub GatesRefuseBothToolsWithoutOutput()
        Layer("lines", "LINESTRING (0 0, 10 0)")
        ' Item3 holds the outputs of the run; zero outputs shows the tool refused to run, and
        ' LastError records which gate refused it.
        Assert.Equal(0, GeoprocessingTests.Run("ET_GeoWizards_SplitPolylines", Path("lines"), Path("out1"), "104976", "5").Item3.Count)
        Assert.Equal("LORBEVANSplitPolylines", ErrorReporter.LastError)
        ' This run passes the line layer both as the input and as the cutting layer, with a
        ' tolerance of 1.
        Assert.Equal(0, GeoprocessingTests.Run("3467", Path("lines"), Path("lines"), Path("out2"), "1").Item3.Count)
        Assert.Equal("148", ErrorReporter.LastError)
        ' Two pair rules on one partner field also come to the gates.
        Assert.Equal(0, GeoprocessingTests.Run("ET_GeoWizards_SplitPolylines", Path("lines"), Path("out1"), "104976", "5", "POP 171461 TOV;FROMV 171461 TOV").Item3.Count)
        Assert.Equal("LORBEVANSplitPolylines", ErrorReporter.LastError)
        Assert.Equal(0, GeoprocessingTests.Run("3467", Path("lines"), Path("lines"), Path("out2"), "1", "POP 171461 TOV;FROMV 171461 TOV").Item3.Count)
        Assert.Equal("148", ErrorReporter.LastError)
        ' Neither refused run may leave an output file behind.
        Assert.False(IO.File.Exists(Path("out1")) OrElse IO.File.Exists(Path("out2")))
    End Sub

    <Fact>
    Public Sub ValidateWantsADistanceForPointsAndKeepsTheTextFieldsPartner()
        Layer("lines", "LINESTRING (0 0, 10 0)")
        Layer("pts", "POINT (5 1)")
        ' "#" leaves the distance argument unset, which must be flagged because the cutting layer
        ' holds points.
        Dim r = GeoprocessingTests.Run("3467", Path("lines"), Path("pts"), Path("out"), "#", "NAME 171461 POP")
        ' Message 3 belongs to parameter 3, the distance, counting from 0: lines, points, output,
        ' distance, pair.
        Assert.Equal("163473173308", r.Item2.GetMessage(3).Description)
        ' Validation leaves the pair rule exactly as typed, even though it pairs the text field
        ' NAME with a numeric field.
        Assert.Equal("NAME 171461 POP", CType(r.Item1.Element(4), IGPParameter).Value.GetAsText())
    End Sub
End Class
