' Stand-in for the host GIS's API: ESRI.ArcGIS.Geometry. Geometries hold their coordinates (points
' with X, Y, Z, M; paths and rings of points; multipart polylines and polygons; bags); measures and
' topological work are handed on to NetTopologySuite (GeometryBridge.vb).
Imports System.Linq
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryPath = 6
        esriGeometryAny = 7
        esriGeometryMultiPatch = 9
        esriGeometryRing = 11
        esriGeometryLine = 13
        esriGeometryBag = 17
    End Enum

    Public Enum esriSegmentExtension
        esriNoExtension = 0
    End Enum

    Public Interface IGeometry
        ReadOnly Property GeometryType() As esriGeometryType
        ReadOnly Property IsEmpty() As Boolean
        ReadOnly Property Envelope() As IEnvelope
        Property SpatialReference() As ISpatialReference
        Sub SetEmpty()
        Sub Project(ByVal newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IZAware
        Property ZAware() As Boolean
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X() As Double
        Property Y() As Double
        Property Z() As Double
        Property M() As Double
        Sub PutCoords(ByVal x As Double, ByVal y As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin() As Double
        Property YMin() As Double
        Property XMax() As Double
        Property YMax() As Double
        ReadOnly Property Width() As Double
        ReadOnly Property Height() As Double
        ReadOnly Property LowerLeft() As IPoint
        ReadOnly Property UpperRight() As IPoint
        Sub PutCoords(ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double)
    End Interface

    ''' <summary>The vertices of a geometry; for polylines and polygons, of all parts in order.</summary>
    Public Interface IPointCollection
        ReadOnly Property PointCount() As Integer
        ReadOnly Property Point(ByVal index As Integer) As IPoint
        Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub UpdatePoint(ByVal index As Integer, ByVal inPoint As IPoint)
    End Interface

    Public Interface IGeometryCollection
        ReadOnly Property GeometryCount() As Integer
        ReadOnly Property Geometry(ByVal index As Integer) As IGeometry
        Sub AddGeometry(ByVal inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddGeometries(ByVal count As Integer, ByRef newGeometries As IGeometry)
    End Interface

    Public Interface ICurve
        Inherits IGeometry
        ReadOnly Property Length() As Double
        ReadOnly Property FromPoint() As IPoint
        ReadOnly Property ToPoint() As IPoint
        ReadOnly Property IsClosed() As Boolean
        ''' <summary>The point at a distance along the curve (or at a ratio of its length when asRatio).</summary>
        Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint)
    End Interface

    Public Interface ISegment
        Inherits ICurve
    End Interface

    Public Interface ILine
        Inherits ISegment
        Sub PutCoords(ByVal fromPoint As IPoint, ByVal toPoint As IPoint)
    End Interface

    Public Interface ISegmentCollection
        Sub AddSegment(ByVal inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
    End Interface

    Public Interface IPath
        Inherits ICurve
    End Interface

    Public Interface IRing
        Inherits IPath
        ReadOnly Property IsExterior() As Boolean
    End Interface

    Public Interface IPolycurve
        Inherits ICurve
        Sub Densify(ByVal maxSegmentLength As Double, ByVal maxDeviation As Double)
    End Interface

    Public Interface IPolycurve2
        Inherits IPolycurve
        Sub DensifyByAngle(ByVal maxSegmentLength As Double, ByVal maxAngle As Double)
    End Interface

    Public Interface IPolyline
        Inherits IPolycurve
    End Interface

    Public Interface IPolygon
        Inherits IPolycurve
    End Interface

    Public Interface IArea
        ReadOnly Property Area() As Double
        ReadOnly Property Centroid() As IPoint
        ReadOnly Property LabelPoint() As IPoint
    End Interface

    Public Interface ITopologicalOperator
        ReadOnly Property IsKnownSimple() As Boolean
        Sub Simplify()
    End Interface

    Public Interface ITopologicalOperator2
        Inherits ITopologicalOperator
    End Interface

    ''' <summary>What every geometry shares: its spatial reference, Z awareness, cloning, envelope.</summary>
    Public MustInherit Class GeometryBase
        Implements IGeometry, IClone, IZAware

        Public Property SpatialReference() As ISpatialReference Implements IGeometry.SpatialReference
        Public Property ZAware() As Boolean Implements IZAware.ZAware
        Public MustOverride ReadOnly Property GeometryType() As esriGeometryType Implements IGeometry.GeometryType
        Public MustOverride Sub SetEmpty() Implements IGeometry.SetEmpty
        ''' <summary>Every vertex, in order.</summary>
        Friend MustOverride Function Vertices() As IEnumerable(Of IPoint)
        ''' <summary>Makes the parts of a memberwise copy its own.</summary>
        Protected Overridable Sub OwnParts()
        End Sub

        Public Overridable ReadOnly Property IsEmpty() As Boolean Implements IGeometry.IsEmpty
            Get
                Return Not Vertices().Any()
            End Get
        End Property

        Public ReadOnly Property Envelope() As IEnvelope Implements IGeometry.Envelope
            Get
                Dim e As New Envelope With {.SpatialReference = SpatialReference}
                For Each p As IPoint In Vertices()
                    e.Include(p.X, p.Y)
                Next
                Return e
            End Get
        End Property

        Public Function Clone() As IClone Implements IClone.Clone
            Dim c = CType(MemberwiseClone(), GeometryBase)
            c.OwnParts()
            Return c
        End Function
    End Class

    Public Class Point
        Inherits GeometryBase
        Implements IPoint
        Public Property X() As Double = Double.NaN Implements IPoint.X
        Public Property Y() As Double = Double.NaN Implements IPoint.Y
        Public Property Z() As Double = Double.NaN Implements IPoint.Z
        Public Property M() As Double = Double.NaN Implements IPoint.M

        Public Sub PutCoords(ByVal x As Double, ByVal y As Double) Implements IPoint.PutCoords
            Me.X = x
            Me.Y = y
        End Sub

        Public Overrides ReadOnly Property GeometryType() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty() As Boolean
            Get
                Return Double.IsNaN(X) OrElse Double.IsNaN(Y)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            X = Double.NaN : Y = Double.NaN : Z = Double.NaN : M = Double.NaN
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of IPoint)
            Return If(IsEmpty, New IPoint() {}, New IPoint() {Me})
        End Function
    End Class

    Public Class PointClass
        Inherits Point
    End Class

    Public Class Envelope
        Inherits GeometryBase
        Implements IEnvelope
        Public Property XMin() As Double = Double.NaN Implements IEnvelope.XMin
        Public Property YMin() As Double = Double.NaN Implements IEnvelope.YMin
        Public Property XMax() As Double = Double.NaN Implements IEnvelope.XMax
        Public Property YMax() As Double = Double.NaN Implements IEnvelope.YMax
        ''' <summary>The Z range (NaN without Z); the corners carry it.</summary>
        Public Property ZMin() As Double = Double.NaN
        Public Property ZMax() As Double = Double.NaN

        Public ReadOnly Property Width() As Double Implements IEnvelope.Width
            Get
                Return XMax - XMin
            End Get
        End Property

        Public ReadOnly Property Height() As Double Implements IEnvelope.Height
            Get
                Return YMax - YMin
            End Get
        End Property

        Public ReadOnly Property LowerLeft() As IPoint Implements IEnvelope.LowerLeft
            Get
                Return New Point With {.X = XMin, .Y = YMin, .Z = ZMin, .SpatialReference = SpatialReference}
            End Get
        End Property

        Public ReadOnly Property UpperRight() As IPoint Implements IEnvelope.UpperRight
            Get
                Return New Point With {.X = XMax, .Y = YMax, .Z = ZMax, .SpatialReference = SpatialReference}
            End Get
        End Property

        Public Sub PutCoords(ByVal xMin As Double, ByVal yMin As Double, ByVal xMax As Double, ByVal yMax As Double) Implements IEnvelope.PutCoords
            Me.XMin = xMin : Me.YMin = yMin : Me.XMax = xMax : Me.YMax = yMax
        End Sub

        Friend Sub Include(ByVal x As Double, ByVal y As Double)
            If IsEmpty Then
                PutCoords(x, y, x, y)
            Else
                PutCoords(Math.Min(XMin, x), Math.Min(YMin, y), Math.Max(XMax, x), Math.Max(YMax, y))
            End If
        End Sub

        Public Overrides ReadOnly Property GeometryType() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty() As Boolean
            Get
                Return Double.IsNaN(XMin) OrElse XMax < XMin
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            PutCoords(Double.NaN, Double.NaN, Double.NaN, Double.NaN)
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of IPoint)
            Return If(IsEmpty, New IPoint() {}, New IPoint() {LowerLeft, UpperRight})
        End Function
    End Class

    ''' <summary>A run of vertices: multipoints, paths, rings and lines.</summary>
    Public MustInherit Class PointList
        Inherits GeometryBase
        Implements IPointCollection
        Friend Points As New List(Of IPoint)

        Public ReadOnly Property PointCount() As Integer Implements IPointCollection.PointCount
            Get
                Return Points.Count
            End Get
        End Property

        Public ReadOnly Property Point(ByVal index As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return CType(CType(Points(index), IClone).Clone(), IPoint)
            End Get
        End Property

        Public Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            Dim p = CType(CType(inPoint, IClone).Clone(), IPoint)
            If before IsNot Nothing Then
                Points.Insert(CInt(before), p)
            ElseIf after IsNot Nothing Then
                Points.Insert(CInt(after) + 1, p)
            Else
                Points.Add(p)
            End If
        End Sub

        Public Sub UpdatePoint(ByVal index As Integer, ByVal inPoint As IPoint) Implements IPointCollection.UpdatePoint
            Points(index) = CType(CType(inPoint, IClone).Clone(), IPoint)
        End Sub

        Public Overrides Sub SetEmpty()
            Points.Clear()
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of IPoint)
            Return Points
        End Function

        Protected Overrides Sub OwnParts()
            Points = Points.Select(Function(p) CType(CType(p, IClone).Clone(), IPoint)).ToList()
        End Sub
    End Class

    Public Class Multipoint
        Inherits PointList

        Public Overrides ReadOnly Property GeometryType() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryMultipoint
            End Get
        End Property
    End Class

    Public Class MultipointClass
        Inherits Multipoint
    End Class

    ''' <summary>A connected run of straight segments.</summary>
    Public Class PathClass
        Inherits PointList
        Implements IPath, ISegmentCollection, ISegment

        Public Overrides ReadOnly Property GeometryType() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPath
            End Get
        End Property

        ''' <summary>
        ''' The segment is cast to PathClass, so only this stub's Line and path types can be added;
        ''' in the library any ISegment, such as a circular arc, is accepted. The before and after
        ''' arguments are ignored here and every segment is appended at the end, whereas the library
        ''' inserts at the given position. A start point equal to the current last vertex in X and Y
        ''' is dropped so that the path stays connected.
        ''' </summary>
        Public Sub AddSegment(ByVal inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements ISegmentCollection.AddSegment
            Dim seg = CType(inSegment, PathClass)
            If Points.Count = 0 OrElse Not SamePlace(Points(Points.Count - 1), seg.Points(0)) Then AddPoint(seg.Points(0))
            For i As Integer = 1 To seg.Points.Count - 1
                AddPoint(seg.Points(i))
            Next
        End Sub

        Private Shared Function SamePlace(ByVal a As IPoint, ByVal b As IPoint) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y
        End Function

        Public ReadOnly Property Length() As Double Implements ICurve.Length
            Get
                Dim d As Double = 0
                For i As Integer = 1 To Points.Count - 1
                    d += Distance(Points(i - 1), Points(i))
                Next
                Return d
            End Get
        End Property

        Public ReadOnly Property FromPoint() As IPoint Implements ICurve.FromPoint
            Get
                Return Point(0)
            End Get
        End Property

        Public ReadOnly Property ToPoint() As IPoint Implements ICurve.ToPoint
            Get
                Return Point(Points.Count - 1)
            End Get
        End Property

        Public ReadOnly Property IsClosed() As Boolean Implements ICurve.IsClosed
            Get
                Return Points.Count > 2 AndAlso SamePlace(Points(0), Points(Points.Count - 1))
            End Get
        End Property

        Public Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint) Implements ICurve.QueryPoint
            Curves.QueryPoint(New PathClass() {Me}, distanceAlongCurve, asRatio, outPoint)
        End Sub

        Friend Shared Function Distance(ByVal a As IPoint, ByVal b As IPoint) As Double
            Return Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
        End Function
    End Class

    Public Class Ring
        Inherits PathClass
        Implements IRing

        Public Overrides ReadOnly Property GeometryType() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryRing
            End Get
        End Property
    End Class

    Public Class RingClass
        Inherits Ring
    End Class

    Public Class Line
        Inherits PathClass
        Implements ILine

        Public Sub PutCoords(ByVal fromPoint As IPoint, ByVal toPoint As IPoint) Implements ILine.PutCoords
            SetEmpty()
            AddPoint(fromPoint)
            AddPoint(toPoint)
        End Sub

        Public Overrides ReadOnly Property GeometryType() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryLine
            End Get
        End Property
    End Class

    Public Class LineClass
        Inherits Line
    End Class

    ''' <summary>A geometry made of parts: bags, polylines (of paths), polygons (of rings).</summary>
    Public MustInherit Class PartList
        Inherits GeometryBase
        Implements IGeometryCollection, IPointCollection
        Friend Parts As New List(Of IGeometry)

        ''' <summary>The part a vertex is added to when there is none yet.</summary>
        Protected Overridable Function NewPart() As PointList
            Return New Multipoint
        End Function

        Public ReadOnly Property GeometryCount() As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Parts.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(ByVal index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return Parts(index)
            End Get
        End Property

        Public Sub AddGeometry(ByVal inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            If before IsNot Nothing Then
                Parts.Insert(CInt(before), inGeometry)
            ElseIf after IsNot Nothing Then
                Parts.Insert(CInt(after) + 1, inGeometry)
            Else
                Parts.Add(inGeometry)
            End If
        End Sub

        ''' <summary>
        ''' The count is ignored and newGeometries is added as one single part. In the library,
        ''' newGeometries is the first element of an array and count of its geometries are added.
        ''' </summary>
        Public Sub AddGeometries(ByVal count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            AddGeometry(newGeometries)
        End Sub

        Private ReadOnly Property Runs() As IEnumerable(Of PointList)
            Get
                Return Parts.OfType(Of PointList)()
            End Get
        End Property

        Public ReadOnly Property PointCount() As Integer Implements IPointCollection.PointCount
            Get
                Return Runs.Sum(Function(r) r.PointCount)
            End Get
        End Property

        Public ReadOnly Property Point(ByVal index As Integer) As IPoint Implements IPointCollection.Point
            Get
                Dim run As PointList = Locate(index)
                Return run.Point(index)
            End Get
        End Property

        ''' <summary>
        ''' The before and after arguments are ignored, and the vertex always goes to the end of the
        ''' last part. When there is no part yet, a new one is made from NewPart. In the library,
        ''' before and after place the vertex at that position.
        ''' </summary>
        Public Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            If Not Runs.Any() Then Parts.Add(NewPart())
            Runs.Last().AddPoint(inPoint)
        End Sub

        Public Sub UpdatePoint(ByVal index As Integer, ByVal inPoint As IPoint) Implements IPointCollection.UpdatePoint
            Dim run As PointList = Locate(index)
            run.UpdatePoint(index, inPoint)
        End Sub

        ''' <summary>The part holding vertex index; index becomes the position within it.</summary>
        Private Function Locate(ByRef index As Integer) As PointList
            For Each run As PointList In Runs
                If index < run.PointCount Then Return run
                index -= run.PointCount
            Next
            Throw New ArgumentOutOfRangeException("index")
        End Function

        Public Overrides Sub SetEmpty()
            Parts.Clear()
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of IPoint)
            Return Parts.Cast(Of GeometryBase)().SelectMany(Function(g) g.Vertices())
        End Function

        Protected Overrides Sub OwnParts()
            Parts = Parts.Select(Function(g) CType(CType(g, IClone).Clone(), IGeometry)).ToList()
        End Sub
    End Class

    Public Class GeometryBag
        Inherits PartList

        Public Overrides ReadOnly Property GeometryType() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryBag
            End Get
        End Property
    End Class

    Public Class GeometryBagClass
        Inherits GeometryBag
    End Class

    ''' <summary>Polylines and polygons: lengths, densifying and simplifying over their parts.</summary>
    Public MustInherit Class Polycurve
        Inherits PartList
        Implements IPolycurve2, ITopologicalOperator2

        Private ReadOnly Property Paths() As PathClass()
            Get
                Return Parts.OfType(Of PathClass)().ToArray()
            End Get
        End Property

        Public ReadOnly Property Length() As Double Implements ICurve.Length
            Get
                Return Paths.Sum(Function(p) p.Length)
            End Get
        End Property

        Public ReadOnly Property FromPoint() As IPoint Implements ICurve.FromPoint
            Get
                Return Paths.First().FromPoint
            End Get
        End Property

        Public ReadOnly Property ToPoint() As IPoint Implements ICurve.ToPoint
            Get
                Return Paths.Last().ToPoint
            End Get
        End Property

        Public ReadOnly Property IsClosed() As Boolean Implements ICurve.IsClosed
            Get
                Return Paths.Length > 0 AndAlso Paths.All(Function(p) p.IsClosed)
            End Get
        End Property

        Public Sub QueryPoint(ByVal extension As esriSegmentExtension, ByVal distanceAlongCurve As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint) Implements ICurve.QueryPoint
            Curves.QueryPoint(Paths, distanceAlongCurve, asRatio, outPoint)
        End Sub

        ''' <summary>Adds vertices so that no segment is longer than maxSegmentLength.</summary>
        Public Sub Densify(ByVal maxSegmentLength As Double, ByVal maxDeviation As Double) Implements IPolycurve.Densify
            If maxSegmentLength <= 0 Then Return
            For Each p As PathClass In Paths
                Dim pts As New List(Of IPoint) From {p.Points(0)}
                For i As Integer = 1 To p.Points.Count - 1
                    Dim a As IPoint = p.Points(i - 1), b As IPoint = p.Points(i)
                    Dim n As Integer = CInt(Math.Ceiling(PathClass.Distance(a, b) / maxSegmentLength))
                    For k As Integer = 1 To n - 1
                        pts.Add(New Point With {.X = a.X + (b.X - a.X) * k / n, .Y = a.Y + (b.Y - a.Y) * k / n, .Z = a.Z + (b.Z - a.Z) * k / n, .M = a.M + (b.M - a.M) * k / n})
                    Next
                    pts.Add(b)
                Next
                p.Points = pts
            Next
        End Sub

        ''' <summary>Segments are straight here, so there is no curve to follow by angle.</summary>
        Public Sub DensifyByAngle(ByVal maxSegmentLength As Double, ByVal maxAngle As Double) Implements IPolycurve2.DensifyByAngle
        End Sub

        ''' <summary>
        ''' Validity is computed through NetTopologySuite on every read. In the library,
        ''' IsKnownSimple only reports a flag that Simplify sets and edits clear, and it does not
        ''' examine the geometry.
        ''' </summary>
        Public ReadOnly Property IsKnownSimple() As Boolean Implements ITopologicalOperator.IsKnownSimple
            Get
                Return GeometryBridge.ToNts(Me).IsValid
            End Get
        End Property

        ''' <summary>Rebuilds the geometry as a valid one (rings oriented, self-crossings resolved).</summary>
        Public Sub Simplify() Implements ITopologicalOperator.Simplify
            Dim fixedGeometry = CType(GeometryBridge.FromNts(NetTopologySuite.Geometries.Utilities.GeometryFixer.Fix(GeometryBridge.ToNts(Me)), GeometryType), PartList)
            Parts = fixedGeometry.Parts
        End Sub
    End Class

    Public Class Polyline
        Inherits Polycurve
        Implements IPolyline

        Protected Overrides Function NewPart() As PointList
            Return New PathClass
        End Function

        Public Overrides ReadOnly Property GeometryType() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property
    End Class

    Public Class PolylineClass
        Inherits Polyline
    End Class

    Public Class Polygon
        Inherits Polycurve
        Implements IPolygon, IArea

        Protected Overrides Function NewPart() As PointList
            Return New Ring
        End Function

        Public Overrides ReadOnly Property GeometryType() As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property

        Public ReadOnly Property Area() As Double Implements IArea.Area
            Get
                Return GeometryBridge.ToNts(Me).Area
            End Get
        End Property

        Public ReadOnly Property Centroid() As IPoint Implements IArea.Centroid
            Get
                Return CType(GeometryBridge.FromNts(GeometryBridge.ToNts(Me).Centroid, esriGeometryType.esriGeometryPoint), IPoint)
            End Get
        End Property

        Public ReadOnly Property LabelPoint() As IPoint Implements IArea.LabelPoint
            Get
                Return CType(GeometryBridge.FromNts(GeometryBridge.ToNts(Me).InteriorPoint, esriGeometryType.esriGeometryPoint), IPoint)
            End Get
        End Property
    End Class

    Public Class PolygonClass
        Inherits Polygon
    End Class

    Friend Module Curves
        ''' <summary>Walks the paths in order to the point at the distance (or ratio) along them.</summary>
        Sub QueryPoint(ByVal paths As IEnumerable(Of PathClass), ByVal distance As Double, ByVal asRatio As Boolean, ByVal outPoint As IPoint)
            Dim total As Double = paths.Sum(Function(p) p.Length)
            Dim left As Double = Math.Max(0, Math.Min(total, If(asRatio, distance * total, distance)))
            For Each p As PathClass In paths
                For i As Integer = 1 To p.Points.Count - 1
                    Dim a As IPoint = p.Points(i - 1), b As IPoint = p.Points(i)
                    Dim d As Double = PathClass.Distance(a, b)
                    If left <= d AndAlso d > 0 Then
                        outPoint.PutCoords(a.X + (b.X - a.X) * left / d, a.Y + (b.Y - a.Y) * left / d)
                        Return
                    End If
                    left -= d
                Next
            Next
            Dim last As IPoint = paths.Last().ToPoint
            outPoint.PutCoords(last.X, last.Y)
        End Sub
    End Module

End Namespace
