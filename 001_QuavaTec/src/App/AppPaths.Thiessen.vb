Namespace App

Partial Module AppPaths
    ''' <summary>
    ''' Writes the Thiessen polygons of the points the filter selects (all for Nothing) to a new
    ''' polygon class at outPath, the fields as the tool previews them: with allowDuplicates one
    ''' polygon per point carrying its attributes, else one per location with CG_ID, the lowest OID
    ''' there. A maxArea above 0 caps each polygon. Nothing on failure, errorDetail then ": " and why.
    ''' </summary>
    Public Function CreateThiessen(ByVal points As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal filter As ESRI.ArcGIS.Geodatabase.IQueryFilter, ByVal outPath As String, ByVal maxArea As Double, ByVal allowDuplicates As Boolean, ByRef errorDetail As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        ' Every failure below, including the two checks thrown here, ends in the Catch, which
        ' returns Nothing with the reason in errorDetail.
        Try
            If points.ShapeType <> ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Then Throw New ArgumentException("the input is not a point feature class")
            ' Points at the same X and Y are one location; its features stay in OID order.
            Dim pGroups As New Dictionary(Of Tuple(Of Double, Double), List(Of ESRI.ArcGIS.Geodatabase.IFeature))
            ' The cursor is not recycling, so each feature kept in the lists below stays a
            ' separate row object and is not overwritten by the next NextFeature.
            Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = points.Search(filter, False)
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                If pFeature.Shape IsNot Nothing AndAlso Not pFeature.Shape.IsEmpty Then
                    ' The key is the exact X and Y as Doubles, so two points that differ only in
                    ' the last digit are two separate locations with two separate cells.
                    Dim pKey = Tuple.Create(CType(pFeature.Shape, ESRI.ArcGIS.Geometry.IPoint).X, CType(pFeature.Shape, ESRI.ArcGIS.Geometry.IPoint).Y)
                    If Not pGroups.ContainsKey(pKey) Then pGroups(pKey) = New List(Of ESRI.ArcGIS.Geodatabase.IFeature)
                    pGroups(pKey).Add(pFeature)
                End If
                pFeature = pCursor.NextFeature
            Loop
            ' This is reached when the filter selects nothing or every shape is empty. The caller
            ' then gets ": the input holds no point".
            If pGroups.Count = 0 Then Throw New ArgumentException("the input holds no point")

            ' The polygons are clipped to the points' extent enlarged by a tenth of its
            ' larger side (by 1 around a single location).
            Dim pSites As New ESRI.ArcGIS.Geometry.MultipointClass
            ' One site is added per location, in the dictionary's enumeration order. The insert
            ' loop below walks the same dictionary and counts n alongside it.
            For Each pKey In pGroups.Keys
                pSites.AddPoint(New ESRI.ArcGIS.Geometry.PointClass With {.X = pKey.Item1, .Y = pKey.Item2})
            Next
            Dim pFrame As ESRI.ArcGIS.Geometry.IEnvelope = pSites.Envelope
            ' For example, an extent 200 wide and 50 high gets a margin of 20, so 0..200 × 0..50
            ' becomes -20..220 × -20..70. A single location has zero width and height, so it gets
            ' a 2 by 2 frame.
            Dim pMargin As Double = If(Math.Max(pFrame.Width, pFrame.Height) > 0, Math.Max(pFrame.Width, pFrame.Height) / 10, 1)
            pFrame.PutCoords(pFrame.XMin - pMargin, pFrame.YMin - pMargin, pFrame.XMax + pMargin, pFrame.YMax + pMargin)
            ' The n-th region of this collection is taken as the cell of the n-th group. The
            ' pairing depends on the regions following the order in which the sites were added.
            Dim pCells As ESRI.ArcGIS.Geometry.IGeometryCollection = pSites.VoronoiRegions(pFrame)

            Dim pFields As ESRI.ArcGIS.Geodatabase.IFieldsEdit = New ESRI.ArcGIS.Geodatabase.FieldsClass
            pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = "FID", .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID})
            ' The output shape field takes the input's spatial reference, so the cells stay in the
            ' points' coordinates.
            pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = "Shape", .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry,
                .GeometryDef = New ESRI.ArcGIS.Geodatabase.GeometryDefClass With {.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, .SpatialReference = CType(points, ESRI.ArcGIS.Geodatabase.IGeoDataset).SpatialReference}})
            ' The input's attribute fields (all but its OID and shape).
            Dim pCopied As New List(Of Integer)
            For i As Integer = 0 To points.Fields.FieldCount - 1
                If points.Fields.Field(i).Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID AndAlso points.Fields.Field(i).Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry Then pCopied.Add(i)
            Next
            If allowDuplicates Then
                For Each i As Integer In pCopied
                    ' Clones keep each field's name and definition. FindField can then find the
                    ' copy by the input field's name when the values are written.
                    pFields.AddField(CType(points.Fields.Field(i), ESRI.ArcGIS.esriSystem.IClone).Clone)
                Next
            Else
                pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = "CG_ID", .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger})
            End If
            ' The output is always a shapefile, created in outPath's folder and named after its
            ' file name without the extension.
            Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory().OpenFromFile(IO.Path.GetDirectoryName(outPath), 0)
            Dim pOut As ESRI.ArcGIS.Geodatabase.IFeatureClass = pWorkspace.CreateFeatureClass(IO.Path.GetFileNameWithoutExtension(outPath), pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, "Shape", "")

            ' The cursor buffers inserts, so the Flush after the loop is what writes the last
            ' rows.
            pCursor = pOut.Insert(True)
            ' A single buffer is reused. Each insert overwrites its shape per location and its
            ' attributes per feature.
            Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = pOut.CreateFeatureBuffer
            Dim n As Integer = 0
            For Each pGroup In pGroups
                Dim pCell As ESRI.ArcGIS.Geometry.IGeometry = pCells.Geometry(n)
                n += 1
                If maxArea > 0 Then
                    ' The cap is a 64-sided polygon of that area around the location.
                    Dim pCircle As ESRI.ArcGIS.Geometry.IPointCollection = New ESRI.ArcGIS.Geometry.PolygonClass
                    ' Here r = √(maxArea/π). For example, maxArea 314.16 gives r = 10, and the
                    ' 64-gon's area comes to about 313.65, just under the cap.
                    Dim pRadius As Double = Math.Sqrt(maxArea / Math.PI)
                    ' The vertices are 5.625° apart, counterclockwise from due east of the
                    ' location.
                    For k As Integer = 0 To 63
                        pCircle.AddPoint(New ESRI.ArcGIS.Geometry.PointClass With {.X = pGroup.Key.Item1 + pRadius * Math.Cos(k * Math.PI / 32), .Y = pGroup.Key.Item2 + pRadius * Math.Sin(k * Math.PI / 32)})
                    Next
                    ' Only the part of the cell inside the circle is kept. Cells smaller than the
                    ' circle are unchanged.
                    pCell = CType(pCell, ESRI.ArcGIS.Geometry.ITopologicalOperator).Intersect(pCircle, ESRI.ArcGIS.Geometry.esriGeometryDimension.esriGeometry2Dimension)
                End If
                pBuffer.Shape = pCell
                If allowDuplicates Then
                    ' Every feature at a shared location gets the same cell, so duplicates give
                    ' overlapping identical polygons.
                    For Each pFeature In pGroup.Value
                        For Each i As Integer In pCopied
                            pBuffer.Value(pOut.FindField(points.Fields.Field(i).Name)) = pFeature.Value(i)
                        Next
                        pCursor.InsertFeature(pBuffer)
                    Next
                Else
                    ' CG_ID is the OID of the first feature the cursor returned at this location.
                    pBuffer.Value(pOut.FindField("CG_ID")) = pGroup.Value(0).OID
                    pCursor.InsertFeature(pBuffer)
                End If
            Next
            pCursor.Flush()
            Return pOut
        Catch ex As Exception
            ' The leading ": " lets the caller append the reason directly to its own message.
            errorDetail = ": " & ex.Message
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), "Thiessen Polygons", False)
            Return Nothing
        End Try
    End Function
End Module

End Namespace
