Namespace App

''' <summary>The focus map's feature layers, as the wizards look them up.</summary>
Partial Public Module LayerLookup
    ''' <summary>The names of the focus map's polyline layers (1-based); filter names no layer and filters nothing. Nothing without a map.</summary>
    Public Function GetLayerNames(ByVal filter As String) As Collection
        Try
            Dim pNames As New Collection
            For Each pLayer As ESRI.ArcGIS.Carto.IFeatureLayer In FeatureLayers()
                If pLayer.FeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then pNames.Add(pLayer.Name)
            Next
            Return pNames
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>String 115342 for a numeric field of the layer (SmallInteger, Integer, Single, Double), 115349 for any other.</summary>
    Public Function GetFieldType(ByVal layerName As String, ByVal fieldName As String) As String
        Dim pClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = GetFeatureLayer(layerName).FeatureClass
        Return StringTable.GetString(If(pClass.Fields.Field(pClass.FindField(fieldName)).Type <= ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, 115342, 115349))
    End Function

    ''' <summary>Adds the class to the map as a feature layer named after it.</summary>
    Public Sub AddFeatureClassToMap(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal map As ESRI.ArcGIS.Carto.IMap)
        map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.Name = CType(fc, ESRI.ArcGIS.Geodatabase.IDataset).Name, .FeatureClass = fc})
    End Sub

    Private Function FeatureLayers() As IEnumerable(Of ESRI.ArcGIS.Carto.IFeatureLayer)
        Dim pMap As ESRI.ArcGIS.Carto.IMap = CType(ApplicationHost.ArcApplication.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap
        Return Enumerable.Range(0, pMap.LayerCount).Select(Function(i) pMap.Layer(i)).OfType(Of ESRI.ArcGIS.Carto.IFeatureLayer)().Where(Function(l) l.Valid).ToList()
    End Function
End Module

End Namespace
