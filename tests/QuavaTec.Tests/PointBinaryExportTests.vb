Imports App
Imports ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri

Partial Public Class GeoprocessingTests
    ''' <summary>A point binary file read back: extent (X, Y, Z of both corners), then X, Y, value per point.</summary>
    Shared Function PointBinary(ByVal path As String) As Double()
        ' Every record is read as two doubles and a single, so the two extent corners and each
        ' point share one layout; three points give 2 + 3 = 5 records, or 15 values.
        Dim values As New List(Of Double)
        Using r As New IO.BinaryReader(IO.File.OpenRead(path))
            While r.BaseStream.Position < r.BaseStream.Length
                values.AddRange({r.ReadDouble(), r.ReadDouble(), r.ReadSingle()})
            End While
        End Using
        Return values.ToArray()
    End Function

    <Fact>
    Public Sub PointBinaryExportWritesEachPointWithItsFieldValueWithinTheUnregisteredLimit()
        Dim out As String = IO.Path.Combine(Folder, "pts.bin"), msg As String = ""
        Shapes("pts", "POINT Z (1 2 5)", "POINT Z (4 6 7)", "POINT Z (3 3 9)")
        Dim fc As IFeatureClass = New ShapefileWorkspace(Folder).OpenFeatureClass("pts")
        Assert.Equal(3, PointBinaryExport.ETM_WritePointCoords(fc, out, "ID", Nothing, 0, 3, "t", msg))
        ' The extent runs from (1, 2, 5) to (4, 6, 9), taken from Z values 5, 7 and 9, and each
        ' point then carries its ID, 1 to 3, as the third value.
        Assert.Equal({1.0, 2, 5, 4, 6, 9, 1, 2, 1, 4, 6, 2, 3, 3, 3}, PointBinary(out))

        ' With a limit of 2 and three points, the call returns -99 with a message, and the file
        ' keeps the extent plus the first two points (4 records, 12 values) instead of being
        ' discarded.
        Assert.Equal(-99, PointBinaryExport.ETM_WritePointCoords(fc, out, "ID", Nothing, 0, 2, "t", msg))
        Assert.Equal("116589", msg)
        Assert.Equal(12, PointBinary(out).Length)

        ' An unknown field name returns 0 before any output file is created.
        Assert.Equal(0, PointBinaryExport.ETM_WritePointCoords(fc, IO.Path.Combine(Folder, "no.bin"), "NONE", Nothing, 0, 3, "t", msg))
        Assert.False(IO.File.Exists(IO.Path.Combine(Folder, "no.bin")))
    End Sub

    <Fact>
    Public Sub PointBinaryExportWritesEachPolylineVertexWithItsZ()
        Dim out As String = IO.Path.Combine(Folder, "lines.bin"), msg As String = ""
        Shapes("lines", "LINESTRING Z (0 0 1, 10 0 2)", "MULTILINESTRING Z ((0 5 3, 0 10 4), (5 5 5, 6 6 6))")
        Dim fc As IFeatureClass = New ShapefileWorkspace(Folder).OpenFeatureClass("lines")
        Assert.Equal(6, PointBinaryExport.ETM_WritePointCoords(fc, out, "116415", Nothing, 0, 100, "t", msg))
        ' Six vertices from a line and a two-part multiline are each written with their own Z; the
        ' extent spans (0, 0, 1) to (10, 10, 6).
        Assert.Equal({0.0, 0, 1, 10, 10, 6, 0, 0, 1, 10, 0, 2, 0, 5, 3, 0, 10, 4, 5, 5, 5, 6, 6, 6}, PointBinary(out))

        ' The second keyword writes zero for every third value, also for a multipoint.
        Shapes("multi", "MULTIPOINT Z ((1 2 5), (4 6 7))")
        Dim multi As IFeatureClass = New ShapefileWorkspace(Folder).OpenFeatureClass("multi")
        Assert.Equal(2, PointBinaryExport.ETM_WritePointCoords(multi, out, "66002", Nothing, 0, 100, "t", msg))
        ' The extent still uses the real Z values 5 to 7, even though each point's value is zero.
        Assert.Equal({1.0, 2, 5, 4, 6, 7, 1, 2, 0, 4, 6, 0}, PointBinary(out))
    End Sub

    <Fact>
    Public Sub PointBinaryExportClosesTheFileWhenAValueFailsToConvert()
        Dim out As String = IO.Path.Combine(Folder, "bad.bin"), msg As String = ""
        ' Two points at X 0 and 1, whose NAME values are "7" and "x"; only the first converts to a
        ' number.
        Shapefile.WriteAllFeatures({"7", "x"}.Select(Function(v, i) CType(New Feature(New NetTopologySuite.IO.WKTReader().Read("POINT Z (" & i & " 2 5)"), New AttributesTable From {{"NAME", v}}), NetTopologySuite.Features.IFeature)), IO.Path.Combine(Folder, "named.shp"))
        Dim fc As IFeatureClass = New ShapefileWorkspace(Folder).OpenFeatureClass("named")
        Assert.Equal(-99, PointBinaryExport.ETM_WritePointCoords(fc, out, "NAME", Nothing, 0, 100, "t", msg))
        ' Reading succeeds with the extent (0, 2, 5)–(1, 2, 5) and one record for the first point
        ' with value 7, so the failed row adds nothing and the file is left complete up to the
        ' failure.
        Assert.Equal({0.0, 2, 5, 1, 2, 5, 0, 2, 7}, PointBinary(out))
    End Sub
End Class
