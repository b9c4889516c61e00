' Stand-in for the host GIS's API: the Thiessen (Voronoi) regions of a multipoint's points, handed
' on to NetTopologySuite.
Imports System.Linq
Imports Nts = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Partial Public Class Multipoint
        ''' <summary>
        ''' The Thiessen region of each point (a polygon of the places nearer to it than to any other
        ''' point), clipped to the envelope, in the points' order; coincident points share one region.
        ''' </summary>
        Public Function VoronoiRegions(ByVal clip As IEnvelope) As IGeometryCollection
            Dim builder As New NetTopologySuite.Triangulate.VoronoiDiagramBuilder With {.ClipEnvelope = New Nts.Envelope(clip.XMin, clip.XMax, clip.YMin, clip.YMax)}
            Dim sites As Nts.Geometry = GeometryBridge.ToNts(Me)
            builder.SetSites(sites)
            Dim cells = builder.GetDiagram(sites.Factory).Geometries.ToDictionary(Function(c) Tuple.Create(CType(c.UserData, Nts.Coordinate).X, CType(c.UserData, Nts.Coordinate).Y))
            Dim regions As New GeometryBag
            regions.Parts.AddRange(Points.Select(Function(p) GeometryBridge.FromNts(cells(Tuple.Create(p.X, p.Y)), esriGeometryType.esriGeometryPolygon)))
            Return regions
        End Function
    End Class

End Namespace
