' Stand-in for the host GIS's API: projecting geometries between spatial references, handed on to
' ProjNET (the well-known texts of both systems); datum transformations to hand to ProjectEx; and
' which rings of a polygon are exterior (clockwise, as shapefiles store them).
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriTransformDirection
        esriTransformForward = 0
        esriTransformReverse = 1
    End Enum

    Public Interface IGeoTransformation
        Sub PutSpatialReferences(ByVal fromSR As ISpatialReference, ByVal toSR As ISpatialReference)
        Sub GetSpatialReferences(ByRef fromSR As ISpatialReference, ByRef toSR As ISpatialReference)
    End Interface

    ''' <summary>The transformation between the datums of two systems; ProjNET derives it from their texts.</summary>
    Public Class GeoTransformation
        Implements IGeoTransformation
        Private m_from, m_to As ISpatialReference

        Public Sub PutSpatialReferences(ByVal fromSR As ISpatialReference, ByVal toSR As ISpatialReference) Implements IGeoTransformation.PutSpatialReferences
            m_from = fromSR
            m_to = toSR
        End Sub

        Public Sub GetSpatialReferences(ByRef fromSR As ISpatialReference, ByRef toSR As ISpatialReference) Implements IGeoTransformation.GetSpatialReferences
            fromSR = m_from
            toSR = m_to
        End Sub
    End Class

    Public Interface IGeometry2
        Inherits IGeometry
        Sub ProjectEx(ByVal newReferenceSystem As ISpatialReference, ByVal direction As esriTransformDirection, ByVal transformation As IGeoTransformation, ByVal bAngularDensify As Boolean, ByVal maxSegmentLength As Double, ByVal densificationAngle As Double)
    End Interface

    Partial Public MustInherit Class GeometryBase
        Implements IGeometry2

        ''' <summary>Moves every vertex into the new system (nothing moves when either system is unknown).</summary>
        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            Dim pFrom = TryCast(SpatialReference, SpatialReference), pTo = TryCast(newReferenceSystem, SpatialReference)
            If pFrom IsNot Nothing AndAlso pTo IsNot Nothing AndAlso pFrom.Wkt <> "" AndAlso pTo.Wkt <> "" AndAlso pFrom.Wkt <> pTo.Wkt Then
                Dim f As New CoordinateSystemFactory
                Dim t = New CoordinateTransformationFactory().CreateFromCoordinateSystems(f.CreateFromWkt(pFrom.Wkt), f.CreateFromWkt(pTo.Wkt)).MathTransform
                For Each p As IPoint In Vertices()
                    Dim xy As Double() = t.Transform(New Double() {p.X, p.Y})
                    p.X = xy(0)
                    p.Y = xy(1)
                Next
            End If
            SpatialReference = newReferenceSystem
        End Sub

        Public Sub ProjectEx(ByVal newReferenceSystem As ISpatialReference, ByVal direction As esriTransformDirection, ByVal transformation As IGeoTransformation, ByVal bAngularDensify As Boolean, ByVal maxSegmentLength As Double, ByVal densificationAngle As Double) Implements IGeometry2.ProjectEx
            Project(newReferenceSystem)
        End Sub
    End Class

    Partial Public Class Ring
        ''' <summary>Whether the ring bounds an area (clockwise) rather than a hole.</summary>
        Public ReadOnly Property IsExterior() As Boolean Implements IRing.IsExterior
            Get
                Return Not NetTopologySuite.Algorithm.Orientation.IsCCW(GeometryBridge.ToNts(Me).Coordinates)
            End Get
        End Property
    End Class

End Namespace
