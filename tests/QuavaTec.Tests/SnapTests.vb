Imports App
Imports ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.IO.Esri

Public Class SnapTests
    ''' <summary>
    ''' Each test instance gets fresh data: two vertical snap-to lines at x = 10.5 and x = -0.4.
    ''' </summary>
    ReadOnly Data As New GeoprocessingTests
    ReadOnly SnapLines As String = Data.Shapes("snap", "LINESTRING (10.5 -5, 10.5 0.8, 10.5 5)", "LINESTRING (-0.4 -3, -0.4 0.3, -0.4 3)")

    ''' <summary>Runs the builder (tolerance 1) into a new shapefile beside the lines; its path.</summary>
    Shared Function Snap(ByVal lines As String, ByVal snapTo As String, ByVal type As String, ByVal unjoined As Boolean, ByVal connected As Boolean, ByVal oneSide As Boolean, ByVal trace As Boolean) As String
        ' A random name lets one test call Snap several times, because the builder refuses an
        ' existing output, as the Nothing check below shows.
        Dim out As String = IO.Path.Combine(IO.Path.GetDirectoryName(lines), Guid.NewGuid().ToString("N").Substring(0, 8) & ".shp")
        Assert.NotNull(SnapProcessor.SnapPolylines(ShapefileClass.Open(lines), ShapefileClass.Open(snapTo), out, 1, unjoined, connected, oneSide, type, trace))
        Return out
    End Function

    ''' <summary>The shapes as well-known text rounded to 2 decimals.</summary>
    Shared Function Wkt(ByVal path As String) As String()
        ' Reducing to a 0.01 grid keeps floating-point noise out of the string comparisons.
        Return Shapefile.ReadAllFeatures(path).Select(Function(f) NetTopologySuite.Precision.GeometryPrecisionReducer.Reduce(f.Geometry, New NetTopologySuite.Geometries.PrecisionModel(100)).AsText()).ToArray()
    End Function

    <Fact>
    Public Sub EndsWithinTheToleranceMoveToTheNearestPointOfLinesAndPoints()
        Dim lines As String = Data.Shapes("lines", "LINESTRING (0 0, 10 0)", "LINESTRING (8 -3, 10 0, 8 3)", "LINESTRING (20 0, 30 0)")
        Dim out As String = Snap(lines, SnapLines, "110667", False, False, False, False)
        ' With tolerance 1, (0,0) is 0.4 from x = -0.4 and (10,0) is 0.5 from x = 10.5, so both
        ' ends move; the arrow's ends (8,±3) are 2.5 away, and its middle vertex is not an end.
        Assert.Equal({"LINESTRING (-0.4 0, 10.5 0)", "LINESTRING (8 -3, 10 0, 8 3)", "LINESTRING (20 0, 30 0)"}, Wkt(out))
        Assert.Equal({1L, 2L, 3L}, GeoprocessingTests.Column(out, "ID").Select(Function(v) CLng(v)))
        Assert.Equal({0L, 1L, 2L}, GeoprocessingTests.Column(out, "54859").Select(Function(v) CLng(v)))
        Assert.Null(SnapProcessor.SnapPolylines(ShapefileClass.Open(lines), ShapefileClass.Open(SnapLines), out, 1, False, False, False, "110667", False))
        Dim points As String = Data.Shapes("points", "POINT (-0.2 -0.1)", "POINT (30.9 0)")
        Dim r As String() = Wkt(Snap(lines, points, "110667", False, False, False, False))
        ' (0,0) reaches (-0.2,-0.1) at about 0.22, and (30,0) reaches (30.9,0) at 0.9; the end
        ' (10,0) has no point within 1.
        Assert.Equal({"LINESTRING (-0.2 -0.1, 10 0)", "LINESTRING (20 0, 30.9 0)"}, {r(0), r(2)})
    End Sub

    <Fact>
    Public Sub VertexTypeAndOneSide()
        Dim lines As String = Data.Shapes("lines", "LINESTRING (0 0, 10 0)")
        ' Vertex snapping picks the nearest vertex: (0,0) to (-0.4,0.3) is 0.5, and (10,0) to
        ' (10.5,0.8) is about 0.94, both within 1.
        Assert.Equal({"LINESTRING (-0.4 0.3, 10.5 0.8)"}, Wkt(Snap(lines, SnapLines, "71596", False, False, False, False)))
        ' With oneSide set, only the start moves in this case.
        Assert.Equal({"LINESTRING (-0.4 0.3, 10 0)"}, Wkt(Snap(lines, SnapLines, "71596", False, False, True, False)))
    End Sub

    <Fact>
    Public Sub UnjoinedOnlyKeepsEndsSharedWithOtherLines()
        Dim lines As String = Data.Shapes("lines", "LINESTRING (0 0, 10 0)", "LINESTRING (10 0, 10 -4)")
        ' The shared end (10,0) stays, while the free ends (0,0) and (10,-4) move 0.4 and 0.5.
        Assert.Equal({"LINESTRING (-0.4 0, 10 0)", "LINESTRING (10 0, 10.5 -4)"}, Wkt(Snap(lines, SnapLines, "110667", True, False, False, False)))
    End Sub

    <Fact>
    Public Sub ConnectedVerticesMoveWithTheEnd()
        Dim lines As String = Data.Shapes("lines", "LINESTRING (0 0, 10 0)", "LINESTRING (8 -3, 10 0, 8 3)")
        ' The middle vertex (10,0) coincides with the first line's end, which snaps to (10.5,0),
        ' so the vertex follows it.
        Assert.Equal("LINESTRING (8 -3, 10.5 0, 8 3)", Wkt(Snap(lines, SnapLines, "110667", False, True, False, False))(1))
    End Sub

    <Fact>
    Public Sub TracingInsertsTheSnapLocationIntoTheSnapToLine()
        Dim lines As String = Data.Shapes("lines", "LINESTRING (0 5, 10 0)")
        ' The start (0,5) is about 2.04 from the nearest snap-to point (-0.4,3) and stays, while
        ' the end snaps to (10.5,0), which is inserted into the first snap-to line.
        Snap(lines, SnapLines, "110667", False, False, False, True)
        Assert.Equal("LINESTRING (10.5 -5, 10.5 0, 10.5 0.8, 10.5 5)", Wkt(SnapLines)(0))
    End Sub

    <Fact>
    Public Sub ToolRefusesWithoutLicenceAndRejectsANegativeTolerance()
        Dim lines As String = Data.Shapes("lines", "LINESTRING (0 0, 10 0)")
        Dim out As String = IO.Path.Combine(IO.Path.GetDirectoryName(lines), "out.shp")
        ' A tolerance of -1 is rejected during validation at message 3.
        Assert.Equal("164821138258", GeoprocessingTests.Run("3924", lines, SnapLines, out, "-1", "110667").Item2.GetMessage(3).Description)
        Dim r = GeoprocessingTests.Run("3924", lines, SnapLines, out, "0", "110667")
        ' A tolerance of 0 passes validation, and the output preview (parameter 2) includes the
        ' added column.
        Assert.True(GeoprocessingTests.Preview(r.Item1, 2).FindField("54859") >= 0)
        Assert.False(New QuavaTec.FunctionFactory().GetFunction("3924").IsLicensed())
        ' Execution then stops at the licence gate: error "148", no messages and no output file.
        Assert.Equal("148", ErrorReporter.LastError)
        Assert.Equal(0, r.Item3.Count)
        Assert.False(IO.File.Exists(out))
    End Sub
End Class
