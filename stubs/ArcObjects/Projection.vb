' Stand-in for the host GIS's API: projecting a geometry (ESRI.ArcGIS.Geometry) from its spatial
' reference into another, handed on to ProjNET by the two well-known texts.
Imports ProjNet.CoordinateSystems

Namespace ESRI.ArcGIS.Geometry

    Partial Public Interface IGeometry
        ''' <summary>Moves the coordinates into the spatial reference; they stay when either reference is unknown.</summary>
        Sub Project(ByVal newReferenceSystem As ISpatialReference)
    End Interface

    Partial Public Class GeometryBase
        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            Dim source As SpatialReference = TryCast(SpatialReference, SpatialReference), target As SpatialReference = TryCast(newReferenceSystem, SpatialReference)
            If source IsNot Nothing AndAlso target IsNot Nothing AndAlso source.Wkt <> "" AndAlso target.Wkt <> "" AndAlso source.Wkt <> target.Wkt Then
                Dim f As New CoordinateSystemFactory
                Dim t = New Transformations.CoordinateTransformationFactory().CreateFromCoordinateSystems(f.CreateFromWkt(source.Wkt), f.CreateFromWkt(target.Wkt)).MathTransform
                For Each p As IPoint In Vertices()
                    Dim xy As Double() = t.Transform(New Double() {p.X, p.Y})
                    p.X = xy(0)
                    p.Y = xy(1)
                Next
            End If
            SpatialReference = newReferenceSystem
        End Sub
    End Class

End Namespace
