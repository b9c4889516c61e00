Namespace App

''' <summary>The builders of the dissolve polygons and polygon characteristics tools.</summary>
Public Module DissolveRunner
    ''' <summary>
    ''' Merges the polygons whose dissolve fields hold the same values (null a value of its own, text
    ''' compared ordinal) into one feature each, multipart where the pieces lie apart, in a new class
    ''' at outPath with the schema Validate previews: the input's fields as the output's kind holds
    ''' them, and SymbolNum numbering the groups from 1 in the order they first appear. Every other
    ''' field with a statistic (a My.Resources code) takes it over the group, nulls skipped: SumField
    ''' the sum of numbers, the first value of text or dates; MinField, MaxField the least, greatest
    ''' value; MeanField the mean of numbers; CountField the number of values. A result the output
    ''' field cannot hold is null. Nothing for an input that is no polygon class, a dissolve field
    ''' missing, an existing outPath, or on failure.
    ''' </summary>
    Public Function DissolvePolygons(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal dissolveFields As List(Of String), ByVal statistics As Dictionary(Of String, String)) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pKeys As Integer() = dissolveFields.Select(Function(n) input.FindField(n)).ToArray()
            If input.ShapeType <> ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon OrElse pKeys.Contains(-1) Then Return Nothing
            Dim pKind As String = FieldHelper.ValidateOutputFilePaths(outPath)
            Dim pFields As ESRI.ArcGIS.Geodatabase.IFieldsEdit = If(pKind = StringTable.GetString(53541), FieldHelper.GetFeatureClassFields(input.Fields, Nothing), FieldHelper.PrepareFields(input.Fields))
            Dim pNumbered As Boolean = pFields.FindField("SymbolNum") = -1
            If pNumbered Then pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = "SymbolNum", .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger})

            Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace = FieldHelper.OpenOutputWorkspace(outPath)
            Dim pName As String = IO.Path.GetFileNameWithoutExtension(outPath)
            If CType(pWorkspace, ESRI.ArcGIS.Geodatabase.IWorkspace2).NameExists(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass, pName) Then Return Nothing
            Dim pOut As ESRI.ArcGIS.Geodatabase.IFeatureClass = CType(pWorkspace, ESRI.ArcGIS.Geodatabase.IFeatureWorkspace).CreateFeatureClass(pName, pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, input.ShapeFieldName, "")

            ' The output field of each input field: the normaliser keeps the fields' order and drops
            ' only types a shapefile cannot hold.
            Dim pMap As New Dictionary(Of Integer, Integer)
            For i As Integer = 0 To input.Fields.FieldCount - 1
                If pMap.Count < pFields.FieldCount AndAlso pFields.Field(pMap.Count).Type = input.Fields.Field(i).Type Then pMap(i) = pOut.FindField(pFields.Field(pMap.Count).Name)
            Next

            Dim pGroups As New List(Of List(Of ESRI.ArcGIS.Geodatabase.IFeature))
            Dim pGroupOf As New Dictionary(Of String, Integer)
            Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = input.Search(Nothing, False)
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                Dim pValues As Object() = pKeys.Select(Function(k) pFeature.Value(k)).ToArray()
                Dim pKey As String = String.Concat(pValues.Select(Function(v) If(IsDBNull(v), "|", CStr(v).Length & ":" & CStr(v))))
                If Not pGroupOf.ContainsKey(pKey) Then
                    pGroupOf(pKey) = pGroups.Count
                    pGroups.Add(New List(Of ESRI.ArcGIS.Geodatabase.IFeature))
                End If
                pGroups(pGroupOf(pKey)).Add(pFeature)
                pFeature = pCursor.NextFeature
            Loop

            Dim pInsert As ESRI.ArcGIS.Geodatabase.IFeatureCursor = pOut.Insert(True)
            For g As Integer = 0 To pGroups.Count - 1
                Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = pOut.CreateFeatureBuffer()
                Dim pShape As ESRI.ArcGIS.Geometry.IGeometry = Nothing
                For Each pPart As ESRI.ArcGIS.Geodatabase.IFeature In pGroups(g)
                    If pPart.Shape Is Nothing OrElse pPart.Shape.IsEmpty Then Continue For
                    pShape = If(pShape Is Nothing, pPart.ShapeCopy, CType(pShape, ESRI.ArcGIS.Geometry.ITopologicalOperator).Union(pPart.Shape))
                Next
                pBuffer.Shape = pShape
                For Each i As Integer In pMap.Keys
                    Dim pField As ESRI.ArcGIS.Geodatabase.IField = input.Fields.Field(i)
                    Dim pStatistic As String = Nothing
                    Dim pValue As Object
                    If pMap(i) < 0 OrElse pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry Then Continue For
                    If pKeys.Contains(i) Then
                        pValue = pGroups(g)(0).Value(i)
                    ElseIf statistics.TryGetValue(pField.Name, pStatistic) Then
                        pValue = Statistic(pStatistic, pGroups(g).Select(Function(f) f.Value(i)), pField.Type <= ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)
                    Else
                        Continue For
                    End If
                    Try
                        pBuffer.Value(pMap(i)) = pValue
                    Catch ex As Exception
                        pBuffer.Value(pMap(i)) = DBNull.Value
                    End Try
                Next
                If pNumbered Then pBuffer.Value(pOut.FindField("SymbolNum")) = g + 1
                pInsert.InsertFeature(pBuffer)
            Next
            pInsert.Flush()
            Return pOut
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), outPath, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>The statistic of the values, nulls skipped; DBNull when there is none.</summary>
    Private Function Statistic(ByVal code As String, ByVal values As IEnumerable(Of Object), ByVal numeric As Boolean) As Object
        Dim pValues As List(Of Object) = values.Where(Function(v) v IsNot Nothing AndAlso Not IsDBNull(v)).ToList()
        If code = My.Resources.CountField Then Return pValues.Count
        If pValues.Count = 0 Then Return DBNull.Value
        Select Case code
            Case My.Resources.SumField : Return If(numeric, CObj(pValues.Sum(Function(v) CDbl(v))), pValues(0))
            Case My.Resources.MeanField : Return If(numeric, CObj(pValues.Average(Function(v) CDbl(v))), DBNull.Value)
        End Select
        pValues.Sort(Function(a, b) If(TypeOf a Is String, String.CompareOrdinal(CStr(a), CStr(b)), CType(a, IComparable).CompareTo(b)))
        Select Case code
            Case My.Resources.MinField : Return pValues(0)
            Case My.Resources.MaxField : Return pValues(pValues.Count - 1)
        End Select
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Adds to the polygon class the four Double fields the polygon characteristics tool previews
    ''' (strings 69603, 74762, 98096, 98113; an existing field of the name is kept) and fills them for
    ''' every feature, rounded to precision decimals: the perimeter (as
    ''' FeatureValidator.AddGeometryFields measures keyword 68940), the compactness perimeter / (2 √(π
    ''' area)), 1 for a circle and null without area, the number of vertices (the closing one not
    ''' counted twice) and the number of parts (outer rings). False on failure.
    ''' </summary>
    Public Function AddPolygonCharacteristics(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal precision As Short) As Boolean
        Try
            Dim pIndexes As Integer() = {69603, 74762, 98096, 98113}.Select(Function(n) FieldHelper.EnsureField(fc, StringTable.GetString(n), ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)).ToArray()
            FieldHelper.UpdateEachFeature(fc, Sub(pFeature)
                Dim pShape As ESRI.ArcGIS.Geometry.IPolygon = CType(pFeature.Shape, ESRI.ArcGIS.Geometry.IPolygon)
                Dim pArea As Double = CType(pShape, ESRI.ArcGIS.Geometry.IArea).Area
                Dim pRings As ESRI.ArcGIS.Geometry.IGeometryCollection = CType(pShape, ESRI.ArcGIS.Geometry.IGeometryCollection)
                Dim pVertices As Integer = 0
                For r As Integer = 0 To pRings.GeometryCount - 1
                    pVertices += CType(pRings.Geometry(r), ESRI.ArcGIS.Geometry.IPointCollection).PointCount - If(CType(pRings.Geometry(r), ESRI.ArcGIS.Geometry.ICurve).IsClosed, 1, 0)
                Next
                Dim pValues As Double() = {pShape.Length, If(pArea > 0, pShape.Length / (2 * Math.Sqrt(Math.PI * pArea)), Double.NaN), pVertices, pShape.ExteriorRingCount}
                For i As Integer = 0 To pIndexes.Length - 1
                    pFeature.Value(pIndexes(i)) = If(Double.IsNaN(pValues(i)), CObj(DBNull.Value), Math.Round(pValues(i), precision))
                Next
            End Sub)
            Return True
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), "DissolveRunner.AddPolygonCharacteristics", False)
            Return False
        End Try
    End Function
End Module

End Namespace
