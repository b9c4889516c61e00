Namespace App

Partial Public Module ErrorReporter
    ''' <summary>Whether two spatial references are the same: both none, or equal in name and code.</summary>
    Public Function AreSpatialReferencesEqual(ByVal a As ESRI.ArcGIS.Geometry.ISpatialReference, ByVal b As ESRI.ArcGIS.Geometry.ISpatialReference) As Boolean
        If a Is Nothing OrElse b Is Nothing Then Return a Is b
        Return a.Name = b.Name AndAlso FactoryCodeOf(a) = FactoryCodeOf(b)
    End Function

    Private Function FactoryCodeOf(ByVal sr As ESRI.ArcGIS.Geometry.ISpatialReference) As Integer
        If TypeOf sr Is ESRI.ArcGIS.Geometry.ISpatialReference2 Then Return CType(sr, ESRI.ArcGIS.Geometry.ISpatialReference2).FactoryCode
        Return 0
    End Function
End Module

End Namespace
