' Stand-in for the host GIS's API: namespaces the plug-in imports but takes nothing from; each holds
' one type so that the imports resolve.
Namespace ESRI.ArcGIS.Catalog
    Public Class GxCatalog
    End Class
End Namespace

Namespace ESRI.ArcGIS.CatalogUI
    Public Class GxDialog
    End Class
End Namespace

Namespace ESRI.ArcGIS.Geoprocessor
    Public Class Geoprocessor
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataManagementTools
    Public Class CopyFeatures
    End Class
End Namespace

Namespace ESRI.ArcGIS.AnalysisTools
    Public Class Clip
    End Class
End Namespace
