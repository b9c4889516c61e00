' Refreshes the ArcGIS catalog for a path by turning the path into a workspace data element and
' refreshing that element.
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase


Namespace App

Module CatalogHelpers
    Public Sub ET_RefreshCatalog(ByVal sPath As String)
        ' Any failure is caught and ignored, so callers cannot tell whether the refresh happened.
        Try

            Dim pDEUtils As IDEUtilities = New DEUtilities
            Dim pDEBrowseOptions As IDEBrowseOptions = New DEBrowseOptions
            Dim pWorkspaceType As IGPDataType = New DEWorkspaceType

            Dim pCurDE As IDataElement = pDEUtils.MakeDataElement(sPath, pDEBrowseOptions, pWorkspaceType)
            pDEUtils.RefreshCatalog(pCurDE)
        Catch
        End Try
    End Sub
End Module

End Namespace
