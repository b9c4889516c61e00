Namespace App

Partial Public Module ErrorReporter
    ''' <summary>
    ''' The geometry name of the class's shape type, as the tools name it: string 8814 polygon, 8981
    ''' polyline, 53988 multipoint, 16102 point, 153326 any other type.
    ''' </summary>
    Public Function GetGeometryTypeName(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass) As String
        Select Case fc.ShapeType
            Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon : Return StringTable.GetString(8814)
            Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline : Return StringTable.GetString(8981)
            Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint : Return StringTable.GetString(53988)
            Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint : Return StringTable.GetString(16102)
        End Select
        Return StringTable.GetString(153326)
    End Function
End Module

End Namespace
