' Stand-in for the host GIS's API: ESRI.ArcGIS.Geometry, whether a geometry carries measures.
Namespace ESRI.ArcGIS.Geometry

    Public Interface IMAware
        Property MAware() As Boolean
    End Interface

    Partial Public Class GeometryBase
        Implements IMAware
        Public Property MAware() As Boolean Implements IMAware.MAware
    End Class

End Namespace
