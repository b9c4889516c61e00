Namespace App

''' <summary>
''' The wizard's named message table (texts, control names, option codes and KML names by key),
''' ready before any form is constructed.
''' </summary>
Public Module Messages
    ''' <summary>
    ''' The one shared table for the plug-in. ReadOnly fixes the reference, and the table has no
    ''' setters, so its texts stay as built. As a module field, it is created with the table's full
    ''' dictionary the first time anything in Messages is touched.
    ''' </summary>
    Public ReadOnly g_oMsg As New MessageTable

    ''' <summary>
    ''' Other code can create its own instance, and each instance builds its own copy of the
    ''' dictionary. Lookups go through getMessage only.
    ''' </summary>
    Public Class MessageTable
        ''' <summary>
        ''' The collection initializer calls Add for each pair, so every key must be unique. A
        ''' repeated key would throw when the table is built, and that would make the first use of
        ''' Messages fail. Values may repeat, as several keys map to the same caption. Values are
        ''' returned exactly as written, with no formatting or trimming. The spaces at the end of
        ''' invalidlayer's value and at the start of invalidlayer0's value are part of those texts
        ''' and must be kept when editing them.
        ''' </summary>
        Private ReadOnly m_texts As New Dictionary(Of String, String) From {
            {"toGoogleWizard1", "Export to KML"}, {"toGoogleWizard46", "Export to KML"}, {"toGoogle2", "Export to KML"},
            {"closeCancelCaption", "Export to KML"}, {"rendererFields2", "Export to KML"}, {"vb221", "Export to KML"}, {"checkKML2", "Export to KML"},
            {"toGoogleWizard14", "Name the KML document, describe it, choose the output file and the features to export."},
            {"toGoogleDoneHelp", "Name the KML document, describe it, choose the KMZ file and the features to export, then click Next."},
            {"toGoogleHelp", "Set how each layer is written. Point at a column for its help."},
            {"toGoogleWizard59", "The field whose values name the placemarks."},
            {"toGoogleWizard68", "Transparency of the layer's colours, 0 to 100 percent."},
            {"toGoogleWizard69", "Where the heights come from: the shapes' Z, a field, a fixed value or none."},
            {"toGoogleWizard70", "The height field or the fixed height."},
            {"toGoogleWizard71", "The unit of the heights."},
            {"toGoogleWizard72", "Heights relative to the ground or absolute."},
            {"toGoogleWizard73", "Extrude the features down to the ground."},
            {"toGoogleWizard74", "Show the placemarks' names."},
            {"toGoogleWizard75", "The icon of points and labelled features."},
            {"toGoogleWizard76", "The size of the labels."},
            {"toGoogleWizard17", "Coordinate decimals:"}, {"toGoogleWizard19", "Features to export"},
            {"toGoogleWizard21", "Visible in the view"}, {"toGoogleWizard23", "Selected"}, {"toGoogleWizard25", "Definition query"}, {"all", "All"},
            {"toGoogleWizard29", "KMZ file:"}, {"toGoogleWizard30", "Description:"}, {"toGoogleWizard31", "Document name:"},
            {"toGoogleWizard7", "LayerDataset"}, {"toGoogleWizard8", "Layers"},
            {"toGoogleWizard2", "Layer"}, {"toGoogleWizard3", "Name field"}, {"ETGeoKMLCommon117", "Transparency"}, {"toGoogleWizard4", "Z from"},
            {"toGoogleWizard5", "Z from"}, {"toGoogleWizard6", "Z value"}, {"label73", "Z units"}, {"toGoogleWizard9", "Altitude"},
            {"toGoogleWizard10", "Extrude"}, {"toGoogleWizard11", "Symbol"}, {"toGoogleWizard12", "Scale"}, {"vb6112", "Label"},
            {"name", "Name"}, {"aboutDialog8", "Scale"},
            {"vb611", "OptionsList"}, {"toGoogleWizard13", "SymbolsList"}, {"vb618", "MainWizard"}, {"vb620", "FirstPage"},
            {"vb1110", "cmdResultShape"}, {"vb1111", "txtResult"}, {"toGoogleWizard15", "PrecisionTextBox"}, {"toGoogleWizard16", "PrecisionLabel"},
            {"toGoogleWizard18", "OptionsGroup"}, {"toGoogleWizard20", "VisibleOption"}, {"toGoogleWizard22", "SelectedOption"},
            {"toGoogleWizard24", "DefaultOption"}, {"toGoogleWizard26", "AllOption"}, {"toGoogleWizard27", "NameTextBox"},
            {"toGoogleWizard28", "DescriptionTextBox"}, {"commonLabs0", "labS0"}, {"commonLabs1", "labS1"}, {"commonLabs2", "labS2"},
            {"vb8612", "SecondPage"}, {"vb6191", "HelpPanel"}, {"toGoogleWizard32", "HelpLabel"}, {"toGoogleWizard33", "ResultGrid"},
            {"toGoogleWizard34", "LayerGridColumn"}, {"toGoogleWizard35", "NameGridColumn"}, {"toGoogleWizard36", "TranspGridColumn"},
            {"toGoogleWizard37", "ZFromGridColumn"}, {"toGoogleWizard38", "ZValueGridColumn"}, {"toGoogleWizard39", "ZUnitsGridColumn"},
            {"toGoogleWizard40", "AltitudeGridColumn"}, {"toGoogleWizard41", "ExtrudeGridColumn"}, {"toGoogleWizard42", "LabelGridColumn"},
            {"toGoogleWizard43", "SymbolGridColumn"}, {"toGoogleWizard44", "ScaleGridColumn"}, {"toGoogleWizard45", "ExportToGoogleWizard"},
            {"commonMarginValue08", "8"}, {"commonImgStream", "SymbolImages.ImageStream"}, {"commonResizeImage", "cmdResultShape.Image"},
            {"commonFont", "Arial"}, {"commonFont1", "Microsoft Sans Serif"},
            {"ETGeoKMLCommon102", "pushpin"}, {"ETGeoKMLCommon103", "circle"}, {"ETGeoKMLCommon104", "square"}, {"ETGeoKMLCommon105", "star"},
            {"ETGeoKMLCommon106", "triangle"}, {"ETGeoKMLCommon107", "polygon"}, {"ETGeoKMLCommon108", "diamond"}, {"ETGeoKMLCommon109", "flag"},
            {"ETGeoKMLCommon110", "target"}, {"ETGeoKMLCommon111", "Relative"}, {"ETGeoKMLCommon112", "cross"}, {"ETGeoKMLCommon113", "Absolute"},
            {"toGoogle1", "The map has no visible feature layer with a known coordinate system to export."},
            {"closeCancel", "Close the wizard without exporting?"}, {"invalidlayer", "The layer "}, {"invalidlayer0", " has lost its data."},
            {"error", "Error"}, {"toKMLType2", "Save the KMZ file as"},
            {"rendererFields1", "A layer drawn by the values of several fields cannot be exported."},
            {"exportShape240", "A layer has no features to export and is left out."},
            {"checkKML1", "Unregistered: each layer is exported with its first 101 features only."},
            {"toGoogleHelpFile", "ExportToKML.htm"},
            {"namesUserName", "Export to KML started"}, {"completeMessage", "Export to KML completed"}, {"incompMessage", "Export to KML not completed: "},
            {"doneExp", "Done"}, {"completeExp", "The layers were exported."}, {"incompExp", "The export did not complete; see the log."},
            {"errMsg", "Error: "}, {"toGoogleWizard78", "Layer styles"}, {"toGoogleWizard79", "Feature style"}, {"toGoogleWizard80", "Name field"},
            {"toGoogleWizard66", "Sorted features"}, {"formatKML", "Writing KML"}, {"scanningLayers", "Reading the layers"},
            {"formatLayers", "Writing the layer styles"}, {"closingLayerFile", "Closing the layer styles"}, {"scanningLayer", "Exporting the layer "},
            {"commonOf", " of "}, {"exportShp0", " features"}, {"toGoogleWizard57", "KML export finished"}, {"toGoogleWizard58", "Seconds: "},
            {"spatialRelation0", "All"}, {"toGoogleWizard49", "Definition"}, {"toGoogleWizard50", "Selection"}, {"toGoogleWizard51", "Visible"},
            {"meter", "Shape"}, {"unitFeet", "Field"}, {"commonField", "Field"}, {"toGoogleWizard67", "Value"}, {"label47", "None"},
            {"vb117", "Meters"}, {"vb118", "Feet"},
            {"shapePoint", "Point"}, {"shapeMultipoint", "Multipoint"}, {"shapePolyline", "Polyline"}, {"shapePolygon", "Polygon"},
            {"shapeExportToShape13", "Geographic"}, {"shapeExportToShape14", "Transformed"},
            {"style0", "Style"}, {"style1", "Simple"}, {"style2", "Unique"}, {"style3", "Breaks"}, {"styleSplitLabel", "|"},
            {"styleUniquePrefix", "Unique|"}, {"styleBreaksPrefix", "Breaks|"}, {"styleDefault", "Default"}, {"styleNoNormField", "None"},
            {"googleSymbol0", "Pushpin"}, {"googleSymbol1", "Circle"}, {"googleSymbol2", "Square"}, {"googleSymbol3", "Star"},
            {"googleSymbol4", "Triangle"}, {"googleSymbol6", "Diamond"}, {"googleSymbol7", "Flag"}, {"googleSymbol8", "Target"},
            {"googleSymbol9", "Dot"}, {"googleSymbol10", "Cross"}, {"googleSymbol11", "Arrow"},
            {"googleSymbolHref0", "http://maps.google.com/mapfiles/kml/pushpin/ylw-pushpin.png"},
            {"googleSymbolHref1", "http://maps.google.com/mapfiles/kml/shapes/placemark_circle.png"},
            {"googleSymbolHref2", "http://maps.google.com/mapfiles/kml/shapes/placemark_square.png"},
            {"googleSymbolHref3", "http://maps.google.com/mapfiles/kml/shapes/star.png"},
            {"googleSymbolHref4", "http://maps.google.com/mapfiles/kml/shapes/triangle.png"},
            {"googleSymbolHref5", "http://maps.google.com/mapfiles/kml/shapes/polygon.png"},
            {"googleSymbolHref6", "http://maps.google.com/mapfiles/kml/shapes/open-diamond.png"},
            {"googleSymbolHref7", "http://maps.google.com/mapfiles/kml/shapes/flag.png"},
            {"googleSymbolHref8", "http://maps.google.com/mapfiles/kml/shapes/target.png"},
            {"googleSymbolHref9", "http://maps.google.com/mapfiles/kml/shapes/shaded_dot.png"},
            {"googleSymbolHref10", "http://maps.google.com/mapfiles/kml/shapes/cross-hairs.png"},
            {"googleSymbolHref11", "http://maps.google.com/mapfiles/kml/shapes/arrow.png"},
            {"toGoogleWizard47", "kml"}, {"toGoogleWizard48", "xmlns"}, {"commonKMLUrl", "http://www.opengis.net/kml/2.2"},
            {"layerProperty1", "Document"}, {"results1", "name"}, {"snippet", "description"}, {"toGoogleWizard52", " (exported to KML)"},
            {"ETGeoKMLCommon158", "1"}, {"vb112", "0"},
            {"toGoogleWizard54", "relativeToGround"}, {"toGoogleWizard55", "absolute"}, {"toGoogleWizard56", "clampToGround"},
            {"commonKMZ", "KMZ"}, {"commonCharDash", "-"}, {"kmlInternalDoc", "/doc.kml"}}

        ''' <summary>The text of the key.</summary>
        Public Function getMessage(ByVal key As String) As String
            ' This is a plain dictionary index with the default comparer, so matching is exact and
            ' case-sensitive. For example, "vb117" gives "Meters", while "VB117" is not found. A
            ' key that is not in the table throws KeyNotFoundException rather than returning a
            ' default text, and a Nothing key throws ArgumentNullException. New keys a caller asks
            ' for must therefore be added to m_texts.
            Return m_texts(key)
        End Function
    End Class
End Module

End Namespace
