' Stand-in for the host GIS's API: the nearest point of a geometry, and inserting a vertex into a
' curve at a point (handed on to NetTopologySuite); whether a workspace is being edited (the stand-in has no editor, so none ever is).
Imports Nts = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Public Interface IProximityOperator
        ''' <summary>The point of this geometry nearest to the point (for a polygon, the point itself inside it).</summary>
        Function ReturnNearestPoint(ByVal inPoint As IPoint, ByVal extension As esriSegmentExtension) As IPoint
    End Interface

    Partial Public Interface IPolycurve2
        ''' <summary>Inserts the point (projected onto it when projectOnto) as a vertex into the nearest segment (createPart False).</summary>
        Sub SplitAtPoint(ByVal splitPoint As IPoint, ByVal projectOnto As Boolean, ByVal createPart As Boolean, ByRef splitHappened As Boolean, ByRef newPartIndex As Integer, ByRef newSegmentIndex As Integer)
    End Interface

    Partial Public MustInherit Class GeometryBase
        Implements IProximityOperator

        Public Function ReturnNearestPoint(ByVal inPoint As IPoint, ByVal extension As esriSegmentExtension) As IPoint Implements IProximityOperator.ReturnNearestPoint
            Dim c As Nts.Coordinate = NetTopologySuite.Operation.Distance.DistanceOp.NearestPoints(GeometryBridge.ToNts(Me), GeometryBridge.ToNts(inPoint))(0)
            Return New Point With {.X = c.X, .Y = c.Y, .SpatialReference = SpatialReference}
        End Function
    End Class

    Partial Public MustInherit Class Polycurve
        Public Sub SplitAtPoint(ByVal splitPoint As IPoint, ByVal projectOnto As Boolean, ByVal createPart As Boolean, ByRef splitHappened As Boolean, ByRef newPartIndex As Integer, ByRef newSegmentIndex As Integer) Implements IPolycurve2.SplitAtPoint
            Dim c As New Nts.Coordinate(splitPoint.X, splitPoint.Y), best As Nts.LineSegment = Nothing
            splitHappened = False
            For k As Integer = 0 To Parts.Count - 1
                Dim pts As List(Of IPoint) = CType(Parts(k), PointList).Points
                For i As Integer = 1 To pts.Count - 1
                    Dim s As New Nts.LineSegment(pts(i - 1).X, pts(i - 1).Y, pts(i).X, pts(i).Y)
                    If best Is Nothing OrElse s.Distance(c) < best.Distance(c) Then best = s : newPartIndex = k : newSegmentIndex = i
                Next
            Next
            If best Is Nothing Then Return
            Dim p As Nts.Coordinate = If(projectOnto, best.ClosestPoint(c), c)
            If p.Equals2D(best.P0) OrElse p.Equals2D(best.P1) Then Return
            CType(Parts(newPartIndex), PointList).Points.Insert(newSegmentIndex, New Point With {.X = p.X, .Y = p.Y, .SpatialReference = SpatialReference})
            splitHappened = True
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.Geodatabase

    Public Interface IWorkspaceEdit
        Function IsBeingEdited() As Boolean
    End Interface

    Partial Public Class ShapefileWorkspace
        Implements IWorkspaceEdit

        ''' <summary>There is no editor here to start an edit session.</summary>
        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return False
        End Function
    End Class

End Namespace
