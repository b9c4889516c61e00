Imports App
Imports ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.IO.Esri

Public Class PointsToLinesTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test writes into its own fresh temporary
    ''' folder.
    ''' </summary>
    ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "pl" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>Points with Z, stored out of order: group A (PART 1) a square, group B (PART 2) a triangle; ELEV = 10 Z.</summary>
    Function Points() As String
        Dim path As String = IO.Path.Combine(Folder, "pts.shp")
        ' The columns are X, Y, Z, SEQ and PART, and the rows are out of SEQ order, so the
        ' builders must sort them; GRP follows PART, and ELEV is ten times Z.
        Dim rows As Double(,) = {{10, 10, 3, 3, 1}, {0, 0, 1, 1, 1}, {0, 10, 4, 4, 1}, {10, 0, 2, 2, 1}, {30, 0, 6, 1, 2}, {20, 0, 5, 2, 2}, {25, 8, 7, 3, 2}}
        Shapefile.WriteAllFeatures(Enumerable.Range(0, 7).Select(Function(i) CType(New NetTopologySuite.Features.Feature(
            New NetTopologySuite.Geometries.Point(rows(i, 0), rows(i, 1), rows(i, 2)),
            New NetTopologySuite.Features.AttributesTable From {{"SEQ", CInt(rows(i, 3))}, {"PART", CInt(rows(i, 4))}, {"GRP", If(rows(i, 4) = 1, "A", "B")}, {"ELEV", rows(i, 2) * 10}}), NetTopologySuite.Features.IFeature)), path)
        Return path
    End Function

    Function Open(ByVal path As String) As IFeatureClass
        ' The workspace is always Folder, and the path only supplies the layer name.
        Return New ShapefileWorkspace(Folder).OpenFeatureClass(IO.Path.GetFileNameWithoutExtension(path))
    End Function

    Shared Function Vertices(ByVal f As NetTopologySuite.Features.IFeature) As String
        ' Each vertex becomes "X,Y,Z,M", joined by spaces, so one string compares both order and
        ' measures.
        Return String.Join(" ", f.Geometry.Coordinates.Select(Function(c) c.X & "," & c.Y & "," & c.Z & "," & c.M))
    End Function

    <Fact>
    Public Sub PolylineBuilderJoinsEachGroupInOrderWithZFromThePointsAndMFromAField()
        Dim pOut As String = IO.Path.Combine(Folder, "lines.shp")
        Assert.NotNull(TableBuilder.PointToPolyline(Open(Points()), pOut, "SEQ", "", "8981", "71206", "ELEV", "GRP"))
        Dim lines = Shapefile.ReadAllFeatures(pOut)
        ' Group A sorted by SEQ 1 to 4 gives (0,0), (10,0), (10,10), (0,10), with Z from the point
        ' and M equal to ELEV, which is 10 × Z.
        Assert.Equal("0,0,1,10 10,0,2,20 10,10,3,30 0,10,4,40", Vertices(lines(0)))
        Assert.Equal("30,0,6,60 20,0,5,50 25,8,7,70", Vertices(lines(1)))
        Assert.Equal({"A", "B"}, lines.Select(Function(f) f.Attributes("GRP")).ToArray())
        ' Each line carries a SEQ of 1, which is the SEQ of its first vertex in both groups.
        Assert.Equal({1.0, 1.0}, lines.Select(Function(f) CDbl(f.Attributes("SEQ"))).ToArray())
    End Sub

    <Fact>
    Public Sub PolygonBuilderMakesOneRingPerPartAndRefusesAnExistingOutputOrAnUnknownField()
        Dim pPoints As IFeatureClass = Open(Points())
        Dim pOut As String = IO.Path.Combine(Folder, "polys.shp")
        ' With PART and no group field, all seven points form one polygon with a ring per part.
        Assert.NotNull(TableBuilder.PointToPolygon(pPoints, pOut, "SEQ", "PART", "8814", "ELEV", "", ""))
        Dim polys = Shapefile.ReadAllFeatures(pOut)
        Assert.Single(polys)
        ' 140 = the 10 × 10 square (100) plus the triangle (20,0), (30,0), (25,8): base 10 ×
        ' height 8 / 2 = 40.
        Assert.Equal(140.0, polys(0).Geometry.Area)
        ' PointCount counts all seven inputs, and the lowest Z is 10, which is ELEV of the Z-1
        ' point, so ELEV supplies Z here.
        Assert.Equal({7.0, 1.0, 10.0}, {CDbl(polys(0).Attributes("PointCount")), CDbl(polys(0).Attributes("SEQ")), polys(0).Geometry.Coordinates.Min(Function(c) c.Z)})
        ' pOut now exists, so the builder returns Nothing rather than overwriting it.
        Assert.Null(TableBuilder.PointToPolygon(pPoints, pOut, "SEQ", "", "8814", "", "", "GRP"))
        Assert.Null(TableBuilder.PointToPolygon(pPoints, IO.Path.Combine(Folder, "other.shp"), "SEQ", "", "8814", "NONE", "", "GRP"))
    End Sub

    <Fact>
    Public Sub LicenceGateRefusesBothToolsAfterTheirPreview()
        Dim pPoints As String = Points()
        For Each pTool As String In {"2138", "PointsToPolygons"}
            Dim pOut As String = IO.Path.Combine(Folder, pTool & ".shp")
            Assert.False(New QuavaTec.FunctionFactory().GetFunction(pTool).IsLicensed)
            ' Clearing first makes LastError reflect only this run.
            ErrorReporter.ClearErrors()
            Dim r = GeoprocessingTests.Run(pTool, pPoints, pOut, "SEQ", "ELEV", "#", "#", "GRP")
            ' After validation the output parameter (element 1) holds a preview class: Z but no M,
            ' with PointCount only for the polygon tool.
            Dim pPreview = CType(CType(r.Item1.Element(1), ESRI.ArcGIS.Geoprocessing.IGPParameter).Value, IDEFeatureClass)
            Assert.Equal({True, False}, {pPreview.HasZ, pPreview.HasM})
            Assert.Equal(pTool = "PointsToPolygons", pPreview.Fields.FindField("PointCount") >= 0)
            ' No execution messages and no file, because the run stops at the licence gate with
            ' error "148".
            Assert.Equal(0, r.Item3.Count)
            Assert.False(IO.File.Exists(pOut))
            Assert.Equal("148", ErrorReporter.LastError)
        Next
    End Sub

    <Fact>
    Public Sub PolylineToolStopsAtAnOutputThatAppearedAfterValidation()
        Dim pOut As String = IO.Path.Combine(Folder, "lines.shp")
        Dim pPoints As String = Points()
        ' The first run validates while pOut is still absent, and the builder then creates it
        ' before the same parameters are executed again.
        Dim r = GeoprocessingTests.Run("2138", pPoints, pOut, "SEQ")
        Assert.Equal(0, r.Item3.Count)
        Assert.NotNull(TableBuilder.PointToPolyline(Open(pPoints), pOut, "SEQ", "", "8981", "", "", ""))
        ErrorReporter.ClearErrors()
        Dim pMessages As New GPMessages
        Dim pTool As ESRI.ArcGIS.Geoprocessing.IGPFunction = New QuavaTec.FunctionFactory().GetFunction("2138")
        pTool.Execute(r.Item1, New ESRI.ArcGIS.Display.CancelTracker, New ESRI.ArcGIS.Geoprocessing.GPEnvironmentManager, pMessages)
        Assert.Equal(1, pMessages.Count)
        ' The stop is reported as a single message naming the path, while ErrorReporter stays
        ' empty.
        Assert.Equal(pOut & "138418", pMessages.GetMessage(0).Description)
        Assert.Equal("", ErrorReporter.LastError)
    End Sub

    <Fact>
    Public Sub ValidateRequiresTheOrderFieldAndAKnownOutputLocation()
        Dim pPoints As String = Points()
        Dim r = GeoprocessingTests.Run("2138", pPoints, IO.Path.Combine(Folder, "out.shp"), "#")
        ' "#" leaves the order field empty, and validation flags message 2 as an error.
        Assert.True(r.Item2.GetMessage(2).IsError)
        r = GeoprocessingTests.Run("PointsToPolygons", pPoints, IO.Path.Combine(Folder, "none", "out.shp"), "SEQ")
        ' A folder that does not exist fails the output parameter at message 1.
        Assert.Equal("Output Features139670", r.Item2.GetMessage(1).Description)
    End Sub
End Class
