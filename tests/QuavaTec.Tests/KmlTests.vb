Imports System.Windows.Forms
Imports System.Xml.Linq
Imports App
Imports QuavaTec
Imports NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri

''' <summary>
''' Exports map layers to KMZ and KML through ExportToGoogleWizard and the 4975 tool, then checks
''' the written document's folders, placemarks, styles and coordinates.
''' </summary>
Public Class KmlTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test writes into its own folder.
    ''' </summary>
    ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "kml" & Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' Written as .prj files so each layer opens with this coordinate system; the UTM system makes
    ''' the export reproject to geographic coordinates.
    ''' </summary>
    Const Wgs84 As String = "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433],AUTHORITY[""EPSG"",4326]]"
    Const Utm32 As String = "PROJCS[""WGS_1984_UTM_Zone_32N"",GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",500000.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",9.0],PARAMETER[""Scale_Factor"",0.9996],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0]]"
    ''' <summary>
    ''' The KML 2.2 namespace, used to read elements of the exported document.
    ''' </summary>
    Shared ReadOnly Kml As XNamespace = "http://www.opengis.net/kml/2.2"

    ''' <summary>A shapefile of the shapes (well-known text) in the system, each named N1, N2, ...</summary>
    Function Layer(ByVal name As String, ByVal prj As String, ByVal wkt As IEnumerable(Of String)) As String
        Dim reader As New NetTopologySuite.IO.WKTReader
        Dim path As String = IO.Path.Combine(Folder, name & ".shp")
        ' NAME values are 1-based, N1 for the first shape.
        Shapefile.WriteAllFeatures(wkt.Select(Function(w, i) CType(New Feature(reader.Read(w), New AttributesTable From {{"NAME", "N" & (i + 1)}}), NetTopologySuite.Features.IFeature)), path)
        ' Written after the shapefile so that the layer opens with the given system.
        IO.File.WriteAllText(IO.Path.ChangeExtension(path, ".prj"), prj)
        Return path
    End Function

    ''' <summary>The host's application with a map of the layers, as the panel commands store it.</summary>
    Sub Map(ParamArray paths As String())
        ' A new application for each call, so layers from an earlier Map call do not carry over.
        Dim app As New ESRI.ArcGIS.ArcMapUI.MxApplication
        Dim ws = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory().OpenFromFile(Folder, 0), ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)
        For Each path As String In paths
            ' The layer name comes from the file name; the export uses it for folder names and
            ' style IDs.
            CType(app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.Name = IO.Path.GetFileNameWithoutExtension(path), .FeatureClass = ws.OpenFeatureClass(IO.Path.GetFileName(path))})
        Next
        ' Stored last, once every layer has been added to the focus map.
        ApplicationHost.MxApplication = app
    End Sub

    ''' <summary>Fills the first page, moves on, lets grid set the layer grid when given and clicks Finish; the text of the result dialog.</summary>
    Shared Function Export(ByVal output As String, Optional ByVal grid As Action(Of ExportToGoogleWizard) = Nothing) As String
        ' Stays Nothing when no result dialog appears.
        Dim result As String = Nothing
        Using w As New ExportToGoogleWizard, t As New Timer With {.Interval = 200}
            ' The wizard is shown so that btnNext and btnFinish act as they would for a user.
            w.Show()
            w.txtResult.Text = output
            w.NameTextBox.Text = "Doc"
            w.DescriptionTextBox.Text = "Test"
            ' Next moves to the layer grid page, the page the grid callback works on.
            w.MainWizard.btnNext.PerformClick()
            If grid IsNot Nothing Then grid(w)
            AddHandler t.Tick, Sub()
                                   ' Takes the first ResultDialog of any kind; closing it ends the
                                   ' modal loop so that the Finish click returns.
                                   Dim shown = Application.OpenForms.OfType(Of ResultDialog)().FirstOrDefault()
                                   If shown IsNot Nothing Then result = shown.lblText.Text : shown.Close()
                               End Sub
            t.Start()
            w.MainWizard.btnFinish.PerformClick()
        End Using
        Return result
    End Function

    Shared Function Unzip(ByVal kmz As String) As XDocument
        Dim zip As New ESRI.ArcGIS.esriSystem.ZipArchive
        zip.OpenArchive(kmz)
        ' Extracts into a folder named after the archive plus ".d", so repeated exports in one
        ' test never meet an old doc.kml.
        Dim folder As String = kmz & ".d"
        zip.ExtractFile("doc.kml", folder)
        zip.CloseArchive()
        Return XDocument.Load(IO.Path.Combine(folder, "doc.kml"))
    End Function

    <Fact>
    Public Sub WizardExportsEachLayerUpToTheUnregisteredLimit()
        ' x is built as text: 8.0, 8.1, and so on up to 8.101, for 102 points.
        Dim pts As String = Layer("pts", Wgs84, Enumerable.Range(0, 102).Select(Function(i) "POINT (8." & i & " 47.5)"))
        Dim polys As String = Layer("polys", Utm32, {"POLYGON ((500000 5200000, 500000 5201000, 501000 5201000, 501000 5200000, 500000 5200000), (500200 5200200, 500800 5200200, 500800 5200800, 500200 5200800, 500200 5200200))"})
        Map(pts, polys)
        Dim kmz As String = IO.Path.Combine(Folder, "out.kmz")
        Assert.Equal("The layers were exported.", Export(kmz))

        Dim doc As XDocument = Unzip(kmz)
        Dim folders = doc.Descendants(Kml + "Folder").ToList()
        Assert.Equal({"polys", "pts"}, folders.Select(Function(f) f.Element(Kml + "name").Value).ToArray())
        ' Only 101 of the 102 points are written, and the log names that limit.
        Assert.Equal(101, folders(1).Elements(Kml + "Placemark").Count())
        Assert.Equal("#pts", folders(1).Element(Kml + "Placemark").Element(Kml + "styleUrl").Value)
        ' The first point, "8.0 47.5", is written as 8,47.5 with an altitude of 0.
        Assert.Equal("8,47.5,0", folders(1).Element(Kml + "Placemark").Descendants(Kml + "coordinates").Single().Value)
        Dim polygon As XElement = folders(0).Descendants(Kml + "Polygon").Single()
        ' The polygon's hole is kept as one inner boundary.
        Assert.Single(polygon.Elements(Kml + "innerBoundaryIs"))
        Dim corner As Double() = polygon.Descendants(Kml + "coordinates").First().Value.Split(" "c)(0).Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
        ' Easting 500000 lies on the zone's central meridian, so the corner's longitude is 9;
        ' northing 5200000 gives latitude 46.9535.
        Assert.Equal(9.0, corner(0), 6)
        Assert.Equal(46.9535, corner(1), 4)
        ' Each layer gets one style, its name plus "_n".
        Assert.Equal({"polys_n", "pts_n"}, doc.Descendants(Kml + "Style").Select(Function(s) s.Attribute("id").Value).ToArray())
        Assert.Contains("first 101 features", IO.File.ReadAllText(AppPaths.LogFilePath))
    End Sub

    <Fact>
    Public Sub GridKeepsItsOpenListAndAChosenZFieldThroughLaterClicks()
        Dim reader As New NetTopologySuite.IO.WKTReader
        Dim pts As String = IO.Path.Combine(Folder, "towns.shp")
        ' HEIGHT is 120.5 for Alpha and 320.5 for Beta.
        Shapefile.WriteAllFeatures({"Alpha", "Beta"}.Select(Function(n, i) CType(New Feature(reader.Read("POINT (8." & i & " 47)"), New AttributesTable From {{"NAME", n}, {"HEIGHT", 120.5 + i * 200}}), NetTopologySuite.Features.IFeature)), pts)
        IO.File.WriteAllText(IO.Path.ChangeExtension(pts, ".prj"), Wgs84)
        Map(pts, Layer("polys", Wgs84, {"POLYGON ((8 47, 8 48, 9 48, 9 47, 8 47))"}))
        Dim kmz As String = IO.Path.Combine(Folder, "out.kmz")
        Assert.Equal("The layers were exported.", Export(kmz, Sub(w)
            ' The row is found by layer name, so the grid's row order does not matter.
            Dim row As Integer = w.ResultGrid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "towns").Index
            ' Calls the wizard's private handlers by reflection with the arguments the grid would
            ' pass.
            Dim handler = Sub(name As String, args As Object()) GetType(ExportToGoogleWizard).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w, args)
            Dim cellClick = Sub(col As Integer) handler("ResultGrid_CellClick", {w.ResultGrid, New DataGridViewCellEventArgs(col, row)})
            Dim pick = Sub(item As String)
                           w.OptionsList.SelectedItem = item
                           handler("OptionsList_Click", {w.OptionsList, EventArgs.Empty})
                       End Sub
            ' Each cell click opens a pick list for that column, and pick chooses an item and
            ' closes it: column 1 gets NAME, column 3 the feet unit, column 4 HEIGHT.
            cellClick(1) : pick("NAME")
            cellClick(3) : pick(g_oMsg.getMessage("unitFeet"))
            cellClick(4) : pick("HEIGHT")
            cellClick(2)
            ' A later click on another column must not clear the Z field already chosen.
            Assert.Equal("HEIGHT", w.ResultGrid(4, row).Value)
            ' The grid's Click follows a cell click and keeps its list open; a click off the cells hides it.
            cellClick(9)
            Dim cell As Drawing.Rectangle = w.ResultGrid.GetCellDisplayRectangle(9, row, True)
            ' A point 2 pixels inside column 9's cell counts as a click on the cells.
            handler("ResultGrid_Click", {w.ResultGrid, New MouseEventArgs(MouseButtons.Left, 1, cell.X + 2, cell.Y + 2, 0)})
            Assert.True(w.SymbolsList.Visible)
            ' The grid's bottom-right corner is taken as a point off every cell.
            handler("ResultGrid_Click", {w.ResultGrid, New MouseEventArgs(MouseButtons.Left, 1, w.ResultGrid.Width - 2, w.ResultGrid.Height - 2, 0)})
            Assert.False(w.SymbolsList.Visible)
        End Sub))

        Dim placemarks = Unzip(kmz).Descendants(Kml + "Folder").Single(Function(f) f.Element(Kml + "name").Value = "towns").Elements(Kml + "Placemark")
        ' Each placemark is named from NAME, and its altitude is the HEIGHT value as stored.
        Assert.Equal({"Alpha 8,47,120.5", "Beta 8.1,47,320.5"}, placemarks.Select(Function(p) p.Element(Kml + "name").Value & " " & p.Descendants(Kml + "coordinates").Single().Value).ToArray())
    End Sub

    <Fact>
    Public Sub WizardReportsAnExportItCannotWrite()
        Map(Layer("pts", Wgs84, {"POINT (8 47)"}))
        ' The output folder does not exist, so the export fails with the failure text.
        Assert.Equal("The export did not complete; see the log.", Export(IO.Path.Combine(Folder, "missing", "out.kmz")))
        ' A layer drawn by the values of a field it lacks cannot have its features sorted by style.
        Dim uv As New ESRI.ArcGIS.Carto.UniqueValueRenderer With {.DefaultSymbol = New ESRI.ArcGIS.Display.SimpleMarkerSymbol}
        ' The layer has no KIND field, so sorting its features by symbol fails the whole export.
        uv.Field(0) = "KIND"
        ' Map is called again to get a new layer, which then gets the renderer.
        Map(Layer("pts", Wgs84, {"POINT (8 47)"}))
        CType(CType(ApplicationHost.ArcApplication.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap.Layer(0), ESRI.ArcGIS.Carto.IGeoFeatureLayer).Renderer = uv
        Assert.Equal("The export did not complete; see the log.", Export(IO.Path.Combine(Folder, "out.kmz")))
    End Sub

    <Fact>
    Public Sub WizardWritesEachStyleOfAVisibleLayerInItsOwnFolder()
        Dim reader As New NetTopologySuite.IO.WKTReader
        Dim points = Function(name As String, field As String, values As Object()) As String
                         Dim path As String = IO.Path.Combine(Folder, name & ".shp")
                         ' NAME is the layer name plus the point's index; x goes 8.0, 8.1, and so
                         ' on.
                         Shapefile.WriteAllFeatures(values.Select(Function(v, i) CType(New Feature(reader.Read("POINT (8." & i & " 47)"), New AttributesTable From {{"NAME", name & i}, {field, v}}), NetTopologySuite.Features.IFeature)), path)
                         IO.File.WriteAllText(IO.Path.ChangeExtension(path, ".prj"), Wgs84)
                         Return path
                     End Function
        ' The depths value at index 3 is Nothing, a feature with no depth.
        Map(points("north-towns", "KIND", {"B", "A", "C", "A", "A"}), points("depths", "DEPTH", {5.0, 15.0, 50.0, Nothing}), points("zones", "KIND", {"A"}))
        Dim focus As ESRI.ArcGIS.Carto.IMap = CType(ApplicationHost.ArcApplication.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap
        ' The view ends at x 8.35, so north-towns4 at x 8.4 is outside while every point of depths
        ' (8.0 to 8.3) is inside.
        CType(focus, ESRI.ArcGIS.Carto.IActiveView).Extent = New ESRI.ArcGIS.Geometry.Envelope With {.XMin = 7, .YMin = 46, .XMax = 8.35, .YMax = 48}
        Dim uv As New ESRI.ArcGIS.Carto.UniqueValueRenderer With {.DefaultSymbol = New ESRI.ArcGIS.Display.SimpleMarkerSymbol}
        uv.Field(0) = "KIND"
        uv.AddValue("A", "A", New ESRI.ArcGIS.Display.SimpleMarkerSymbol)
        uv.AddValue("B", "B", New ESRI.ArcGIS.Display.SimpleMarkerSymbol)
        ' Breaks 10 and 20: 5 falls in low, 15 in high, and 50 and the missing value fall in
        ' neither.
        Dim cb As New ESRI.ArcGIS.Carto.ClassBreaksRenderer With {.Field = "DEPTH", .BreakCount = 2}
        cb.Break(0) = 10 : cb.Label(0) = "low" : cb.Symbol(0) = New ESRI.ArcGIS.Display.SimpleMarkerSymbol
        cb.Break(1) = 20 : cb.Label(1) = "high" : cb.Symbol(1) = New ESRI.ArcGIS.Display.SimpleMarkerSymbol
        ' Unique values of two fields are not exported: that layer is left out and the others are written.
        Dim uv2 As New ESRI.ArcGIS.Carto.UniqueValueRenderer With {.FieldCount = 2}
        ' Renderers are looked up by layer name, so the map's layer order does not matter.
        Dim renderers As New Dictionary(Of String, ESRI.ArcGIS.Carto.IFeatureRenderer) From {{"north-towns", uv}, {"depths", cb}, {"zones", uv2}}
        For i As Integer = 0 To 2
            CType(focus.Layer(i), ESRI.ArcGIS.Carto.IGeoFeatureLayer).Renderer = renderers(focus.Layer(i).Name)
        Next
        Dim kmz As String = IO.Path.Combine(Folder, "out.kmz")
        ' Log length before the export, so that the last check reads only what this export logged.
        Dim logged As Integer = If(IO.File.Exists(AppPaths.LogFilePath), IO.File.ReadAllText(AppPaths.LogFilePath).Length, 0)
        ' VisibleOption limits the export to the features inside the view extent.
        Assert.Equal("The layers were exported.", Export(kmz, Sub(w) w.VisibleOption.Checked = True))

        ' A folder as "name:placemark,placemark", over its direct Placemark children only.
        Dim text = Function(f As XElement) f.Element(Kml + "name").Value & ":" & String.Join(",", f.Elements(Kml + "Placemark").Select(Function(p) p.Element(Kml + "name").Value))
        Dim layers = Unzip(kmz).Root.Element(Kml + "Document").Elements(Kml + "Folder").ToList()
        ' zones is missing; depths3 and depths2 sit directly in their layer's folder, while
        ' north-towns has only subfolders.
        Assert.Equal({"depths:depths3,depths2", "north-towns:"}, layers.Select(text).ToArray())
        ' The last feature of north-towns lies outside the view; a value without its own symbol takes the default one.
        Assert.Equal({"A:north-towns1,north-towns3", "B:north-towns0", "Default:north-towns2"}, layers(1).Elements(Kml + "Folder").Select(text).ToArray())
        ' Depths outside the classes (none, and above the last break) are written straight into the layer's folder.
        Assert.Equal({"low:depths0", "high:depths1"}, layers(0).Elements(Kml + "Folder").Select(text).ToArray())
        Assert.DoesNotContain(g_oMsg.getMessage("toGoogleWizard79"), IO.File.ReadAllText(AppPaths.LogFilePath).Substring(logged))
    End Sub

    <Fact>
    Public Sub ToolWritesTheLayerAsKmlBehindItsGate()
        Dim polys As String = Layer("polys", Utm32, {"POLYGON ((500000 5200000, 500000 5201000, 501000 5201000, 501000 5200000, 500000 5200000))"})
        Dim fc = ESRI.ArcGIS.Geodatabase.ShapefileClass.Open(polys)
        ' Layer settings passed straight to the exporter, without going through the wizard.
        Dim settings As New ErrorReporter.KmlLayerSettings With {
            .layerName = "polys", .layerType = "8814", .layerFC = fc, .spatialReference = fc.SpatialReference, .layerNameField = "NAME",
            .layerZFrom = "154651", .layerZValue = "10", .layerZUnits = "51511", .settingAltitude = "154934", .labelSymbol = "64992", .labelScale = 1,
            .styleDictionary = New Dictionary(Of String, String) From {{"63026", "63069"}, {"63069", "ff0000ff52233ff80808052233" & "2"}}}
        Dim output As String = IO.Path.Combine(Folder, "out.kml")
        Assert.True(New LORBEVANExportToGoogleEarth().ExportToGoogle(fc, output, settings, 2))

        ' The tool's own element names are string numbers here; the placemark and its style are KML.
        Dim text As String = IO.File.ReadAllText(output)
        Assert.Contains("<name>N1</name>", text)
        Assert.Contains("<styleUrl>#polys</styleUrl>", text)
        ' The corner (500000, 5200000) is written as 9,46.95 with an altitude of 3.05, taken from
        ' the Z settings.
        Assert.Contains("<coordinates>9,46.95,3.05 ", text)
        ' The polygon colour is the first eight characters of the style string.
        Assert.Matches("<PolyStyle>\s*<color>ff0000ff</color>", text)
        Assert.Contains("<href>http://maps.google.com/mapfiles/kml/shapes/placemark_square.png</href>", text)
    End Sub

    <Fact>
    Public Sub ToolGateRefusesAndWritesNothing()
        ' 4975 is refused by its licence gate.
        Dim fn = New FunctionFactory().GetFunction("4975")
        Assert.False(fn.IsLicensed)
        Dim params As ESRI.ArcGIS.esriSystem.IArray = fn.ParameterInfo
        Dim output As String = IO.Path.Combine(Folder, "out.kml")
        CType(params.Element(0), ESRI.ArcGIS.Geoprocessing.IGPParameter).Value.SetAsText(Layer("pts", Wgs84, {"POINT (8 47)"}))
        CType(params.Element(1), ESRI.ArcGIS.Geoprocessing.IGPParameter).Value.SetAsText(output)
        Dim messages As New ESRI.ArcGIS.Geodatabase.GPMessages
        ' Cleared so that LastError can only come from this run.
        ErrorReporter.ClearErrors()
        fn.Execute(params, New ESRI.ArcGIS.Display.CancelTracker, New ESRI.ArcGIS.Geoprocessing.GPEnvironmentManager, messages)
        ' The refusal writes no GP message; it appears in ErrorReporter.LastError, and no output
        ' file is created.
        Assert.Equal(0, messages.Count)
        Assert.Equal("148", ErrorReporter.LastError)
        Assert.False(IO.File.Exists(output))
    End Sub

    <Fact>
    Public Sub ToolOffersTheLineColourForLinesAndReportsALayerWithoutCoordinateSystem()
        Dim fn = New FunctionFactory().GetFunction("4975")
        Dim params As ESRI.ArcGIS.esriSystem.IArray = fn.ParameterInfo
        Dim param = Function(i As Integer) CType(params.Element(i), ESRI.ArcGIS.Geoprocessing.IGPParameter)
        Dim output As String = IO.Path.Combine(Folder, "out.kml")
        param(0).Value.SetAsText(Layer("lines", Wgs84, {"LINESTRING (8 47, 8.5 47.5)"}))
        param(1).Value.SetAsText(output)
        ' OverwriteOutput is set because the output file is created before the second run.
        Dim env As New ESRI.ArcGIS.Geoprocessing.GPEnvironmentManager With {.OverwriteOutput = True}
        ' Validation enables the parameters that apply to a line layer.
        fn.Validate(params, True, env)
        ' For lines, parameter 11 is enabled and parameter 12 is not.
        Assert.True(param(11).Enabled)
        Assert.False(param(12).Enabled)

        ' A layer without a coordinate system ends the run before the gate, with an error.
        Dim bare As String = Layer("bare", Wgs84, {"LINESTRING (8 47, 8.5 47.5)"})
        ' Without its .prj file, the layer has no coordinate system.
        IO.File.Delete(IO.Path.ChangeExtension(bare, ".prj"))
        param(0).Value.SetAsText(bare)
        IO.File.WriteAllText(output, "")
        Dim messages As New ESRI.ArcGIS.Geodatabase.GPMessages
        fn.Execute(params, New ESRI.ArcGIS.Display.CancelTracker, env, messages)
        ' The run ends with an error message before it reaches the gate.
        Assert.Equal(ESRI.ArcGIS.Geodatabase.esriGPMessageType.esriGPMessageTypeError, messages.MaxSeverity)
    End Sub
End Class
