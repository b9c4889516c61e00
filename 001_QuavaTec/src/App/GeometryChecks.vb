Namespace App

Public Module GeometryChecks
    ''' <summary>Whether the point's Z can be used: it holds a Z value (not NaN).</summary>
    Public Function HasZValue(ByVal pt As ESRI.ArcGIS.Geometry.IPoint, ByVal flag As Boolean) As Boolean
        Return Not Double.IsNaN(pt.Z)
    End Function
End Module

End Namespace
