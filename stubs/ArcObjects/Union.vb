' Stand-in for the host GIS's API: the union of polylines and polygons and the count of a polygon's
' outer rings, handed on to NetTopologySuite (GeometryBridge.vb).
Namespace ESRI.ArcGIS.Geometry

    Partial Public Interface ITopologicalOperator
        ''' <summary>The union of this geometry and the other one, of this geometry's type.</summary>
        Function Union(ByVal other As IGeometry) As IGeometry
    End Interface

    Partial Public Interface IPolygon
        ReadOnly Property ExteriorRingCount() As Integer
    End Interface

    Partial Public MustInherit Class Polycurve
        Public Function Union(ByVal other As IGeometry) As IGeometry Implements ITopologicalOperator.Union
            Dim result As IGeometry = GeometryBridge.FromNts(GeometryBridge.ToNts(Me).Union(GeometryBridge.ToNts(other)), GeometryType)
            result.SpatialReference = SpatialReference
            Return result
        End Function
    End Class

    Partial Public Class Polygon
        Public ReadOnly Property ExteriorRingCount() As Integer Implements IPolygon.ExteriorRingCount
            Get
                Return GeometryBridge.ToNts(Me).NumGeometries
            End Get
        End Property
    End Class

End Namespace
