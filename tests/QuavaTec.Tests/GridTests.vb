Imports App
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports NetTopologySuite.IO.Esri

''' <summary>
''' Builds point and vector grids over a 25 × 12 extent and checks their cells, attributes and
''' licence gate.
''' </summary>
Public Class GridTests
    ''' <summary>
    ''' Used only for its Shapes helper, which writes into that instance's own folder.
    ''' </summary>
    ReadOnly Gp As New GeoprocessingTests
    ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "grid" & Guid.NewGuid().ToString("N"))).FullName
    ReadOnly Extent As IEnvelope = New Envelope

    Sub New()
        ' The extent runs from x 0 to 25 and from y 0 to 12.
        Extent.PutCoords(0, 0, 25, 12)
    End Sub

    Function Out(ByVal name As String) As String
        Return IO.Path.Combine(Folder, name & ".shp")
    End Function

    Function Points(ByVal name As String) As String
        ' The first coordinate of each feature as "x y", joined by "|" in file order.
        Return String.Join("|", Shapefile.ReadAllFeatures(Out(name)).Select(Function(f) f.Geometry.Coordinate.X & " " & f.Geometry.Coordinate.Y))
    End Function

    <Fact>
    Public Sub PointGridPutsAPointInEachCellOrShiftsEverySecondRowOrColumn()
        Dim wgs As ISpatialReference = New SpatialReferenceEnvironment().CreateGeographicCoordinateSystem(4326)
        Assert.NotNull(GridExtentBuilder.CreatePointGrid(Out("cells"), Extent, wgs, "64397", 10, 5))
        ' A 10 × 5 cell puts centres at x 5, 15, 25 and y 2.5, 7.5, 12.5, so three columns and
        ' three rows cover 25 × 12 with nine points.
        Assert.Equal("5 2.5|15 2.5|25 2.5|5 7.5|15 7.5|25 7.5|5 12.5|15 12.5|25 12.5", Points("cells"))
        Assert.Equal("1,2,3,4,5,6,7,8,9", String.Join(",", GeoprocessingTests.Column(Out("cells"), "54859")))
        ' Each point carries its cell's area: 10 × 5 = 50.
        Assert.All(GeoprocessingTests.Column(Out("cells"), "107318"), Sub(a) Assert.Equal(50.0, a))
        Assert.Contains("GCS_WGS_1984", IO.File.ReadAllText(IO.Path.ChangeExtension(Out("cells"), ".prj")))
        GridExtentBuilder.CreatePointGrid(Out("rows"), Extent, wgs, "74549", 10, 5)
        ' Every second row is moved right by half a cell width, 5.
        Assert.Equal("5 2.5|15 2.5|25 2.5|10 7.5|20 7.5|30 7.5|5 12.5|15 12.5|25 12.5", Points("rows"))
        GridExtentBuilder.CreatePointGrid(Out("columns"), Extent, wgs, "64626", 10, 5)
        ' Every second column is moved up by half a cell height, 2.5; that column's top point, at
        ' y 15, is not written, leaving eight.
        Assert.Equal("5 2.5|15 5|25 2.5|5 7.5|15 10|25 7.5|5 12.5|25 12.5", Points("columns"))
    End Sub

    <Fact>
    Public Sub VectorGridCoversTheBufferedExtentWithCellsSnappedToTheOrigin()
        ' The extent buffered by 5 (x −5 to 30, y −5 to 17) is snapped to multiples of 10, which
        ' gives four columns and three rows of 10 × 10 cells.
        Assert.NotNull(GridExtentBuilder.CreateVectorGrid(Out("cells"), Extent, New UnknownCoordinateSystem, "POLYGON", 10, 5))
        Dim cells = Shapefile.ReadAllFeatures(Out("cells"))
        Assert.Equal(New NetTopologySuite.Geometries.Envelope(-10, 0, -10, 0), cells.First().Geometry.EnvelopeInternal)
        Assert.Equal(New NetTopologySuite.Geometries.Envelope(20, 30, 10, 20), cells.Last().Geometry.EnvelopeInternal)
        ' Value runs 1 to 3 and Label 1 to 4 across the twelve cells, in the order they were
        ' written.
        Assert.Equal("1 1,1 2,1 3,1 4,2 1,2 2,2 3,2 4,3 1,3 2,3 3,3 4", String.Join(",", cells.Select(Function(c) c.Attributes("Value") & " " & c.Attributes("Label"))))
        Assert.All(cells, Sub(c) Assert.Equal({100.0, 100.0}, {c.Geometry.Area, CDbl(c.Attributes("area"))}))
        GridExtentBuilder.CreateVectorGrid(Out("centres"), Extent, New UnknownCoordinateSystem, "POINT", 10, 0)
        ' With no buffer, x 0 to 30 and y 0 to 20 give three by two cell centres.
        Assert.Equal("5 5|15 5|25 5|5 15|15 15|25 15", Points("centres"))
    End Sub

    <Fact>
    Public Sub GridToolsStopAtTheLicenceGate()
        For Each tool As String In {"4064", "VectorGridExtents"}
            Assert.False(New QuavaTec.FunctionFactory().GetFunction(tool).IsLicensed())
            ' Both tools are refused before anything is built: no file, no GP messages, only
            ' ErrorReporter.LastError.
            Dim r = GeoprocessingTests.Run(tool, Out(tool), "#", If(tool = "4064", "64397", "POLYGON"), "#", "0 0 25 12", "10", "#")
            Assert.Equal(If(tool = "4064", "148", "Unexpected error 148"), ErrorReporter.LastError)
            Assert.Equal(0, r.Item3.Count)
            Assert.False(IO.File.Exists(Out(tool)))
        Next
    End Sub

    <Fact>
    Public Sub GridToolsRefuseANegativeSpacingAndTheBuildersAZeroOne()
        Dim r = GeoprocessingTests.Run("4064", Out("a"), "#", "64397", Gp.Shapes("area", "POLYGON ((2 3, 12 3, 12 9, 2 9, 2 3))"), "#", "-1", "#")
        ' With no extent given, the extent parameter takes the area polygon's envelope.
        Assert.Equal("2 3 12 9", CType(r.Item1.Element(4), IGPParameter).Value.GetAsText())
        Assert.Equal("174248138258", r.Item2.GetMessage(5).Description)
        Dim v = GeoprocessingTests.Run("VectorGridExtents", Out("b"), "#", "POINT", "#", "0 0 1 1", "-1", "#")
        Assert.Equal("Snap Raster To This Original Point is not a valid double", v.Item2.GetMessage(5).Description)
        Dim preview = GeoprocessingTests.Preview(v.Item1, 0)
        ' The preview still lists the three output fields even though validation failed.
        Assert.Equal({"Value", "Label", "area"}, Enumerable.Range(0, preview.FieldCount).Select(Function(i) preview.Field(i).Name))
        ' The builders return Nothing for a zero or 0.0001 spacing and for a negative buffer.
        Assert.Null(GridExtentBuilder.CreatePointGrid(Out("c"), Extent, Nothing, "64397", 0, 0))
        Assert.Null(GridExtentBuilder.CreateVectorGrid(Out("d"), Extent, Nothing, "POLYGON", 0, 0))
        Assert.Null(GridExtentBuilder.CreateVectorGrid(Out("e"), Extent, Nothing, "POLYGON", 10, -7))
        Assert.Null(GridExtentBuilder.CreateVectorGrid(Out("f"), Extent, Nothing, "POLYGON", 0.0001, 0))
        ' clsGridParams throws OverflowException for a zero spacing and for an empty envelope.
        Assert.Throws(Of OverflowException)(Function() New QuavaTec.clsGridParams(Extent, 0))
        Assert.Throws(Of OverflowException)(Function() New QuavaTec.clsGridParams(New Envelope, 10))
    End Sub
End Class
