' Stand-in for the host GIS's API: what the KML import takes besides the rest: a multipoint as the
' collection of its points, the settable IsKnownSimple of ITopologicalOperator2, and the map's Refresh.
Namespace ESRI.ArcGIS.Geometry

    Partial Public Interface ITopologicalOperator2
        Shadows Property IsKnownSimple() As Boolean
    End Interface

    Partial Public Class Polycurve
        ''' <summary>Read as ITopologicalOperator's; setting it changes nothing, as Simplify always does the work.</summary>
        Private Property KnownSimple() As Boolean Implements ITopologicalOperator2.IsKnownSimple
            Get
                Return IsKnownSimple
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property
    End Class

    Partial Public Class Multipoint
        Implements IGeometryCollection

        Public ReadOnly Property GeometryCount() As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Points.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(ByVal index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return Points(index)
            End Get
        End Property

        Public Sub AddGeometry(ByVal inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            AddPoint(CType(inGeometry, IPoint), before, after)
        End Sub

        Public Sub AddGeometries(ByVal count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            AddGeometry(newGeometries)
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.Carto

    Partial Public Interface IActiveView
        Sub Refresh()
    End Interface

    Partial Public Class Map
        Implements IActiveView

        ''' <summary>Nothing is drawn here.</summary>
        Public Sub Refresh() Implements IActiveView.Refresh
        End Sub
    End Class

End Namespace
