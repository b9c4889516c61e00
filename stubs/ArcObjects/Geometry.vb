' Stand-in for the host GIS's API: ESRI.ArcGIS.Geometry. Geometries hold their coordinates.
Namespace ESRI.ArcGIS.Geometry

    Public Interface IGeometry
        ReadOnly Property IsEmpty() As Boolean
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X() As Double
        Property Y() As Double
        Property Z() As Double
        Sub PutCoords(ByVal x As Double, ByVal y As Double)
    End Interface

    Public Class Point
        Implements IPoint
        Public Property X() As Double Implements IPoint.X
        Public Property Y() As Double Implements IPoint.Y
        Public Property Z() As Double Implements IPoint.Z

        Public Sub PutCoords(ByVal x As Double, ByVal y As Double) Implements IPoint.PutCoords
            Me.X = x
            Me.Y = y
        End Sub

        Public ReadOnly Property IsEmpty() As Boolean Implements IGeometry.IsEmpty
            Get
                Return Double.IsNaN(X) OrElse Double.IsNaN(Y)
            End Get
        End Property
    End Class

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin() As Double
        Property YMin() As Double
        Property XMax() As Double
        Property YMax() As Double
        ReadOnly Property Width() As Double
        ReadOnly Property Height() As Double
    End Interface

    Public Class Envelope
        Implements IEnvelope
        Public Property XMin() As Double Implements IEnvelope.XMin
        Public Property YMin() As Double Implements IEnvelope.YMin
        Public Property XMax() As Double Implements IEnvelope.XMax
        Public Property YMax() As Double Implements IEnvelope.YMax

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

        Public ReadOnly Property IsEmpty() As Boolean Implements IGeometry.IsEmpty
            Get
                Return XMax < XMin
            End Get
        End Property
    End Class

End Namespace
