Namespace App

Partial Public Module LicenseChecker
    ''' <summary>True when the class suits the merge, a polyline class; else False with its geometry's name in message. Not a licence test.</summary>
    Public Function ValidateFeatureClass(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByRef message As String, ByVal extra As Object) As Boolean
        If fc IsNot Nothing AndAlso fc.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then Return True
        If fc IsNot Nothing Then message = ErrorReporter.GetGeometryTypeName(fc)
        Return False
    End Function

    ''' <summary>Whether a wizard may work on count features: when licensed (never here) or within the unregistered limit.</summary>
    Public Function CheckFeatureLimit(ByVal limit As Integer, ByVal count As Integer) As Boolean
        Return IsLicensed() OrElse count <= limit
    End Function

    Public Function IsAllowed(ByVal allowed As Boolean) As Boolean
        Return allowed
    End Function
End Module

End Namespace
