Imports App
Imports ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.IO.Esri

Partial Public Class GeoprocessingTests
    ''' <summary>
    ''' The name under which Run and the function factory look up the Thiessen tool.
    ''' </summary>
    Const Thiessen As String = "ET_BuildThiessenPolygons"

    ''' <summary>Six points, IDs 1 to 6; the third and sixth at the same place.</summary>
    Function ThiessenPoints() As IFeatureClass
        Shapes("pts", "POINT (0 0)", "POINT (10 0)", "POINT (10 10)", "POINT (0 10)", "POINT (5 5)", "POINT (10 10)")
        Return New ShapefileWorkspace(Folder).OpenFeatureClass("pts")
    End Function

    Sub EachPolygonHoldsItsPoint(ByVal out As String, ByVal idOf As Func(Of NetTopologySuite.Features.IFeature, Integer))
        Dim points = Shapefile.ReadAllFeatures(IO.Path.Combine(Folder, "pts.shp"))
        For Each cell In Shapefile.ReadAllFeatures(out)
            ' The ID is 1-based, while the list of points is 0-based. Covers counts the boundary
            ' too, so a point lying on the edge of its cell still passes.
            Assert.True(cell.Geometry.Covers(points(idOf(cell) - 1).Geometry))
        Next
    End Sub

    <Fact>
    Public Sub ThiessenBuilderGivesEachPointAPolygonHoldingItWithItsAttributes()
        Dim out As String = IO.Path.Combine(Folder, "th.shp"), detail As String = ""
        Dim points As IFeatureClass = ThiessenPoints()
        Assert.NotNull(AppPaths.CreateThiessen(points, Nothing, out, 0, True, detail))
        ' Every point gets a cell, including the duplicate. Point 6 is listed right after point 3,
        ' the point it coincides with, and before 4 and 5.
        Assert.Equal({1, 2, 3, 6, 4, 5}, Column(out, "ID").Select(Function(v) CInt(v)))
        EachPolygonHoldsItsPoint(out, Function(c) CInt(c.Attributes("ID")))

        ' Writing again onto the output that now exists returns Nothing and puts a message into
        ' detail.
        Assert.Null(AppPaths.CreateThiessen(points, Nothing, out, 0, True, detail))
        Assert.StartsWith(": ", detail)
        Shapes("line", "LINESTRING (0 0, 1 1)")
        ' A line layer as input is refused too.
        Assert.Null(AppPaths.CreateThiessen(New ShapefileWorkspace(Folder).OpenFeatureClass("line"), Nothing, IO.Path.Combine(Folder, "th2.shp"), 0, True, detail))
    End Sub

    <Fact>
    Public Sub ThiessenBuilderWithoutDuplicatesGivesOneCappedPolygonPerLocation()
        Dim out As String = IO.Path.Combine(Folder, "th.shp"), detail As String = ""
        Assert.NotNull(AppPaths.CreateThiessen(ThiessenPoints(), Nothing, out, 30, False, detail))
        ' With duplicates turned off, the six points become five locations, numbered from 0.
        Assert.Equal({0, 1, 2, 3, 4}, Column(out, "CG_ID").Select(Function(v) CInt(v)))
        ' Adding 1 turns CG_ID into the point ID. For example, CG_ID 4 maps to points(4), the
        ' point at (5 5).
        EachPolygonHoldsItsPoint(out, Function(c) CInt(c.Attributes("CG_ID")) + 1)
        ' Every cell ends up with an area between 1 and 30, the value passed in the call. This
        ' includes the outer cells, which would otherwise be unbounded.
        Assert.All(Shapefile.ReadAllFeatures(out), Sub(f) Assert.InRange(f.Geometry.Area, 1, 30))
    End Sub

    <Fact>
    Public Sub ThiessenToolPreviewsItsFieldsAndIsRefusedByTheLicenceGate()
        Dim out As String = IO.Path.Combine(Folder, "th.shp")
        ThiessenPoints()
        ' The tool is unlicensed here, yet Run still produces a field preview while making no
        ' output and writing no file.
        Assert.False(New QuavaTec.FunctionFactory().GetFunction(Thiessen).IsLicensed())
        Dim r = Run(Thiessen, IO.Path.Combine(Folder, "pts.shp"), out)
        Assert.Equal("CG_ID", Preview(r.Item1, 1).Field(0).Name)
        Assert.Equal(0, r.Item3.Count)
        Assert.False(IO.File.Exists(out))
    End Sub
End Class
