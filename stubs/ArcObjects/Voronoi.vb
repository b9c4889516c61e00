' Stand-in for the host GIS's API: the Thiessen (Voronoi) regions of a multipoint's points and the
' intersection of polylines and polygons, both handed on to NetTopologySuite.
Imports System.Linq
Imports Nts = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryDimension
        esriGeometry0Dimension = 1
        esriGeometry1Dimension = 2
        esriGeometry2Dimension = 4
    End Enum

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

    Partial Public Class Polycurve
        ''' <summary>The part shared with the other geometry, as points, a polyline or a polygon by the dimension.</summary>
        Public Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Dim type As esriGeometryType = If(resultDimension = esriGeometryDimension.esriGeometry0Dimension, esriGeometryType.esriGeometryMultipoint,
                If(resultDimension = esriGeometryDimension.esriGeometry1Dimension, esriGeometryType.esriGeometryPolyline, esriGeometryType.esriGeometryPolygon))
            Return GeometryBridge.FromNts(GeometryBridge.ToNts(Me).Intersection(GeometryBridge.ToNts(other)), type)
        End Function
    End Class

End Namespace
