' Stand-in for the host GIS's API: the bridge between its geometries and NetTopologySuite's, used
' for measures, topological operations and reading and writing shapefiles.
Imports System.Linq
Imports Nts = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Friend Module GeometryBridge
        ReadOnly Factory As New Nts.GeometryFactory

        Private Function Coord(ByVal p As IPoint) As Nts.Coordinate
            Return New Nts.CoordinateZM(p.X, p.Y, p.Z, p.M)
        End Function

        Private Function Coords(ByVal run As PointList) As Nts.Coordinate()
            Return run.Points.Select(AddressOf Coord).ToArray()
        End Function

        Private Function Ring(ByVal run As PointList) As Nts.LinearRing
            Dim c = Coords(run).ToList()
            If c.Count > 0 AndAlso Not c(0).Equals2D(c(c.Count - 1)) Then c.Add(c(0).Copy())
            Return Factory.CreateLinearRing(c.ToArray())
        End Function

        ''' <summary>The NetTopologySuite geometry with the same coordinates.</summary>
        Function ToNts(ByVal g As IGeometry) As Nts.Geometry
            Select Case True
                Case TypeOf g Is Polygon
                    Return Polygons(CType(g, PartList).Parts.OfType(Of PointList)().Where(Function(r) r.PointCount > 2).Select(AddressOf Ring).ToList())
                Case TypeOf g Is Polyline
                    Dim lines = CType(g, PartList).Parts.OfType(Of PointList)().Where(Function(r) r.PointCount > 1).Select(Function(r) Factory.CreateLineString(Coords(r))).ToArray()
                    Return If(lines.Length = 1, CType(lines(0), Nts.Geometry), Factory.CreateMultiLineString(lines))
                Case TypeOf g Is PartList
                    Return Factory.CreateGeometryCollection(CType(g, PartList).Parts.Select(AddressOf ToNts).ToArray())
                Case TypeOf g Is PathClass
                    Return Factory.CreateLineString(Coords(CType(g, PointList)))
                Case TypeOf g Is Multipoint
                    Return Factory.CreateMultiPoint(CType(g, PointList).Points.Select(Function(p) Factory.CreatePoint(Coord(p))).ToArray())
                Case TypeOf g Is IEnvelope
                    Dim e = CType(g, IEnvelope)
                    Return Factory.ToGeometry(New Nts.Envelope(e.XMin, e.XMax, e.YMin, e.YMax))
                Case Else
                    Dim p = CType(g, IPoint)
                    Return If(p.IsEmpty, Factory.CreatePoint(), Factory.CreatePoint(Coord(p)))
            End Select
        End Function

        ''' <summary>Rings nested by containment: even depth makes a shell, odd depth a hole of the ring around it.</summary>
        Private Function Polygons(ByVal rings As List(Of Nts.LinearRing)) As Nts.Geometry
            Dim sorted = rings.OrderByDescending(Function(r) Factory.CreatePolygon(r).Area).ToList()
            Dim shells As New List(Of Nts.LinearRing), holes As New Dictionary(Of Nts.LinearRing, List(Of Nts.LinearRing))
            For i As Integer = 0 To sorted.Count - 1
                Dim probe = Factory.CreatePolygon(sorted(i)).InteriorPoint
                Dim around = sorted.Take(i).Where(Function(r) Factory.CreatePolygon(r).Covers(probe)).ToList()
                ' Whether a ring is a shell or a hole is decided here by how many larger rings
                ' cover a point inside it, and its winding is never looked at. In the host's
                ' geometry and in the shapefile format, the ring's direction decides instead:
                ' clockwise for an outer ring, counterclockwise for a hole.
                If around.Count Mod 2 = 0 Then
                    shells.Add(sorted(i))
                    holes(sorted(i)) = New List(Of Nts.LinearRing)
                Else
                    holes(around.Last(Function(r) holes.ContainsKey(r))).Add(sorted(i))
                End If
            Next
            Dim polys = shells.Select(Function(s) Factory.CreatePolygon(s, holes(s).ToArray())).ToArray()
            Return If(polys.Length = 1, CType(polys(0), Nts.Geometry), Factory.CreateMultiPolygon(polys))
        End Function

        Private Function Pt(ByVal c As Nts.Coordinate) As IPoint
            Return New Point With {.X = c.X, .Y = c.Y, .Z = c.Z, .M = c.M}
        End Function

        Private Function Run(Of T As {PointList, New})(ByVal s As Nts.Geometry) As T
            Dim r As New T
            r.Points.AddRange(s.Coordinates.Select(AddressOf Pt))
            Return r
        End Function

        ''' <summary>The host geometry of the given type with the NetTopologySuite geometry's coordinates.</summary>
        Function FromNts(ByVal g As Nts.Geometry, ByVal type As esriGeometryType) As IGeometry
            Dim parts = Enumerable.Range(0, g.NumGeometries).Select(Function(i) g.GetGeometryN(i)).Where(Function(p) Not p.IsEmpty).ToList()
            Select Case type
                Case esriGeometryType.esriGeometryPoint
                    Return If(g.IsEmpty, New Point, Pt(g.Coordinate))
                Case esriGeometryType.esriGeometryMultipoint
                    Return Run(Of Multipoint)(g)
                Case esriGeometryType.esriGeometryPolyline
                    Dim pl As New Polyline
                    pl.Parts.AddRange(parts.Select(Function(p) Run(Of PathClass)(p)))
                    Return pl
                Case esriGeometryType.esriGeometryPolygon
                    Dim pg As New Polygon
                    For Each p As Nts.Polygon In parts.OfType(Of Nts.Polygon)()
                        pg.Parts.Add(Run(Of Ring)(p.Shell))
                        pg.Parts.AddRange(p.Holes.Select(Function(h) Run(Of Ring)(h)))
                    Next
                    Return pg
                Case Else
                    Dim bag As New GeometryBag
                    bag.Parts.AddRange(parts.Select(Function(p) FromNts(p, HostType(p))))
                    Return bag
            End Select
        End Function

        ''' <summary>The host geometry type that fits a NetTopologySuite geometry.</summary>
        Function HostType(ByVal g As Nts.Geometry) As esriGeometryType
            Select Case g.OgcGeometryType
                Case NetTopologySuite.Geometries.OgcGeometryType.Point : Return esriGeometryType.esriGeometryPoint
                Case NetTopologySuite.Geometries.OgcGeometryType.MultiPoint : Return esriGeometryType.esriGeometryMultipoint
                Case NetTopologySuite.Geometries.OgcGeometryType.LineString, NetTopologySuite.Geometries.OgcGeometryType.MultiLineString : Return esriGeometryType.esriGeometryPolyline
                Case NetTopologySuite.Geometries.OgcGeometryType.Polygon, NetTopologySuite.Geometries.OgcGeometryType.MultiPolygon : Return esriGeometryType.esriGeometryPolygon
                Case Else : Return esriGeometryType.esriGeometryBag
            End Select
        End Function
    End Module

End Namespace
