Namespace App

Partial Public Module LayerLookup
    ''' <summary>Adds a new layer of the class, named by its alias, to the map.</summary>
    Public Sub FC_AddLayerToMap(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal map As ESRI.ArcGIS.Carto.IMap)
        map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.FeatureClass = fc, .Name = fc.AliasName})
    End Sub
End Module

End Namespace
