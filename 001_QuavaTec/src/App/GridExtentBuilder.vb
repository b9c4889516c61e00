Namespace App

''' <summary>
''' The grids of the two grid tools: new feature classes over an extent, made from scratch. The
''' extent's coordinates are taken as they are, in the output's spatial reference (the envelope the
''' tools pass carries no spatial reference of its own).
''' </summary>
Public Module GridExtentBuilder
    ''' <summary>
    ''' A lattice of points over the extent at cellX by cellY, with the fields the point grid tool
    ''' previews: 71238 (geometry), 54859 (Integer), 107318 (Double). Columns and rows are whole
    ''' cells from the lower-left corner, as clsGridParams counts them. The layouts
    ''' of the three grid types: 64397 a point at each cell centre; 74549 the same
    ''' with every second row shifted by half a cell in X; 64626 with every second column shifted by
    ''' half a cell in Y. Points more than half a cell outside the extent are dropped. 54859 numbers
    ''' the points from 1, row by row from the lower left; 107318 is the area each point stands for,
    ''' cellX * cellY. Nothing without an extent, for a zero cell size, or on failure.
    ''' </summary>
    Public Function CreatePointGrid(ByVal outPath As String, ByVal extent As ESRI.ArcGIS.Geometry.IEnvelope, ByVal sr As ESRI.ArcGIS.Geometry.ISpatialReference, ByVal gridType As String, ByVal cellX As Double, ByVal cellY As Double) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        If extent Is Nothing OrElse extent.IsEmpty OrElse cellX <= 0 OrElse cellY <= 0 Then Return Nothing
        Dim pFeatures As New List(Of Object())
        For j As Integer = 0 To CInt(Math.Ceiling(extent.Height / cellY)) - 1
            For i As Integer = 0 To CInt(Math.Ceiling(extent.Width / cellX)) - 1
                Dim x As Double = extent.XMin + (i + If(gridType = StringTable.GetString(74549) AndAlso j Mod 2 = 1, 1, 0.5)) * cellX
                Dim y As Double = extent.YMin + (j + If(gridType = StringTable.GetString(64626) AndAlso i Mod 2 = 1, 1, 0.5)) * cellY
                If x <= extent.XMax + cellX / 2 AndAlso y <= extent.YMax + cellY / 2 Then pFeatures.Add({NewPoint(x, y), pFeatures.Count + 1, cellX * cellY})
            Next
        Next
        Return NewGridClass(outPath, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint, sr, StringTable.GetString(71238),
            {StringTable.GetString(54859), StringTable.GetString(107318)}, {ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble}, pFeatures)
    End Function

    ''' <summary>
    ''' A grid of snap-sized square cells over the extent enlarged by buffer on every side, its
    ''' corners moved outwards to multiples of snap from the origin (0, 0): one square polygon per
    ''' cell for "POLYGON", one point at each cell centre for "POINT". Fields as the vector grid tool
    ''' previews them: Value (SmallInteger) the row and Label (SmallInteger) the column, both from 1
    ''' at the lower left; area (Double) snap². Nothing without an extent, for a zero snap, when the
    ''' buffer turns the extent inside out, for more rows or columns than a SmallInteger holds, or on
    ''' failure.
    ''' </summary>
    Public Function CreateVectorGrid(ByVal outPath As String, ByVal extent As ESRI.ArcGIS.Geometry.IEnvelope, ByVal sr As ESRI.ArcGIS.Geometry.ISpatialReference, ByVal shapeType As String, ByVal snap As Double, ByVal buffer As Double) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        If extent Is Nothing OrElse extent.IsEmpty OrElse snap <= 0 OrElse extent.Width + 2 * buffer < 0 OrElse extent.Height + 2 * buffer < 0 Then Return Nothing
        Dim pLeft As Double = Math.Floor((extent.XMin - buffer) / snap), pBottom As Double = Math.Floor((extent.YMin - buffer) / snap)
        Dim pColumns As Double = Math.Ceiling((extent.XMax + buffer) / snap) - pLeft, pRows As Double = Math.Ceiling((extent.YMax + buffer) / snap) - pBottom
        If pColumns < 1 OrElse pRows < 1 OrElse pColumns > Short.MaxValue OrElse pRows > Short.MaxValue Then Return Nothing
        Dim pIsPoint As Boolean = shapeType = "POINT"
        Dim pFeatures As New List(Of Object())
        For pRow As Integer = 1 To CInt(pRows)
            For pColumn As Integer = 1 To CInt(pColumns)
                Dim x As Double = (pLeft + pColumn - 1) * snap, y As Double = (pBottom + pRow - 1) * snap
                Dim pShape As Object = NewPoint(x + snap / 2, y + snap / 2)
                If Not pIsPoint Then
                    pShape = New ESRI.ArcGIS.Geometry.PolygonClass
                    For Each pCorner As ESRI.ArcGIS.Geometry.IPoint In {NewPoint(x, y), NewPoint(x, y + snap), NewPoint(x + snap, y + snap), NewPoint(x + snap, y)}
                        CType(pShape, ESRI.ArcGIS.Geometry.IPointCollection).AddPoint(pCorner)
                    Next
                End If
                pFeatures.Add({pShape, pRow, pColumn, snap * snap})
            Next
        Next
        Return NewGridClass(outPath, If(pIsPoint, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon), sr, "Shape",
            {"Value", "Label", "area"}, {ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble}, pFeatures)
    End Function

    ''' <summary>
    ''' A new feature class at the path (a shapefile in a folder, a class in a geodatabase) of the
    ''' shape type and spatial reference (an OID, the geometry field, then the fields) holding the
    ''' features (each its shape, then its values of the fields); Nothing on failure.
    ''' </summary>
    Private Function NewGridClass(ByVal outPath As String, ByVal shapeType As ESRI.ArcGIS.Geometry.esriGeometryType, ByVal sr As ESRI.ArcGIS.Geometry.ISpatialReference, ByVal shapeName As String, ByVal names As String(), ByVal types As ESRI.ArcGIS.Geodatabase.esriFieldType(), ByVal features As List(Of Object())) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pFields As ESRI.ArcGIS.Geodatabase.IFieldsEdit = New ESRI.ArcGIS.Geodatabase.FieldsClass
            pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = "OBJECTID", .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID})
            pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = shapeName, .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry,
                .GeometryDef = New ESRI.ArcGIS.Geodatabase.GeometryDefClass With {.GeometryType = shapeType, .SpatialReference = sr}})
            For i As Integer = 0 To names.Length - 1
                pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = names(i), .Type = types(i)})
            Next
            Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace = FieldHelper.OpenOutputWorkspace(outPath)
            Dim pClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = pWorkspace.CreateFeatureClass(IO.Path.GetFileNameWithoutExtension(outPath), pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, shapeName, "")
            Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = pClass.Insert(True)
            Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = pClass.CreateFeatureBuffer()
            For Each pFeature As Object() In features
                pBuffer.Shape = pFeature(0)
                For i As Integer = 1 To pFeature.Length - 1
                    pBuffer.Value(i + 1) = pFeature(i)
                Next
                pCursor.InsertFeature(pBuffer)
            Next
            pCursor.Flush()
            Return pClass
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), outPath, False)
            Return Nothing
        End Try
    End Function

    Private Function NewPoint(ByVal x As Double, ByVal y As Double) As ESRI.ArcGIS.Geometry.IPoint
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = New ESRI.ArcGIS.Geometry.PointClass
        pPoint.PutCoords(x, y)
        Return pPoint
    End Function

End Module

End Namespace
