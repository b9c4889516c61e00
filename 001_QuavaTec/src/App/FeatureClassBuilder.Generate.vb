Namespace App

''' <summary>Feature classes built from delimited coordinate files.</summary>
Partial Public Module FeatureClassBuilder
    ''' <summary>
    ''' Creates outFullName (a shapefile; an existing class of that name is replaced) from the text
    ''' file sourceFile and returns it; Nothing on failure or when the file holds no rows. Blank lines
    ''' are skipped, the first line is the header, and columns are split on the separator of
    ''' separatorCode as the wizard's BuildFieldMap splits them (87070: 53933, 87081: 54618, else 62870).
    ''' Column 1 holds the feature id, columns 2 and 3 X and Y,
    ''' column 4 Z (Z types) or M (M types); the rows of one id, in file order, are the vertices of one
    ''' feature, and each row is a feature of a point type. Types: 8981 polyline, 8814 polygon, 16102
    ''' point as elsewhere in the plug-in; 85519 multipoint; 85526, 85421, 85459 point, polyline,
    ''' polygon with Z; 85493, 85440, 85476 the same with M; 85506 multipoint with Z.
    ''' closeGeometries closes each polygon ring that does not end on its first vertex. withAttributes:
    ''' the n-th entry of attributes ("type 53933 length 53933 decimals") is a field holding the n-th
    ''' column of the feature's first row; types 56119 short and 56099 long integer, 56086 double, any
    ''' other text. No spatialRef: the focus map's.
    ''' </summary>
    Public Function FC_CreateAndReplaceCheckExists(ByVal sourceFile As String, ByVal outFullName As String, ByVal shapeType As String, ByVal closeGeometries As Boolean, ByVal withAttributes As Boolean, ByVal attributes As Dictionary(Of String, String), ByVal separatorCode As String, ByVal spatialRef As ESRI.ArcGIS.Geometry.ISpatialReference) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pType As Integer = Array.FindIndex({8981, 8814, 16102, 85519, 85526, 85421, 85459, 85493, 85440, 85476, 85506}, Function(n) StringTable.GetString(n) = shapeType)
            If pType < 0 Then Return Nothing
            ' The geometry of each type: 1 point, 2 multipoint, 3 polyline, 4 polygon.
            Dim pKind As ESRI.ArcGIS.Geometry.esriGeometryType = CType({3, 4, 1, 2, 1, 3, 4, 1, 3, 4, 2}(pType), ESRI.ArcGIS.Geometry.esriGeometryType)
            Dim pHasZ As Boolean = (pType >= 4 And pType <= 6) Or pType = 10
            Dim pHasM As Boolean = pType >= 7 And pType <= 9
            Dim pSeparator As String = StringTable.GetString(If(separatorCode = StringTable.GetString(87070), 53933, If(separatorCode = StringTable.GetString(87081), 54618, 62870)))
            Dim pRows As List(Of String()) = IO.File.ReadAllLines(sourceFile).Where(Function(l) Len(Trim(l)) > 0).Skip(1).Select(Function(l) Split(l, pSeparator)).ToList()
            If pRows.Count = 0 Then Return Nothing
            If spatialRef Is Nothing AndAlso ApplicationHost.ArcApplication IsNot Nothing Then spatialRef = CType(ApplicationHost.ArcApplication.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap.SpatialReference

            Dim pFields As New ESRI.ArcGIS.Geodatabase.FieldsClass
            pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = "Shape", .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry,
                .GeometryDef = New ESRI.ArcGIS.Geodatabase.GeometryDefClass With {.GeometryType = pKind, .HasZ = pHasZ, .HasM = pHasM, .SpatialReference = spatialRef}})
            If Not withAttributes Then attributes = New Dictionary(Of String, String)
            For Each pEntry As KeyValuePair(Of String, String) In attributes
                Dim pSpec As String() = Split(pEntry.Value, StringTable.GetString(53933))
                Dim pFieldType As ESRI.ArcGIS.Geodatabase.esriFieldType = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString
                If pSpec(0) = StringTable.GetString(56119) Then pFieldType = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger
                If pSpec(0) = StringTable.GetString(56099) Then pFieldType = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger
                If pSpec(0) = StringTable.GetString(56086) Then pFieldType = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = pEntry.Key, .Type = pFieldType, .Length = Val(pSpec(1)), .Precision = Val(pSpec(1)), .Scale = Val(pSpec(2))})
            Next

            Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory().OpenFromFile(IO.Path.GetDirectoryName(outFullName), 0)
            Dim pName As String = IO.Path.GetFileNameWithoutExtension(outFullName)
            If CType(pWorkspace, ESRI.ArcGIS.Geodatabase.IWorkspace2).NameExists(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass, pName) Then CType(pWorkspace.OpenFeatureClass(pName), ESRI.ArcGIS.Geodatabase.IDataset).Delete()
            Dim pOut As ESRI.ArcGIS.Geodatabase.IFeatureClass = pWorkspace.CreateFeatureClass(pName, pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, "Shape", "")
            Dim pFirstField As Integer = pOut.Fields.FieldCount - attributes.Count

            Dim pInsert As ESRI.ArcGIS.Geodatabase.IFeatureCursor = pOut.Insert(True)
            Dim pFeatures As IEnumerable(Of String()()) = If(pKind = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint, pRows.Select(Function(r) {r}), pRows.GroupBy(Function(r) r(0)).Select(Function(g) g.ToArray()))
            For Each pFeature As String()() In pFeatures
                Dim pShape As ESRI.ArcGIS.Geometry.IGeometry
                If pKind = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Then
                    pShape = Vertex(pFeature(0), pHasZ, pHasM)
                Else
                    Dim pPart As ESRI.ArcGIS.Geometry.IPointCollection = If(pKind = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint, New ESRI.ArcGIS.Geometry.MultipointClass, If(pKind = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, New ESRI.ArcGIS.Geometry.RingClass, CType(New ESRI.ArcGIS.Geometry.PathClass, ESRI.ArcGIS.Geometry.IPointCollection)))
                    For Each pRow As String() In pFeature
                        pPart.AddPoint(Vertex(pRow, pHasZ, pHasM))
                    Next
                    Dim pFrom As ESRI.ArcGIS.Geometry.IPoint = pPart.Point(0), pTo As ESRI.ArcGIS.Geometry.IPoint = pPart.Point(pPart.PointCount - 1)
                    If closeGeometries AndAlso TypeOf pPart Is ESRI.ArcGIS.Geometry.Ring AndAlso (pFrom.X <> pTo.X OrElse pFrom.Y <> pTo.Y) Then pPart.AddPoint(pFrom)
                    pShape = CType(pPart, ESRI.ArcGIS.Geometry.IGeometry)
                    If pKind <> ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint Then
                        pShape = If(pKind = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, New ESRI.ArcGIS.Geometry.PolygonClass, CType(New ESRI.ArcGIS.Geometry.PolylineClass, ESRI.ArcGIS.Geometry.IGeometry))
                        CType(pShape, ESRI.ArcGIS.Geometry.IGeometryCollection).AddGeometry(CType(pPart, ESRI.ArcGIS.Geometry.IGeometry))
                    End If
                End If
                CType(pShape, ESRI.ArcGIS.Geometry.IZAware).ZAware = pHasZ
                CType(pShape, ESRI.ArcGIS.Geometry.IMAware).MAware = pHasM
                pShape.SpatialReference = spatialRef

                Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = pOut.CreateFeatureBuffer
                pBuffer.Shape = pShape
                For i As Integer = 0 To Math.Min(attributes.Count, pFeature(0).Length) - 1
                    Dim pText As String = Trim(pFeature(0)(i))
                    If pText <> "" AndAlso (IsNumeric(pText) OrElse pOut.Fields.Field(pFirstField + i).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString) Then pBuffer.Value(pFirstField + i) = pText
                Next
                pInsert.InsertFeature(pBuffer)
            Next
            pInsert.Flush()
            Return pOut
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), outFullName, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>The vertex of a row: X and Y from columns 2 and 3, Z or M from column 4.</summary>
    Private Function Vertex(ByVal row As String(), ByVal hasZ As Boolean, ByVal hasM As Boolean) As ESRI.ArcGIS.Geometry.IPoint
        Dim pPoint As New ESRI.ArcGIS.Geometry.PointClass With {.X = CDbl(row(1)), .Y = CDbl(row(2))}
        If hasZ Then pPoint.Z = CDbl(row(3))
        If hasM Then pPoint.M = CDbl(row(3))
        Return pPoint
    End Function
End Module

End Namespace
