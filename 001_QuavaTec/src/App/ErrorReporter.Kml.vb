Namespace App

''' <summary>
''' The KML writers of the export tool and the export wizard: layer settings, colours, styles and
''' placemarks. The wizard fills the settings with its message-table codes, the tool with its string
''' numbers; the shared writers know both.
''' </summary>
Partial Public Module ErrorReporter
    ''' <summary>What one layer is exported with.</summary>
    Public Structure KmlLayerSettings
        Public layerName As String
        Public layerType As String
        Public layerFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Public spatialReference As ESRI.ArcGIS.Geometry.ISpatialReference2
        Public transParam As ESRI.ArcGIS.Geometry.IGeoTransformation
        Public projectionType As String
        Public transDirection As Integer
        Public hasZ As Boolean
        Public layerFields As List(Of String)
        Public numFields As List(Of String)
        Public layerNameField As String
        Public layerTransparency As Integer
        Public layerZFrom As String
        Public layerZValue As String
        Public layerZUnits As String
        Public settingAltitude As String
        Public bExtrude As Boolean
        Public bLabel As Boolean
        Public labelSymbol As String
        Public labelScale As Double
        Public styleDictionary As Dictionary(Of String, String)
    End Structure

    ''' <summary>Whether the class's shapes carry heights (its shape field has Z).</summary>
    Public Function IsZAwareClass(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass) As Boolean
        Return fc.Fields.Field(fc.FindField(fc.ShapeFieldName)).GeometryDef.HasZ
    End Function

    ''' <summary>True (the key is refused) for a key that is neither a digit nor a control key.</summary>
    Public Function CheckIntPoint(ByVal box As TextBox, ByVal key As Char) As Boolean
        Return Not (Char.IsDigit(key) OrElse Char.IsControl(key))
    End Function

    ''' <summary>True (the key is refused) unless it keeps the text a decimal number.</summary>
    Public Function CheckDouble(ByVal box As TextBox, ByVal key As Char, ByVal allowNegative As Boolean) As Boolean
        Dim pSeparator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Char.IsDigit(key) OrElse Char.IsControl(key) Then Return False
        If key = pSeparator Then Return box.Text.Contains(pSeparator)
        Return Not (allowNegative AndAlso key = "-"c AndAlso box.SelectionStart = 0 AndAlso Not box.Text.Contains("-"))
    End Function

    ''' <summary>The KML colour (aabbggrr) of the colour at the transparency (0 to 100 percent).</summary>
    Public Function ConvertRgbColorToHex(ByVal color As ESRI.ArcGIS.Display.IColor, ByVal transparency As Double) As String
        Return CInt(Math.Round(255 * (100 - transparency) / 100)).ToString("x2") & (color.RGB And &HFFFFFF).ToString("x6")
    End Function

    ''' <summary>The transformation from a system to WGS84, used forward.</summary>
    Public Function GetTransformation(ByVal fromSR As ESRI.ArcGIS.Geometry.ISpatialReference2, ByVal wgs84 As ESRI.ArcGIS.Geometry.ISpatialReference2, ByRef direction As Integer) As ESRI.ArcGIS.Geometry.IGeoTransformation
        Dim pTransformation As ESRI.ArcGIS.Geometry.IGeoTransformation = New ESRI.ArcGIS.Geometry.GeoTransformation
        pTransformation.PutSpatialReferences(fromSR, wgs84)
        direction = ESRI.ArcGIS.Geometry.esriTransformDirection.esriTransformForward
        Return pTransformation
    End Function

    ''' <summary>The icon of each of the tool's symbol codes.</summary>
    Public Function CreateKMLStyleArray() As Dictionary(Of String, String)
        Dim pStyles As New Dictionary(Of String, String)
        Dim pCodes As Integer() = {64866, 65230, 64992, 64003, 63859, 65108, 64626, 64754, 64397, 64147, 8814, 64281}
        For i As Integer = 0 To pCodes.Length - 1
            pStyles.Add(StringTable.GetString(pCodes(i)), g_oMsg.getMessage("googleSymbolHref" & i))
        Next
        Return pStyles
    End Function

    ''' <summary>The wizard's styles of the layer, one per entry of its style dictionary.</summary>
    Public Sub ExportLayerStyles(ByVal def As KmlLayerSettings, ByVal w As Xml.XmlTextWriter, ByVal hrefs As Dictionary(Of String, String))
        WriteStyles(def, w, hrefs, WizardStyles(def), g_oMsg.getMessage("styleSplitLabel"))
    End Sub

    ''' <summary>The wizard's style maps of the layer, by the names its placemarks use.</summary>
    Public Sub AddLayerStyles(ByVal def As KmlLayerSettings, ByVal w As Xml.XmlTextWriter)
        WriteStyleMaps(w, WizardStyles(def))
    End Sub

    ''' <summary>The tool's style of the layer.</summary>
    Public Sub AddKMLStyle(ByRef def As KmlLayerSettings, ByVal w As Xml.XmlTextWriter, ByVal styles As Dictionary(Of String, String))
        WriteStyles(def, w, styles, ToolStyles(def), StringTable.GetString(52233))
    End Sub

    ''' <summary>The tool's style map of the layer, named after it.</summary>
    Public Sub CreateLayerStyleName(ByRef def As KmlLayerSettings, ByVal w As Xml.XmlTextWriter)
        WriteStyleMaps(w, ToolStyles(def))
    End Sub

    ''' <summary>Style name and entry of each wizard style: the simple one is named after the layer, the others layer, dash, key.</summary>
    Private Function WizardStyles(ByVal def As KmlLayerSettings) As Dictionary(Of String, String)
        Dim pStyles As New Dictionary(Of String, String)
        For Each pEntry As KeyValuePair(Of String, String) In def.styleDictionary
            If pEntry.Key = g_oMsg.getMessage("style1") Then
                pStyles.Add(def.layerName, pEntry.Value)
            ElseIf pEntry.Key <> g_oMsg.getMessage("style0") Then
                pStyles.Add(def.layerName & g_oMsg.getMessage("commonCharDash") & pEntry.Key, pEntry.Value)
            End If
        Next
        Return pStyles
    End Function

    Private Function ToolStyles(ByVal def As KmlLayerSettings) As Dictionary(Of String, String)
        Dim pStyles As New Dictionary(Of String, String)
        If def.styleDictionary.ContainsKey(StringTable.GetString(63069)) Then pStyles.Add(def.layerName, def.styleDictionary(StringTable.GetString(63069)))
        Return pStyles
    End Function

    ''' <summary>Per entry (fill colour, line colour, size): icon, label, line and area style.</summary>
    Private Sub WriteStyles(ByVal def As KmlLayerSettings, ByVal w As Xml.XmlTextWriter, ByVal hrefs As Dictionary(Of String, String), ByVal styles As Dictionary(Of String, String), ByVal separator As String)
        Dim pHref As String = Nothing
        hrefs.TryGetValue(def.labelSymbol, pHref)
        For Each pStyle As KeyValuePair(Of String, String) In styles
            Dim pParts As String() = Split(pStyle.Value, separator)
            w.WriteStartElement("Style")
            w.WriteAttributeString("id", pStyle.Key & "_n")
            w.WriteStartElement("IconStyle")
            w.WriteElementString("color", pParts(0))
            w.WriteElementString("scale", pParts(2))
            If pHref IsNot Nothing Then
                w.WriteStartElement("Icon")
                w.WriteElementString("href", pHref)
                w.WriteEndElement()
            End If
            w.WriteEndElement()
            w.WriteStartElement("LabelStyle")
            w.WriteElementString("scale", If(def.bLabel, def.labelScale, 0).ToString(Globalization.CultureInfo.InvariantCulture))
            w.WriteEndElement()
            w.WriteStartElement("LineStyle")
            w.WriteElementString("color", pParts(1))
            w.WriteElementString("width", pParts(2))
            w.WriteEndElement()
            w.WriteStartElement("PolyStyle")
            w.WriteElementString("color", pParts(0))
            w.WriteEndElement()
            w.WriteEndElement()
        Next
    End Sub

    Private Sub WriteStyleMaps(ByVal w As Xml.XmlTextWriter, ByVal styles As Dictionary(Of String, String))
        For Each pName As String In styles.Keys
            w.WriteStartElement("StyleMap")
            w.WriteAttributeString("id", pName)
            For Each pKey As String In {"normal", "highlight"}
                w.WriteStartElement("Pair")
                w.WriteElementString("key", pKey)
                w.WriteElementString("styleUrl", "#" & pName & "_n")
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        Next
    End Sub

    ''' <summary>
    ''' One placemark: named by the name field, drawn with the style, its shape in WGS84 with
    ''' coordinates of the given decimals and heights from the shape, a field, the fixed value or none.
    ''' </summary>
    Public Sub CreateKMLFeature(ByVal feature As ESRI.ArcGIS.Geodatabase.IFeature, ByRef def As KmlLayerSettings, ByVal w As Xml.XmlTextWriter, ByVal decimals As Integer, ByVal zValue As Double, ByVal altitudeMode As String, ByVal extrude As String, ByVal tessellate As String, ByVal styleName As String, ByVal wgs84 As ESRI.ArcGIS.Geometry.ISpatialReference2)
        Dim pShape As ESRI.ArcGIS.Geometry.IGeometry2 = feature.ShapeCopy
        If pShape Is Nothing OrElse pShape.IsEmpty Then Exit Sub
        If def.transParam Is Nothing Then
            pShape.Project(wgs84)
        Else
            pShape.ProjectEx(wgs84, def.transDirection, def.transParam, False, 0, 0)
        End If
        Dim pFieldZ As Integer = feature.Fields.FindField(def.layerZValue)
        Dim pShapeZ As Boolean = def.layerZFrom = g_oMsg.getMessage("meter") OrElse def.layerZFrom = StringTable.GetString(63510)
        If def.layerZFrom = g_oMsg.getMessage("unitFeet") OrElse def.layerZFrom = StringTable.GetString(63496) Then
            zValue = If(pFieldZ < 0 OrElse IsDBNull(feature.Value(pFieldZ)), 0, CDbl(feature.Value(pFieldZ)))
        ElseIf Not (def.layerZFrom = g_oMsg.getMessage("toGoogleWizard67") OrElse def.layerZFrom = StringTable.GetString(154651)) Then
            zValue = 0
        End If
        Dim pFactor As Double = If(def.layerZUnits = g_oMsg.getMessage("vb118") OrElse def.layerZUnits = StringTable.GetString(51511), 0.3048, 1)

        w.WriteStartElement("Placemark")
        Dim pNameField As Integer = feature.Fields.FindField(def.layerNameField)
        w.WriteElementString("name", If(pNameField < 0, "", feature.Value(pNameField).ToString()))
        w.WriteElementString("styleUrl", "#" & styleName)
        ' The parts: points, paths, or polygons of an exterior ring and the holes after it.
        Dim pParts As New List(Of List(Of ESRI.ArcGIS.Geometry.IPointCollection))
        If TypeOf pShape Is ESRI.ArcGIS.Geometry.IPoint Then
            Dim pPoint As New ESRI.ArcGIS.Geometry.Multipoint
            pPoint.AddPoint(pShape)
            pParts.Add(New List(Of ESRI.ArcGIS.Geometry.IPointCollection) From {pPoint})
        ElseIf TypeOf pShape Is ESRI.ArcGIS.Geometry.IGeometryCollection Then
            Dim pCollection As ESRI.ArcGIS.Geometry.IGeometryCollection = pShape
            For i As Integer = 0 To pCollection.GeometryCount - 1
                If pParts.Count = 0 OrElse Not TypeOf pShape Is ESRI.ArcGIS.Geometry.IPolygon OrElse CType(pCollection.Geometry(i), ESRI.ArcGIS.Geometry.IRing).IsExterior Then pParts.Add(New List(Of ESRI.ArcGIS.Geometry.IPointCollection))
                pParts(pParts.Count - 1).Add(pCollection.Geometry(i))
            Next
        Else
            Dim pPoints As ESRI.ArcGIS.Geometry.IPointCollection = pShape
            For i As Integer = 0 To pPoints.PointCount - 1
                Dim pPoint As New ESRI.ArcGIS.Geometry.Multipoint
                pPoint.AddPoint(pPoints.Point(i))
                pParts.Add(New List(Of ESRI.ArcGIS.Geometry.IPointCollection) From {pPoint})
            Next
        End If
        If pParts.Count > 1 Then w.WriteStartElement("MultiGeometry")
        Dim pKind As String = If(TypeOf pShape Is ESRI.ArcGIS.Geometry.IPolygon, "Polygon", If(TypeOf pShape Is ESRI.ArcGIS.Geometry.IPolyline, "LineString", "Point"))
        For Each pPart As List(Of ESRI.ArcGIS.Geometry.IPointCollection) In pParts
            w.WriteStartElement(pKind)
            w.WriteElementString("extrude", extrude)
            If pKind <> "Point" Then w.WriteElementString("tessellate", tessellate)
            w.WriteElementString("altitudeMode", altitudeMode)
            If pKind = "Polygon" Then
                For i As Integer = 0 To pPart.Count - 1
                    w.WriteStartElement(If(i = 0, "outerBoundaryIs", "innerBoundaryIs"))
                    w.WriteStartElement("LinearRing")
                    w.WriteElementString("coordinates", Coordinates(pPart(i), pShapeZ, zValue, pFactor, decimals))
                    w.WriteEndElement()
                    w.WriteEndElement()
                Next
            Else
                w.WriteElementString("coordinates", Coordinates(pPart(0), pShapeZ, zValue, pFactor, decimals))
            End If
            w.WriteEndElement()
        Next
        If pParts.Count > 1 Then w.WriteEndElement()
        w.WriteEndElement()
    End Sub

    ''' <summary>The points as KML coordinates: longitude, latitude and height (the shape's Z or the value, times the factor).</summary>
    Private Function Coordinates(ByVal pc As ESRI.ArcGIS.Geometry.IPointCollection, ByVal shapeZ As Boolean, ByVal z As Double, ByVal factor As Double, ByVal decimals As Integer) As String
        Dim pText As New List(Of String)
        For i As Integer = 0 To pc.PointCount - 1
            Dim p As ESRI.ArcGIS.Geometry.IPoint = pc.Point(i)
            Dim pZ As Double = If(shapeZ, p.Z, z) * factor
            pText.Add(Number(p.X, decimals) & "," & Number(p.Y, decimals) & "," & Number(If(Double.IsNaN(pZ), 0, pZ), decimals))
        Next
        Return String.Join(" ", pText)
    End Function

    Private Function Number(ByVal value As Double, ByVal decimals As Integer) As String
        Return Math.Round(value, decimals).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Module

End Namespace
