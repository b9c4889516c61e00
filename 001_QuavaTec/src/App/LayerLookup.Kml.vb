Namespace App

''' <summary>Layers of the focus map.</summary>
Partial Public Module LayerLookup
    ''' <summary>The first feature layer of the name in the focus map, group layers included; Nothing when none has it.</summary>
    Public Function GetFeatureLayer(ByVal name As String) As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument = ApplicationHost.ArcApplication.Document
        Dim pLayers As ESRI.ArcGIS.Carto.IEnumLayer = pDocument.FocusMap.Layers(New ESRI.ArcGIS.esriSystem.UID With {.Value = "{40A9E885-5533-11d0-98BE-00805F7CED21}"}, True)
        pLayers.Reset()
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer = pLayers.Next
        Do Until pLayer Is Nothing
            If pLayer.Name = name Then Return pLayer
            pLayer = pLayers.Next
        Loop
        Return Nothing
    End Function
End Module

End Namespace
