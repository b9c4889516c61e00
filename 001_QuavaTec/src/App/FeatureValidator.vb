Namespace App

''' <summary>The measures of the calculate tool, by keyword (string numbers).</summary>
Partial Public Module FeatureValidator
    ''' <summary>
    ''' Adds the keyword's Double fields to the class when missing (the names Validate previews) and
    ''' fills them for every feature. False for a keyword the shape type does not take, or on
    ''' failure. Points: 68686 X and Y, 63510 Z, 68815 M (no value where the point has none).
    ''' Polylines and polygons: 68897 the centre of the extent, 68914 the first vertex, 68929 the
    ''' last vertex (X and Y each), 68940 the length (of a polygon, its perimeter). Polygons: 68953
    ''' the centroid, 68970 a point inside (X and Y each), 68985 the area.
    ''' </summary>
    Public Function AddGeometryFields(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal keyword As String) As Boolean
        Try
            Dim pFields As Integer() = MeasureFields(keyword, fc.ShapeType)
            If pFields Is Nothing Then Return False
            Dim pIndexes As New List(Of Integer)
            For Each n As Integer In pFields
                pIndexes.Add(FieldHelper.EnsureField(fc, StringTable.GetString(n), ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble))
            Next
            FieldHelper.UpdateEachFeature(fc, Sub(pFeature)
                Dim pValues As Double() = Measures(keyword, pFeature.Shape)
                For i As Integer = 0 To pIndexes.Count - 1
                    pFeature.Value(pIndexes(i)) = If(Double.IsNaN(pValues(i)), CObj(DBNull.Value), pValues(i))
                Next
            End Sub)
            Return True
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), keyword, False)
            Return False
        End Try
    End Function

    ''' <summary>The string numbers of the keyword's fields; Nothing when the shape type does not take it.</summary>
    Private Function MeasureFields(ByVal keyword As String, ByVal shapeType As ESRI.ArcGIS.Geometry.esriGeometryType) As Integer()
        Dim isPoint As Boolean = shapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
        Dim isPolygon As Boolean = shapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
        Dim isCurve As Boolean = isPolygon OrElse shapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
        Dim pAllowed As Boolean
        Dim pFields As Integer() = Nothing
        Select Case keyword
            Case StringTable.GetString(68686) : pAllowed = isPoint : pFields = {7774, 7783}
            Case StringTable.GetString(63510) : pAllowed = isPoint : pFields = {69797}
            Case StringTable.GetString(68815) : pAllowed = isPoint : pFields = {69806}
            Case StringTable.GetString(68897) : pAllowed = isCurve : pFields = {69493, 69514}
            Case StringTable.GetString(68914) : pAllowed = isCurve : pFields = {69535, 69554}
            Case StringTable.GetString(68929) : pAllowed = isCurve : pFields = {69573, 69588}
            Case StringTable.GetString(68940) : pAllowed = isCurve : pFields = {69603}
            Case StringTable.GetString(68953) : pAllowed = isPolygon : pFields = {69663, 69684}
            Case StringTable.GetString(68970) : pAllowed = isPolygon : pFields = {69705, 69724}
            Case StringTable.GetString(68985) : pAllowed = isPolygon : pFields = {69743}
        End Select
        Return If(pAllowed, pFields, Nothing)
    End Function

    Private Function Measures(ByVal keyword As String, ByVal shape As ESRI.ArcGIS.Geometry.IGeometry) As Double()
        Select Case keyword
            Case StringTable.GetString(68686) : Return XY(shape)
            Case StringTable.GetString(63510) : Return {CType(shape, ESRI.ArcGIS.Geometry.IPoint).Z}
            Case StringTable.GetString(68815) : Return {CType(shape, ESRI.ArcGIS.Geometry.IPoint).M}
            Case StringTable.GetString(68897)
                Dim pExtent As ESRI.ArcGIS.Geometry.IEnvelope = shape.Envelope
                Return {(pExtent.XMin + pExtent.XMax) / 2, (pExtent.YMin + pExtent.YMax) / 2}
            Case StringTable.GetString(68914) : Return XY(CType(shape, ESRI.ArcGIS.Geometry.ICurve).FromPoint)
            Case StringTable.GetString(68929) : Return XY(CType(shape, ESRI.ArcGIS.Geometry.ICurve).ToPoint)
            Case StringTable.GetString(68940) : Return {CType(shape, ESRI.ArcGIS.Geometry.ICurve).Length}
            Case StringTable.GetString(68953) : Return XY(CType(shape, ESRI.ArcGIS.Geometry.IArea).Centroid)
            Case StringTable.GetString(68970) : Return XY(CType(shape, ESRI.ArcGIS.Geometry.IArea).LabelPoint)
            Case Else : Return {CType(shape, ESRI.ArcGIS.Geometry.IArea).Area}
        End Select
    End Function

    Private Function XY(ByVal p As ESRI.ArcGIS.Geometry.IPoint) As Double()
        Return {p.X, p.Y}
    End Function
End Module

End Namespace
