Imports App
Imports NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri

Public Class RedefineFieldsTests
    ''' <summary>
    ''' Each test instance gets its own temporary folder, so the Output path never exists at the
    ''' start of a test.
    ''' </summary>
    ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "rf" & Guid.NewGuid().ToString("N"))).FullName
    ReadOnly Towns As String = IO.Path.Combine(Folder, "towns.shp")
    ReadOnly Output As String = IO.Path.Combine(Folder, "out.shp")

    Public Sub New()
        ' Two towns, with points at (0,0) and (1,1), carry a text, an integer and a decimal
        ' attribute.
        Dim rows = {({"Northbridge", 1200, 12.3456}), ({"Eastfield", 85000, 0.05})}
        Shapefile.WriteAllFeatures(rows.Select(Function(r, i) CType(New Feature(New NetTopologySuite.Geometries.Point(i, i), New AttributesTable From {{"NAME", r(0)}, {"POP", r(1)}, {"AREA", r(2)}}), NetTopologySuite.Features.IFeature)), Towns)
    End Sub

    <Fact>
    Public Sub CopyRenamesCutsAndRoundsBehindTheGate()
        Dim map As New Dictionary(Of String, String) From {{"NAME", "TOWN 8 0"}, {"POP", "POP 4 0"}, {"AREA", "AREA 12 1"}}
        ' Each value gives the new name, width and decimals; its spaces are swapped for the
        ' separator string StringTable returns.
        For Each k As String In map.Keys.ToList() : map(k) = map(k).Replace(" ", StringTable.GetString(52233)) : Next
        Dim input = New ESRI.ArcGIS.Geodatabase.ShapefileWorkspace(Folder).OpenFeatureClass("towns")
        Assert.Equal(2, FieldHelper.CopyWithRedefinedFields(input, Output, map).FeatureCount(Nothing))
        ' A width of 8 cuts both names to 8 characters.
        Assert.Equal({"Northbri", "Eastfiel"}, GeoprocessingTests.Column(Output, "TOWN"))
        ' A width of 4 holds 1200, but 85000 needs five digits and reads back as Nothing.
        Assert.Equal({1200, Nothing}, GeoprocessingTests.Column(Output, "POP"))
        Using reader = Shapefile.OpenRead(Output)
            Dim pop = reader.Fields.Single(Function(f) f.Name = "POP")
            Assert.Equal({4, 0}, {pop.Length, pop.NumericScale})
        End Using
        ' One decimal turns 12.3456 into 12.3 and 0.05 into 0.1.
        Assert.Equal({12.3, 0.1}, GeoprocessingTests.Column(Output, "AREA"))
        ' The added column holds each row's zero-based position.
        Assert.Equal({0, 1}, GeoprocessingTests.Column(Output, "54859"))
        ' Output now exists, so a second copy returns Nothing.
        Assert.Null(FieldHelper.CopyWithRedefinedFields(input, Output, map))
    End Sub

    <Fact>
    Public Sub GateRefusesARowKeepingItsName()
        Assert.False(New QuavaTec.FunctionFactory().GetFunction("7098").IsLicensed())
        Dim r = GeoprocessingTests.Run("7098", Towns, Output, "POP pop 4 ''")
        Assert.Equal(0, r.Item3.Count)
        Assert.Equal("148", ErrorReporter.LastError)
        Assert.False(IO.File.Exists(Output))
    End Sub

    <Fact>
    Public Sub NewNamesMustNotClashOrBeReserved()
        ' Renaming POP to the existing NAME fails at execution, while the name "54859" fails
        ' during validation at message 2.
        Assert.Equal("NAME153599", GeoprocessingTests.Run("7098", Towns, Output, "POP NAME 4 ''").Item3.GetMessage(0).Description)
        Assert.Equal("15338254859", GeoprocessingTests.Run("7098", Towns, Output, "POP 54859 4 ''").Item2.GetMessage(2).Description)
    End Sub
End Class
