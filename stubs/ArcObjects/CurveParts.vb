' Stand-in for the host GIS's API: ESRI.ArcGIS.Geometry, parts of curves, positions along them and
' the places where geometries meet, handed on to NetTopologySuite (linear referencing, boundary,
' intersection).
Imports System.Linq
Imports NetTopologySuite.LinearReferencing
Imports Nts = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryDimension
        esriGeometry0Dimension = 1
        esriGeometry1Dimension = 2
        esriGeometry2Dimension = 4
    End Enum

    Partial Public Interface IPolycurve
        ''' <summary>The part of the curve between two distances (or ratios of its length) along it, as a polyline.</summary>
        Sub GetSubcurve(ByVal fromDistance As Double, ByVal toDistance As Double, ByVal asRatio As Boolean, ByRef outSubcurve As ICurve)
        ''' <summary>The point of the curve nearest to inPoint, its distance (or ratio) along the curve, its distance from it and the side.</summary>
        Sub QueryPointAndDistance(ByVal extension As esriSegmentExtension, ByVal inPoint As IPoint, ByVal asRatio As Boolean, ByVal outPoint As IPoint, ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean)
    End Interface

    Partial Public Interface ITopologicalOperator
        ''' <summary>The boundary: the rings of a polygon as a polyline, the ends of a polyline as a multipoint.</summary>
        ReadOnly Property Boundary() As IGeometry
        ''' <summary>Where the geometries meet; of dimension 0, the meeting points (the ends of shared stretches) as a multipoint.</summary>
        Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry
    End Interface

    Partial Public Class Polycurve
        Public Sub GetSubcurve(ByVal fromDistance As Double, ByVal toDistance As Double, ByVal asRatio As Boolean, ByRef outSubcurve As ICurve) Implements IPolycurve.GetSubcurve
            Dim scale As Double = If(asRatio, Length, 1)
            outSubcurve = CType(GeometryBridge.FromNts(New LengthIndexedLine(GeometryBridge.ToNts(Me)).ExtractLine(fromDistance * scale, toDistance * scale), esriGeometryType.esriGeometryPolyline), ICurve)
            outSubcurve.SpatialReference = SpatialReference
        End Sub

        Public Sub QueryPointAndDistance(ByVal extension As esriSegmentExtension, ByVal inPoint As IPoint, ByVal asRatio As Boolean, ByVal outPoint As IPoint, ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean) Implements IPolycurve.QueryPointAndDistance
            Dim line As Nts.Geometry = GeometryBridge.ToNts(Me)
            Dim p As New Nts.Coordinate(inPoint.X, inPoint.Y)
            Dim along As Double = New LengthIndexedLine(line).Project(p)
            Dim near As Nts.Coordinate = New LengthIndexedLine(line).ExtractPoint(along)
            outPoint.PutCoords(near.X, near.Y)
            distanceAlongCurve = If(asRatio AndAlso Length > 0, along / Length, along)
            distanceFromCurve = near.Distance(p)
            bRightSide = LengthLocationMap.GetLocation(line, along).GetSegment(line).OrientationIndex(p) < 0
        End Sub

        Public ReadOnly Property Boundary() As IGeometry Implements ITopologicalOperator.Boundary
            Get
                Dim g As Nts.Geometry = GeometryBridge.ToNts(Me).Boundary
                Return GeometryBridge.FromNts(g, If(g.Dimension = Nts.Dimension.Point, esriGeometryType.esriGeometryMultipoint, esriGeometryType.esriGeometryPolyline))
            End Get
        End Property

        Public Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Dim g As Nts.Geometry = GeometryBridge.ToNts(Me).Intersection(GeometryBridge.ToNts(other))
            Select Case resultDimension
                Case esriGeometryDimension.esriGeometry0Dimension
                    Dim parts = Enumerable.Range(0, g.NumGeometries).Select(Function(i) g.GetGeometryN(i)).Where(Function(p) Not p.IsEmpty)
                    Dim points = parts.SelectMany(Function(p) If(p.Dimension = Nts.Dimension.Point, p.Coordinates, {p.Coordinates.First(), p.Coordinates.Last()}))
                    Return GeometryBridge.FromNts(New Nts.GeometryFactory().CreateMultiPointFromCoords(points.ToArray()), esriGeometryType.esriGeometryMultipoint)
                Case esriGeometryDimension.esriGeometry1Dimension
                    Return GeometryBridge.FromNts(g, esriGeometryType.esriGeometryPolyline)
                Case Else
                    Return GeometryBridge.FromNts(g, esriGeometryType.esriGeometryPolygon)
            End Select
        End Function
    End Class

End Namespace
