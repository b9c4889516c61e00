Namespace App

Partial Public Module ErrorReporter
    ''' <summary>True when the point has no Z value.</summary>
    Public Function IsZNaN(ByVal point As ESRI.ArcGIS.Geometry.IPoint) As Boolean
        Return Double.IsNaN(point.Z)
    End Function
End Module

End Namespace
