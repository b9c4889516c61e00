Imports App
Imports QuavaTec
Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' Drives GenerateWizard through its private event handlers by reflection, the way the form would
''' call them, and checks the feature class the Finish step adds to the application's map.
''' </summary>
Public Class GenerateWizardTests
    ''' <summary>
    ''' Private instance members, used for the wizard's handler methods and for its m_pGeoDataset
    ''' field alike.
    ''' </summary>
    Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>A text file in a new folder, ";" standing for the second separator (string 54618).</summary>
    Private Shared Function Source(ByVal ParamArray lines As String()) As String
        ' Each call gets its own random folder, so in.txt and the out.shp that Finish writes
        ' beside it never collide between tests.
        Dim pFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(pFolder)
        ' The replacement runs line by line, so blank lines and lines without ";" are written
        ' unchanged.
        IO.File.WriteAllLines(IO.Path.Combine(pFolder, "in.txt"), lines.Select(Function(l) l.Replace(";", StringTable.GetString(54618))))
        Return IO.Path.Combine(pFolder, "in.txt")
    End Function

    ''' <summary>
    ''' A blank line, a header, then two groups by id: id 1 is (0,0),(10,0),(10,10) with zm 5,6,7
    ''' and id 2 is (20,0),(30,0),(30,10), so a point output has six features and a grouped one has
    ''' two.
    ''' </summary>
    Private Shared ReadOnly Coordinates As String() = {"", "id;x;y;zm;name", "1;0;0;5;A", "1;10;0;6;A", "1;10;10;7;A", "2;20;0;8;B", "2;30;0;9;B", "2;30;10;1;B"}

    ''' <summary>
    ''' A wrong name makes GetMethod return Nothing and fails with NullReferenceException, and an
    ''' exception inside the handler arrives wrapped in TargetInvocationException.
    ''' </summary>
    Private Shared Function Handler(ByVal w As GenerateWizard, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return GetType(GenerateWizard).GetMethod(name, Flags).Invoke(w, args)
    End Function

    ''' <summary>
    ''' Fills page 1 (source, type, close, the output as its dialog returns it), ticks the attributes
    ''' and lets edit change the grid when given, presses Finish and returns the result dialog's text
    ''' ("" when the wizard stayed open) with the class added to the map.
    ''' </summary>
    Private Shared Function Finish(ByVal source As String, ByVal type As Integer, ByVal replace As Boolean, ByVal edit As Action(Of DataGridView), ByRef fc As IFeatureClass) As String
        ' A new application on each call, so the map read after Finish holds only what this run
        ' added.
        ApplicationHost.MxApplication = New ESRI.ArcGIS.ArcMapUI.MxApplication
        Dim result As String = ""
        ' FinishClick shows the result dialog modally and blocks; the timer still ticks inside
        ' that modal loop, and it is the only thing that closes the dialog.
        Using w As New GenerateWizard, t As New Timer With {.Interval = 100}
            w.txtSource.Text = source
            w.TypeCombo.Text = StringTable.GetString(type)
            w.CloseCheck.Checked = True
            Dim pOut As String = IO.Path.Combine(IO.Path.GetDirectoryName(source), "out.shp")
            ' Sets the output target directly instead of through its dialog; classReplace carries
            ' the replace argument.
            GetType(GenerateWizard).GetField("m_pGeoDataset", Flags).SetValue(w, New ApplicationHost.ReplaceTarget With {.fullName = pOut, .classReplace = replace, .locationPath = IO.Path.GetDirectoryName(pOut), .baseName = "out"})
            ' AttachCheck_Click fills FieldGrid from the source file, so edits to the grid have to
            ' come after it.
            If edit IsNot Nothing Then
                w.AttachCheck.Checked = True
                Handler(w, "AttachCheck_Click", w, EventArgs.Empty)
                edit(w.FieldGrid)
            End If
            AddHandler t.Tick, Sub()
                                   Dim d = Application.OpenForms.OfType(Of ResultDialog)().FirstOrDefault(Function(f) f.Modal)
                                   ' In a single-line If, both statements after Then are
                                   ' conditional, so the dialog is closed only when one was found.
                                   If d IsNot Nothing Then result = d.lblText.Text : d.Close()
                               End Sub
            t.Start()
            Handler(w, "MainWizard_FinishClick")
            ' Without a result dialog, the wizard stayed open, and its description text plus the
            ' colour name (for example "Red") is what the test sees.
            If result = "" Then result = w.MainWizard.labDescription.Text & " " & w.MainWizard.labDescription.ForeColor.Name
        End Using
        Dim pMap = CType(ApplicationHost.ArcApplication.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap
        ' Takes layer 0 as the layer this run added; an empty map gives Nothing.
        fc = If(pMap.LayerCount = 0, Nothing, CType(pMap.Layer(0), ESRI.ArcGIS.Carto.IFeatureLayer).FeatureClass)
        Return result
    End Function

    ''' <summary>
    ''' Each row passes a type string number and expects shape type, feature count, HasZ and HasM;
    ''' only the point type yields 6, one feature per data row.
    ''' </summary>
    <Theory>
    <InlineData(8981, "esriGeometryPolyline 2 False False")>
    <InlineData(8814, "esriGeometryPolygon 2 False False")>
    <InlineData(16102, "esriGeometryPoint 6 False False")>
    <InlineData(85519, "esriGeometryMultipoint 2 False False")>
    <InlineData(85459, "esriGeometryPolygon 2 True False")>
    <InlineData(85440, "esriGeometryPolyline 2 False True")>
    Public Sub FinishBuildsTheChosenGeometryFromTheFile(ByVal type As Integer, ByVal expected As String)
        Dim fc As IFeatureClass = Nothing
        Assert.Equal("122590", Finish(Source(Coordinates), type, False, Nothing, fc))
        ' Field 1 is taken as the shape field, after the object ID at 0.
        Dim pDef As IGeometryDef = fc.Fields.Field(1).GeometryDef
        Assert.Equal(expected, String.Join(" ", fc.ShapeType, fc.FeatureCount(Nothing), pDef.HasZ, pDef.HasM))
        If pDef.HasZ Or pDef.HasM Then
            ' The first vertex of feature 0 comes from row "1;0;0;5", so whichever of Z or M is
            ' present must be 5.
            Dim pVertex = CType(fc.GetFeature(0).Shape, ESRI.ArcGIS.Geometry.IPointCollection).Point(0)
            Assert.Equal(5.0, If(pDef.HasZ, pVertex.Z, pVertex.M))
        End If
        ' Feature 1 is id 2's triangle (20,0),(30,0),(30,10): area 10 × 10 / 2 = 50.
        If fc.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then Assert.Equal(50.0, CType(fc.GetFeature(1).Shape, ESRI.ArcGIS.Geometry.IArea).Area)
    End Sub

    <Fact>
    Public Sub GridRowsBecomeFieldsOfTheColumnsInOrder()
        Dim fc As IFeatureClass = Nothing
        ' y's sample has a decimal point, so y is a double of the wizard's default length, which the values outlast.
        Dim src As String = Source(Coordinates.Select(Function(l) l.Replace("1;0;0;5", "1;0;0.5;5")).ToArray())
        ' Renames the fifth row's field to "label" and sets the first row's type cell to string
        ' 56086; the assertion below expects id as SmallInteger.
        Finish(src, 8981, False, Sub(g)
                                                     g(0, 4).Value = "label"
                                                     g(1, 1).Value = StringTable.GetString(56086)
                                                 End Sub, fc)
        ' Skips the object ID and shape fields; Substring(13) strips the 13-character
        ' "esriFieldType" prefix.
        Dim pFields = Enumerable.Range(2, fc.Fields.FieldCount - 2).Select(Function(i) fc.Fields.Field(i).Name & " " & fc.Fields.Field(i).Type.ToString().Substring(13))
        Assert.Equal({"id SmallInteger", "x Double", "y Double", "zm SmallInteger", "label String"}, pFields)
        Dim pSecond As IFeature = fc.GetFeature(1)
        ' Values 2, 3 and 6 are id, x and label of feature 1, which carry the first row of group
        ' 2: 2, 20, B.
        Assert.Equal("2 20 B", String.Join(" ", pSecond.Value(2), pSecond.Value(3), pSecond.Value(6)))
        ' Read back from the .dbf itself: y of each group's first row, 0.5 and 0.0.
        Assert.Equal({0.5, 0.0}, GeoprocessingTests.Column(IO.Path.Combine(IO.Path.GetDirectoryName(src), "out.shp"), "y"))
    End Sub

    <Fact>
    Public Sub AnOutputThatCannotBeReplacedKeepsTheWizardOpen()
        Dim src As String = Source(Coordinates)
        Dim fc As IFeatureClass = Nothing
        ' The first run creates out.shp as a polyline class that the later runs try to replace.
        Finish(src, 8981, False, Nothing, fc)
        Dim pOut As String = IO.Path.Combine(IO.Path.GetDirectoryName(src), "out.shp")
        ' The object initializer sets the read-only attribute on the file at once, so replacing
        ' the class fails.
        Dim pDbf As New IO.FileInfo(IO.Path.ChangeExtension(pOut, ".dbf")) With {.IsReadOnly = True}
        ' The expected text embeds the output path and ends with the label colour, the open-wizard
        ' branch of Finish.
        Assert.Equal("180773" & pOut & "180808 Red", Finish(src, 8814, True, Nothing, fc))
        pDbf.IsReadOnly = False
        ' With the .dbf writable again, the same replacement succeeds and the class becomes a
        ' polygon.
        Assert.Equal("122590", Finish(src, 8814, True, Nothing, fc))
        Assert.Equal(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, fc.ShapeType)
    End Sub

    <Fact>
    Public Sub SeparatorIsFoundPastBlankLinesAndFromEveryLine()
        Using w As New GenerateWizard
            ' Blank lines before the header are skipped; a file of blank lines only gives 87070.
            Assert.Equal("87081", Handler(w, "FileCtl", Source("", "", "a;b;c", "1;2;3")))
            Assert.Equal("87081", Handler(w, "FileCtl", Source("a;b;c")))
            Assert.Equal("87081", Handler(w, "FileCtl", Source("", "a;b;c")))
            Assert.Equal("87070", Handler(w, "FileCtl", Source("", "", "")))
            ' GetFirstLineDC returns "" when no line has content.
            Assert.Equal("", Handler(w, "GetFirstLineDC", Source("", "", ""), ""))
        End Using
    End Sub

    <Fact>
    Public Sub PickListOpensOnTheClickedRowAfterTheGridIsRebuiltWithFewerRows()
        Using w As New GenerateWizard
            ' The form is shown so that OptionsList.Visible reflects what the handlers set.
            w.Show()
            w.txtSource.Text = Source(Coordinates)
            w.AttachCheck.Checked = True
            Handler(w, "AttachCheck_Click", w, EventArgs.Empty)
            ' Opens the pick list on row 4, a row that no longer exists once the grid is rebuilt
            ' with three rows.
            Handler(w, "FieldGrid_CellClick", w.FieldGrid, New DataGridViewCellEventArgs(1, 4))
            Handler(w, "OptionsList_Click", w.OptionsList, EventArgs.Empty)
            ' Another source with fewer columns, and the box checked again.
            w.txtSource.Text = Source("id;x;y", "1;0;0")
            Handler(w, "AttachCheck_Click", w, EventArgs.Empty)
            Assert.Equal(3, w.FieldGrid.RowCount)
            Handler(w, "FieldGrid_CellClick", w.FieldGrid, New DataGridViewCellEventArgs(1, 0))
            Assert.True(w.OptionsList.Visible)
            w.OptionsList.SelectedItem = StringTable.GetString(56086)
            Handler(w, "OptionsList_Click", w.OptionsList, EventArgs.Empty)
            ' The grid stores the string number "56086", not the text chosen in the list.
            Assert.Equal("56086", w.FieldGrid(1, 0).Value)
        End Using
    End Sub

    <Fact>
    Public Sub HeaderNamesAreCutAndDuplicatesCountedWithoutSpaces()
        Dim sp As String = StringTable.GetString(54685)
        Using w As New GenerateWizard
            ' The first two names and the last two names are identical, so the second of each pair
            ' must receive a counter.
            Dim pMap = w.BuildFieldMap(String.Join(";", "abc" & sp & "defghijkl", "abc" & sp & "defghijkl", "a" & sp & "b", "a" & sp & "b").Replace(";", StringTable.GetString(54618)), "1", "87081")
            ' Keys are at most ten characters long, and each repeated name ends in "1".
            Assert.Equal({"abc54621de", "abc546211", "a54621b", "a54621b1"}, pMap.Keys)
            Assert.Equal("220175", pMap("a54621b"))
        End Using
    End Sub
End Class
