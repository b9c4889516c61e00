Namespace App

''' <summary>Builds new feature classes from the features of another.</summary>
Partial Public Module TableBuilder
    ''' <summary>
    ''' One polyline per group of points (see BuildFromPoints); geometryToken is string 8981.
    ''' </summary>
    Public Function PointToPolyline(ByVal points As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal orderField As String, ByVal partField As String, ByVal geometryToken As String, ByVal zSource As String, ByVal mSource As String, ByVal featureField As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Return BuildFromPoints(points, outPath, orderField, partField, geometryToken, zSource, mSource, featureField)
    End Function

    ''' <summary>
    ''' One polygon per group of points (see BuildFromPoints); geometryToken is string 8814.
    ''' </summary>
    Public Function PointToPolygon(ByVal points As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal orderField As String, ByVal partField As String, ByVal geometryToken As String, ByVal zSource As String, ByVal mSource As String, ByVal featureField As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Return BuildFromPoints(points, outPath, orderField, partField, geometryToken, zSource, mSource, featureField)
    End Function

    ''' <summary>
    ''' Creates outPath (not yet existing) with the fields the tools preview: the input's, fitted to
    ''' the output kind, an OBJECTID, and for polygons PointCount; polylines (token 8981) or polygons
    ''' (8814) with the input's spatial reference, Z-aware when zSource is set, M-aware when mSource
    ''' is. The points are grouped into features by featureField and, inside one, into parts by
    ''' partField (no field: one group); each part is ordered by orderField (numbers by value, text
    ''' ordinal, nulls first, ties by OID). A path needs 2 distinct points, a ring 3; a feature with
    ''' no such part is left out. Z and M come from the field of that name, or from the point itself
    ''' for token 71206. Features are in the order of their first point, with the attributes of their
    ''' first point; PointCount is the number of points in the polygon's rings. Nothing on failure.
    ''' </summary>
    Private Function BuildFromPoints(ByVal points As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal orderField As String, ByVal partField As String, ByVal geometryToken As String, ByVal zSource As String, ByVal mSource As String, ByVal featureField As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pPolygon As Boolean = geometryToken = StringTable.GetString(8814)
            If Not pPolygon AndAlso geometryToken <> StringTable.GetString(8981) Then Return Nothing
            If points.ShapeType <> ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint OrElse orderField = "" Then Return Nothing
            Dim iShape As Integer = points.FindField(points.ShapeFieldName)
            Dim iOrder As Integer = SourceIndex(points, orderField)
            Dim iPart As Integer = SourceIndex(points, partField)
            Dim iFeature As Integer = SourceIndex(points, featureField)
            Dim iZ As Integer = SourceIndex(points, zSource)
            Dim iM As Integer = SourceIndex(points, mSource)

            ' The fields as Validate previews them, the point geometry field turned into the output's.
            Dim pKind As String = FieldHelper.ValidateOutputFilePaths(outPath)
            Dim pInput As ESRI.ArcGIS.Geodatabase.IFields = CType(CType(points.Fields, ESRI.ArcGIS.esriSystem.IClone).Clone(), ESRI.ArcGIS.Geodatabase.IFields)
            Dim pFields As ESRI.ArcGIS.Geodatabase.IFieldsEdit
            If pKind = StringTable.GetString(53541) Then
                pFields = FieldHelper.GetFeatureClassFields(pInput, Nothing)
            ElseIf pKind = StringTable.GetString(53651) Or pKind = StringTable.GetString(53743) Then
                pFields = FieldHelper.PrepareFields(pInput)
            Else
                Return Nothing
            End If
            ' The fitted set keeps the input's fields in order and only leaves some out: each kept
            ' attribute is paired with its input field by walking both sets.
            Dim pCopied As New List(Of KeyValuePair(Of Integer, String))
            Dim i As Integer = 0
            For j As Integer = 0 To pFields.FieldCount - 1
                Do While points.Fields.Field(i).Type <> pFields.Field(j).Type
                    i += 1
                Loop
                If pFields.Field(j).Type < ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID Then pCopied.Add(New KeyValuePair(Of Integer, String)(i, pFields.Field(j).Name))
                i += 1
            Next
            Dim pDef As New ESRI.ArcGIS.Geodatabase.GeometryDefClass With {.HasZ = iZ >= 0, .HasM = iM >= 0, .SpatialReference = CType(points, ESRI.ArcGIS.Geodatabase.IGeoDataset).SpatialReference,
                .GeometryType = If(pPolygon, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline)}
            pFields.Field(pFields.FindField(points.ShapeFieldName)).GeometryDef = pDef
            If pFields.FindField("OBJECTID") = -1 Then pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = "OBJECTID", .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID})
            If pPolygon AndAlso pFields.FindField("PointCount") = -1 Then pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = "PointCount", .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger})

            ' Every point with its keys, ordered once: grouping keeps that order inside each group.
            Dim pRows As New List(Of Object())
            Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = points.Search(Nothing, False)
            Dim pPoint As ESRI.ArcGIS.Geodatabase.IFeature = pCursor.NextFeature
            Do While pPoint IsNot Nothing
                If pPoint.Shape IsNot Nothing AndAlso Not pPoint.Shape.IsEmpty Then pRows.Add({pPoint, pPoint.Value(iOrder), KeyOf(pPoint, iPart), KeyOf(pPoint, iFeature)})
                pPoint = pCursor.NextFeature
            Loop
            pRows.Sort(AddressOf CompareOrder)

            ' An existing output makes CreateFeatureClass fail: it is never overwritten here.
            Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace = FieldHelper.OpenOutputWorkspace(outPath)
            Dim pOut As ESRI.ArcGIS.Geodatabase.IFeatureClass = pWorkspace.CreateFeatureClass(IO.Path.GetFileNameWithoutExtension(outPath), pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, points.ShapeFieldName, "")
            Dim iCount As Integer = pOut.FindField("PointCount")
            Dim pInsert As ESRI.ArcGIS.Geodatabase.IFeatureCursor = pOut.Insert(True)
            Dim pWritten As Integer = 0
            For Each pGroup As IGrouping(Of Object, Object()) In pRows.GroupBy(Function(r) r(3))
                Dim pShape As ESRI.ArcGIS.Geometry.IGeometryCollection = If(pPolygon, New ESRI.ArcGIS.Geometry.PolygonClass, CType(New ESRI.ArcGIS.Geometry.PolylineClass, ESRI.ArcGIS.Geometry.IGeometryCollection))
                Dim pUsed As Integer = 0
                For Each pPart As IGrouping(Of Object, Object()) In pGroup.GroupBy(Function(r) r(2))
                    Dim pVertices As ESRI.ArcGIS.Geometry.IPointCollection = If(pPolygon, New ESRI.ArcGIS.Geometry.RingClass, New ESRI.ArcGIS.Geometry.PathClass)
                    Dim pDistinct As New HashSet(Of KeyValuePair(Of Double, Double))
                    For Each r As Object() In pPart
                        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = r(0)
                        Dim pVertex As ESRI.ArcGIS.Geometry.IPoint = CType(pFeature.ShapeCopy, ESRI.ArcGIS.Geometry.IPoint)
                        pVertex.Z = Ordinate(pFeature, iZ, iShape, pVertex.Z)
                        pVertex.M = Ordinate(pFeature, iM, iShape, pVertex.M)
                        pVertices.AddPoint(pVertex)
                        pDistinct.Add(New KeyValuePair(Of Double, Double)(pVertex.X, pVertex.Y))
                    Next
                    If pDistinct.Count < If(pPolygon, 3, 2) Then Continue For
                    pUsed += pVertices.PointCount
                    If pPolygon Then pVertices.AddPoint(pVertices.Point(0))
                    pShape.AddGeometry(CType(pVertices, ESRI.ArcGIS.Geometry.IGeometry))
                Next
                If pUsed = 0 Then Continue For
                If pPolygon Then CType(pShape, ESRI.ArcGIS.Geometry.ITopologicalOperator).Simplify()
                CType(pShape, ESRI.ArcGIS.Geometry.IZAware).ZAware = pDef.HasZ
                CType(pShape, ESRI.ArcGIS.Geometry.IMAware).MAware = pDef.HasM
                CType(pShape, ESRI.ArcGIS.Geometry.IGeometry).SpatialReference = pDef.SpatialReference

                Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = pOut.CreateFeatureBuffer
                pBuffer.Shape = pShape
                Dim pFirst As ESRI.ArcGIS.Geodatabase.IFeature = pGroup.First()(0)
                For Each pPair As KeyValuePair(Of Integer, String) In pCopied
                    pBuffer.Value(pOut.FindField(pPair.Value)) = pFirst.Value(pPair.Key)
                Next
                If iCount >= 0 Then pBuffer.Value(iCount) = pUsed
                pInsert.InsertFeature(pBuffer)
                pWritten += 1
            Next
            pInsert.Flush()
            If pWritten = 0 Then Return Nothing
            Return pOut
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), outPath, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>-1 for no field (""), the geometry field for token 71206, else the field's index; a name the class lacks throws.</summary>
    Private Function SourceIndex(ByVal points As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal name As String) As Integer
        If name = "" Then Return -1
        If name = StringTable.GetString(71206) Then Return points.FindField(points.ShapeFieldName)
        Dim i As Integer = points.FindField(name)
        If i < 0 Then Throw New ArgumentException(name)
        Return i
    End Function

    Private Function KeyOf(ByVal feature As ESRI.ArcGIS.Geodatabase.IFeature, ByVal index As Integer) As Object
        Return If(index < 0, "", feature.Value(index))
    End Function

    ''' <summary>The Z or M a source gives: the point's own (pointValue) for the geometry field, the field's value (null: NaN), or NaN for none.</summary>
    Private Function Ordinate(ByVal feature As ESRI.ArcGIS.Geodatabase.IFeature, ByVal index As Integer, ByVal shapeIndex As Integer, ByVal pointValue As Double) As Double
        If index = shapeIndex Then Return pointValue
        If index < 0 OrElse IsDBNull(feature.Value(index)) Then Return Double.NaN
        Return CDbl(feature.Value(index))
    End Function

    ''' <summary>By the order value (nulls first, text ordinal, numbers by value), then by OID.</summary>
    Private Function CompareOrder(ByVal a As Object(), ByVal b As Object()) As Integer
        Dim c As Integer
        If IsDBNull(a(1)) OrElse IsDBNull(b(1)) Then
            c = IsDBNull(b(1)).CompareTo(IsDBNull(a(1)))
        ElseIf TypeOf a(1) Is String Then
            c = String.CompareOrdinal(CStr(a(1)), CStr(b(1)))
        Else
            c = CDbl(a(1)).CompareTo(CDbl(b(1)))
        End If
        If c = 0 Then c = CType(a(0), ESRI.ArcGIS.Geodatabase.IFeature).OID.CompareTo(CType(b(0), ESRI.ArcGIS.Geodatabase.IFeature).OID)
        Return c
    End Function
End Module

End Namespace
