' Stand-in for the host GIS's API: a file as a geoprocessing value (its text is its path).
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Geoprocessing

    Public Class DEFile
        Inherits GPTextValue

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Return New DEFileType
            End Get
        End Property
    End Class

    Public Class DEFileType
        Inherits GPDataType(Of DEFile)
    End Class

End Namespace
