Imports App
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri

''' <summary>
''' Runs the geoprocessing tools from QuavaTec.FunctionFactory the way the host does, on shapefiles
''' written with NetTopologySuite.
''' </summary>
Public Class GeoprocessingTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test writes into its own folder.
    ''' </summary>
    ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "gp" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>A shapefile of the shapes (well-known text), each with an ID.</summary>
    Function Shapes(ByVal name As String, ParamArray wkt As String()) As String
        Dim reader As New NetTopologySuite.IO.WKTReader
        Dim path As String = IO.Path.Combine(Folder, name & ".shp")
        ' IDs are 1-based in WKT order.
        Shapefile.WriteAllFeatures(wkt.Select(Function(w, i) CType(New Feature(reader.Read(w), New AttributesTable From {{"ID", i + 1}}), NetTopologySuite.Features.IFeature)), path)
        Return path
    End Function

    ''' <summary>
    ''' Every feature's value of the field, in file order; it is shared so other test classes can
    ''' read outputs too.
    ''' </summary>
    Shared Function Column(ByVal path As String, ByVal field As String) As Object()
        Return Shapefile.ReadAllFeatures(path).Select(Function(f) f.Attributes(field)).ToArray()
    End Function

    ''' <summary>Runs the factory's tool as the host does; the params, then Validate's and Execute's messages.</summary>
    Shared Function Run(ByVal tool As String, ParamArray values As String()) As Tuple(Of IArray, IGPMessages, IGPMessages)
        ' GetFunction returns Nothing for an unknown name, so a wrong tool name fails at
        ' ParameterInfo.
        Dim fn As IGPFunction = New QuavaTec.FunctionFactory().GetFunction(tool)
        Dim params As IArray = fn.ParameterInfo
        For i As Integer = 0 To values.Length - 1
            ' Values map to parameters by position; "#" leaves a parameter at its default, and
            ' parameters past the values are left untouched.
            If values(i) <> "#" Then CType(params.Element(i), IGPParameter).Value.SetAsText(values(i))
        Next
        Dim env As New GPEnvironmentManager
        Dim checks As IGPMessages = fn.Validate(params, True, env)
        Dim messages As New GPMessages
        ' Execute runs only when validation raised no error, so a refused run has empty Item3 and
        ' its reason in Item2.
        If checks.MaxSeverity <> esriGPMessageType.esriGPMessageTypeError Then fn.Execute(params, New ESRI.ArcGIS.Display.CancelTracker, env, messages)
        Return Tuple.Create(params, checks, CType(messages, IGPMessages))
    End Function

    Shared Function Preview(ByVal params As IArray, ByVal index As Integer) As IFields
        ' Decodes the derived-table value of a parameter to preview the fields an output will
        ' have.
        Return New GPUtilities().DecodeDETable(CType(params.Element(index), IGPParameter).Value).Fields
    End Function

    <Fact>
    Public Sub CalculateWritesTheAreaOfEachPolygonAndRefusesItForLines()
        Dim polys As String = Shapes("polys", "POLYGON ((0 0, 4 0, 4 3, 0 3, 0 0))", "POLYGON ((10 10, 12 10, 12 12, 10 12, 10 10))")
        Dim r = Run("2109", polys, "68985")
        Assert.Equal(0, r.Item3.Count)
        Assert.True(Preview(r.Item1, 2).FindField("69743") >= 0)
        ' Areas of the 4 × 3 and 2 × 2 squares, in feature order.
        Assert.Equal({12.0, 4.0}, Column(polys, "69743"))

        Dim lines As String = Shapes("lines", "LINESTRING (0 0, 3 4)")
        ' Lines are refused during validation, with the reason in message 1.
        Assert.Equal("148846148865", Run("2109", lines, "68985").Item2.GetMessage(1).Description)
        Assert.False(FeatureValidator.AddGeometryFields(New ShapefileWorkspace(Folder).OpenFeatureClass("lines"), "68985"))
    End Sub

    <Fact>
    Public Sub PolygonCoordinatesWritesEachCentroidInKilometres()
        Dim polys As String = Shapes("polys", "POLYGON ((0 0, 4000 0, 4000 3000, 0 3000, 0 0))", "POLYGON ((10000 10000, 12000 10000, 12000 12000, 10000 12000, 10000 10000))")
        ' Centroids (2000, 1500) and (11000, 11000) in metres become 2.0, 1.5 and 11.0 kilometres.
        Dim r = Run("Polygon Coordinates", polys, "Km", "D°", "1")
        Assert.Equal(0, r.Item3.Count)
        Assert.Equal({2.0, 11.0}, Column(polys, "Km_x"))
        Assert.Equal({1.5, 11.0}, Column(polys, "Km_y"))
    End Sub

    <Fact>
    Public Sub PolylineCoordinatesWithoutUnitWritesTheXYFieldsItPreviews()
        Dim lines As String = Shapes("lines", "LINESTRING (0 0, 3 4, 3 10)", "LINESTRING (10 10, 10 0)")
        ' "#" leaves the unit at its default; P1 holds each line's last vertex, (3,10) and (10,0).
        Dim r = Run("LORBEVANPolylineCoordinates", lines, "1", "#", "2")
        Assert.Equal(0, r.Item3.Count)
        ' Parameter 5's preview ends with the two fields the run then writes.
        Dim derived As IFields = Preview(r.Item1, 5)
        Assert.Equal({"P1_X", "P1_Y"}, {derived.Field(derived.FieldCount - 2).Name, derived.Field(derived.FieldCount - 1).Name})
        Assert.Equal({3.0, 10.0}, Column(lines, "P1_X"))
        Assert.Equal({10.0, 0.0}, Column(lines, "P1_Y"))
    End Sub

    <Fact>
    Public Sub FactoryPublishesAndCreatesItsTools()
        Dim factory As New QuavaTec.FunctionFactory
        Dim names As IEnumGPName = factory.GetFunctionNames()
        Dim published As New List(Of String)
        Dim name As IGPName = names.Next()
        Do While name IsNot Nothing
            published.Add(name.Name)
            ' Each published name must create a function that reports the same name.
            Assert.Equal(name.Name, factory.GetFunction(name.Name).Name)
            name = names.Next()
        Loop
        ' Both lists are sorted, so only the set of 16 names matters, not the publishing order.
        Assert.Equal({"2109", "2138", "PointsToPolygons", "Polygon Coordinates", "LORBEVANPolylineCoordinates", "ET_BuildThiessenPolygons", "4064", "VectorGridExtents", "5188", "LORBEVANDissolvePolygons", "3467", "ET_GeoWizards_SplitPolylines", "3924", "7098", "4975", "2391"}.OrderBy(Function(n) n), published.OrderBy(Function(n) n))
        Assert.Null(factory.GetFunction("missing"))
    End Sub

    <Fact>
    Public Sub LicenceGatesRefuse()
        Assert.False(LicenseChecker.IsLicensed())
        Assert.False(LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()))
    End Sub

    <Fact>
    Public Sub OutputLocationIsClassifiedByItsFolder()
        Dim gdb As String = IO.Path.Combine(Folder, "a.gdb", "out")
        Assert.Equal("", FieldHelper.ValidateOutputFilePaths(""))
        ' A plain folder, a .gdb folder and a .mdb folder each give their own string number, and
        ' an empty path gives "".
        Assert.Equal("53541", FieldHelper.ValidateOutputFilePaths(IO.Path.Combine(Folder, "out.shp")))
        Assert.Equal("53651", FieldHelper.ValidateOutputFilePaths(gdb))
        Assert.Equal("53743", FieldHelper.ValidateOutputFilePaths(IO.Path.Combine(Folder, "b.mdb", "out")))
        ' A folder that does not exist is returned itself.
        Assert.Equal(IO.Path.Combine(Folder, "none"), FieldHelper.ValidateOutputFilePaths(IO.Path.Combine(Folder, "none", "out.shp")))
        Dim valid As Boolean = True
        ' The path counts as a file geodatabase class by its folder name alone, while valid is set
        ' False through the ByRef argument.
        Assert.True(FieldHelper.IsFileGeodatabaseFeatureClass(gdb, valid))
        Assert.False(valid)
    End Sub
End Class
