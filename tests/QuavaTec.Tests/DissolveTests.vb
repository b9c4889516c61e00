Imports App
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri

Public Class DissolveTests
    ''' <summary>
    ''' Each test instance creates its own new temp folder, and xUnit builds a fresh instance for
    ''' every test, so polys.shp and out.shp never clash between tests.
    ''' </summary>
    ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "ds" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>polys.shp of the rows: well-known text, then the values of the fields.</summary>
    Function Layer(ByVal fields As String(), ParamArray rows As Object()()) As String
        ' The file is always polys.shp in that folder. The field names pair by position with r(1)
        ' onward, while r(0) holds the well-known text.
        Dim path As String = IO.Path.Combine(Folder, "polys.shp")
        Shapefile.WriteAllFeatures(rows.Select(Function(r) CType(New Feature(New NetTopologySuite.IO.WKTReader().Read(CStr(r(0))), New AttributesTable(fields.Select(Function(f, i) New KeyValuePair(Of String, Object)(f, r(i + 1))))), NetTopologySuite.Features.IFeature)), path)
        Return path
    End Function

    <Fact>
    Public Sub DissolveMergesEachGroupWithItsStatisticsBehindTheGate()
        ' Group A is two unit squares sharing the edge x = 1. Group B is two separate unit
        ' squares, at x 5 to 6 and x 8 to 9.
        Dim polys As String = Layer({"GRP", "S", "M", "C", "X", "T", "U"},
            {"POLYGON ((0 0, 1 0, 1 1, 0 1, 0 0))", "A", 1.0, 1.0, 1.0, 1.0, "b", "b"}, {"POLYGON ((1 0, 2 0, 2 1, 1 1, 1 0))", "A", 3.0, 3.0, 3.0, 3.0, "a", "a"},
            {"POLYGON ((5 0, 6 0, 6 1, 5 1, 5 0))", "B", 4.0, 4.0, 4.0, 4.0, "q", "q"}, {"POLYGON ((8 0, 9 0, 9 1, 8 1, 8 0))", "B", 6.0, 6.0, 6.0, 6.0, "p", "p"})
        Dim out As String = IO.Path.Combine(Folder, "out.shp")
        ' The statistics text gives U no statistic.
        Dim r = GeoprocessingTests.Run("LORBEVANDissolvePolygons", polys, out, "GRP", "S SUM;M MEAN;C COUNT;X MAX;T MIN;U")
        ' After the run, the text reads back changed: S's SUM has become MAX and U has gained SUM.
        Assert.Equal("S MAX;M MEAN;C COUNT;X MAX;T MIN;U SUM", CType(r.Item1.Element(3), IGPParameter).Value.GetAsText())
        Assert.False(New QuavaTec.FunctionFactory().GetFunction("LORBEVANDissolvePolygons").IsLicensed())
        ' The tool is not licensed, so the run produces nothing, writes no file and leaves
        ' GPLicenseError as the last error.
        Assert.Equal(0, r.Item3.Count)
        Assert.False(IO.File.Exists(out))
        Assert.Equal(My.Resources.GPLicenseError, ErrorReporter.LastError)

        Dim stats As New Dictionary(Of String, String) From {{"GRP", "SUM"}, {"S", "SUM"}, {"M", "MEAN"}, {"C", "COUNT"}, {"X", "MAX"}, {"T", "MIN"}, {"U", "SUM"}}
        ' Called directly, DissolvePolygons runs without the licence gate; GRP is given SUM in the
        ' rules but comes out as the group's value.
        Dim fc As IFeatureClass = DissolveRunner.DissolvePolygons(ShapefileClass.Open(polys), out, New List(Of String) From {"GRP"}, stats)
        Dim preview As IFields = GeoprocessingTests.Preview(r.Item1, 1)
        ' The output's field names, in order, equal those the tool previews for parameter 1.
        Assert.Equal(Enumerable.Range(0, preview.FieldCount).Select(Function(i) preview.Field(i).Name), Enumerable.Range(0, fc.Fields.FieldCount).Select(Function(i) fc.Fields.Field(i).Name))
        Dim result = Shapefile.ReadAllFeatures(out)
        ' A merges into one part of area 2, while B keeps two separate parts, also of area 2.
        Assert.Equal({"1 2", "2 2"}, result.Select(Function(f) f.Geometry.NumGeometries & " " & f.Geometry.Area))
        ' For A: S is 1 + 3 = 4, M's mean is 2, C's count is 2, X's max is 3, T's min of b and a
        ' is a, U is b, and a last field holds 1. For B the same fields give 10, 5, 2, 6, p, q and
        ' 2.
        Assert.Equal({"A 4 2 2 3 a b 1", "B 10 5 2 6 p q 2"}, result.Select(Function(f) String.Join(" ", f.Attributes.GetValues())))
        ' Into the output just written, the direct call now gives Nothing.
        Assert.Null(DissolveRunner.DissolvePolygons(fc, out, New List(Of String) From {"GRP"}, stats))

        ' The output now exists and overwrite is off: the run stops at that one error.
        ErrorReporter.ClearErrors()
        Dim again As New GPMessages
        ' A fresh tool runs with the first run's parameters and a default environment, which
        ' leaves overwrite off.
        Dim tool As IGPFunction = New QuavaTec.FunctionFactory().GetFunction("LORBEVANDissolvePolygons")
        tool.Execute(r.Item1, New ESRI.ArcGIS.Display.CancelTracker, New GPEnvironmentManager, again)
        Assert.Equal(1, again.Count)
        Assert.Equal(out & My.Resources.GPFileExistsError, again.GetMessage(0).Description)
        ' The refusal comes back only as a message; no error is recorded.
        Assert.Equal("", ErrorReporter.LastError)
    End Sub

    <Fact>
    Public Sub DissolveRefusesAnOutputInAMissingFolder()
        Dim missing As String = IO.Path.Combine(Folder, "none")
        ' The # leaves the statistics empty, so the missing output folder is the only fault.
        Dim r = GeoprocessingTests.Run("LORBEVANDissolvePolygons", Layer({"GRP"}, {"POLYGON ((0 0, 1 0, 1 1, 0 0))", "A"}), IO.Path.Combine(missing, "out.shp"), "GRP", "#")
        Assert.Equal("Output Feature Class: the folder " & missing & " does not exist.", r.Item2.GetMessage(1).Description)
    End Sub

    <Fact>
    Public Sub PolygonCharacteristicsMeasuresEachPolygonBehindTheGate()
        ' The input is a 4 by 4 square, then two unit squares as one multipolygon.
        Dim polys As String = Layer({"ID"}, {"POLYGON ((0 0, 4 0, 4 4, 0 4, 0 0))", 1}, {"MULTIPOLYGON (((0 0, 1 0, 1 1, 0 1, 0 0)), ((5 0, 6 0, 6 1, 5 1, 5 0)))", 2})
        Dim r = GeoprocessingTests.Run("5188", polys, "3")
        ' The preview of parameter 2 includes field 98113, but the gated run writes nothing, and
        ' the input gains no field 69603.
        Assert.True(GeoprocessingTests.Preview(r.Item1, 2).FindField("98113") >= 0)
        Assert.Equal(0, r.Item3.Count)
        Assert.Equal(-1, ShapefileClass.Open(polys).FindField("69603"))

        ' Called directly, the method adds its fields to the input layer itself.
        Assert.True(DissolveRunner.AddPolygonCharacteristics(ShapefileClass.Open(polys), 3))
        ' 16 and 8 match the perimeters: 4 × 4 for the square, and 4 + 4 for the two small
        ' squares.
        Assert.Equal({16.0, 8.0}, GeoprocessingTests.Column(polys, "69603"))
        ' Each value matches perimeter / (2√(π·area)) to three decimals: 16 / (2√(16π)) ≈ 1.128
        ' and 8 / (2√(2π)) ≈ 1.596.
        Assert.Equal({1.128, 1.596}, GeoprocessingTests.Column(polys, "74762"))
        ' 4 and 8 match the count of corners, closing points not counted.
        Assert.Equal({4.0, 8.0}, GeoprocessingTests.Column(polys, "98096"))
        ' 1 and 2 match the number of parts.
        Assert.Equal({1.0, 2.0}, GeoprocessingTests.Column(polys, "98113"))
    End Sub
End Class
