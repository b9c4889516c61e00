Namespace App

''' <summary>The schema checks and the copy of the redefine fields tool.</summary>
Partial Public Module FieldHelper
    ''' <summary>The name of the field's type: equal for equal types, and free of digits (so of the separator 53933).</summary>
    Public Function GetFieldTypeName(ByVal field As ESRI.ArcGIS.Geodatabase.IField) As String
        Return [Enum].GetName(GetType(ESRI.ArcGIS.Geodatabase.esriFieldType), field.Type)
    End Function

    ''' <summary>
    ''' True, with the text in errorText, when a feature class exists at the output path and differs
    ''' from the plan (new name -> type, length and scale joined by string 53933): in its geometry
    ''' name, or in a planned field it lacks, holds with another type, length or scale, or that bears
    ''' the geometry field's name. False when no dataset is there.
    ''' </summary>
    Public Function OutputDiffersFromPlan(ByVal outPath As String, ByVal shapeFieldName As String, ByVal geometryName As String, ByVal plan As Dictionary(Of String, String), ByRef errorText As String) As Boolean
        Try
            Dim pUtils As New ESRI.ArcGIS.Geoprocessing.GPUtilities
            Dim pValue As New ESRI.ArcGIS.Geodatabase.DEFeatureClass With {.CatalogPath = outPath}
            If Not pUtils.Exists(pValue) Then Return False
            Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
            pUtils.DecodeFeatureLayer(pValue, pFC, Nothing)
            Dim pDiffers As String = If(ErrorReporter.GetGeometryTypeName(pFC) <> geometryName, geometryName, Nothing)
            For Each pEntry As KeyValuePair(Of String, String) In plan
                If pDiffers IsNot Nothing Then Exit For
                Dim i As Integer = pFC.FindField(pEntry.Key)
                If UCase(pEntry.Key) = UCase(shapeFieldName) OrElse i < 0 OrElse FieldProperties(pFC.Fields.Field(i)) <> pEntry.Value Then pDiffers = pEntry.Key
            Next
            If pDiffers Is Nothing Then Return False
            errorText = outPath & " exists and differs in " & pDiffers
            Return True
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), outPath, False)
            Return False
        End Try
    End Function

    ''' <summary>Type, length (of a text) or precision, and scale, joined by string 53933.</summary>
    Private Function FieldProperties(ByVal field As ESRI.ArcGIS.Geodatabase.IField) As String
        Dim pLength As Integer = If(field.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, field.Length, field.Precision)
        Return GetFieldTypeName(field) & StringTable.GetString(53933) & pLength & StringTable.GetString(53933) & field.Scale
    End Function

    ''' <summary>
    ''' A new feature class at outPath with the input's shape type, spatial reference, Z and M, the
    ''' fields the preview gives the output's kind (GetFeatureClassFields for string 53541, else
    ''' PrepareFields), each field of the map renamed and resized (its value: new name, length or
    ''' precision, scale, joined by string 52233, split from the right), and an Integer field 54859
    ''' holding the source OID. Every feature is copied: texts cut to the new length,
    ''' numbers rounded to the new scale; a number the new precision cannot hold becomes null
    ''' (a precision of 0 sets no limit). Nothing on failure, also when outPath exists.
    ''' </summary>
    Public Function CopyWithRedefinedFields(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal fieldMap As Dictionary(Of String, String)) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pKind As String = ValidateOutputFilePaths(outPath)
            Dim pClone As ESRI.ArcGIS.Geodatabase.IFields = CType(input.Fields, ESRI.ArcGIS.esriSystem.IClone).Clone()
            Dim pFields As ESRI.ArcGIS.Geodatabase.IFieldsEdit = If(pKind = StringTable.GetString(53541), GetFeatureClassFields(pClone, Nothing), PrepareFields(pClone))
            Dim pSeparator As String = StringTable.GetString(52233)
            Dim pSources As New List(Of Integer)
            For i As Integer = 0 To pFields.FieldCount - 1
                Dim pField As ESRI.ArcGIS.Geodatabase.IFieldEdit = pFields.Field(i)
                If Not IsAttribute(pField) Then Continue For
                Dim iSource As Integer = input.FindField(pField.Name)
                pSources.Add(iSource)
                Dim pEntry As String = Nothing
                If iSource < 0 OrElse Not fieldMap.TryGetValue(input.Fields.Field(iSource).Name, pEntry) Then Continue For
                Dim pParts As String() = Split(pEntry, pSeparator)
                Dim n As Integer = pParts.Length
                pField.Name = String.Join(pSeparator, pParts, 0, n - 2)
                If pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString Then
                    pField.Length = CInt(pParts(n - 2))
                ElseIf pField.Type <= ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble Then
                    pField.Precision = CInt(pParts(n - 2))
                    pField.Scale = CInt(pParts(n - 1))
                End If
            Next
            Dim iId As Integer = If(pFields.FindField(StringTable.GetString(54859)) < 0, pSources.Count, -1)
            If iId >= 0 Then
                pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = StringTable.GetString(54859), .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger})
                pSources.Add(-1)
            End If

            Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace = OpenOutputWorkspace(outPath)
            Dim pOut As ESRI.ArcGIS.Geodatabase.IFeatureClass = pWorkspace.CreateFeatureClass(IO.Path.GetFileName(outPath), pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, input.ShapeFieldName, "")

            ' The new class holds the attribute fields in the order given (names it may have cut).
            Dim pTargets As New List(Of Integer)
            For j As Integer = 0 To pOut.Fields.FieldCount - 1
                If IsAttribute(pOut.Fields.Field(j)) Then pTargets.Add(j)
            Next
            Dim pInsert As ESRI.ArcGIS.Geodatabase.IFeatureCursor = pOut.Insert(True)
            Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = pOut.CreateFeatureBuffer()
            Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = input.Search(Nothing, False)
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                pBuffer.Shape = pFeature.ShapeCopy
                For k As Integer = 0 To pSources.Count - 1
                    If k = iId Then
                        pBuffer.Value(pTargets(k)) = pFeature.OID
                    ElseIf pSources(k) >= 0 Then
                        pBuffer.Value(pTargets(k)) = FittedValue(pFeature.Value(pSources(k)), pOut.Fields.Field(pTargets(k)))
                    End If
                Next
                pInsert.InsertFeature(pBuffer)
                pFeature = pCursor.NextFeature
            Loop
            pInsert.Flush()
            Return pOut
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), outPath, False)
            Return Nothing
        End Try
    End Function

    Private Function IsAttribute(ByVal field As ESRI.ArcGIS.Geodatabase.IField) As Boolean
        Return field.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID And field.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry
    End Function

    ''' <summary>The value as the field holds it: a text cut to its length, a number rounded to its scale (null when its precision cannot hold it).</summary>
    Private Function FittedValue(ByVal value As Object, ByVal field As ESRI.ArcGIS.Geodatabase.IField) As Object
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
        If field.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString Then Return Left(CStr(value), field.Length)
        If field.Type > ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble Then Return value
        Dim pNumber As Double = Math.Round(CDbl(value), Math.Min(field.Scale, 15), MidpointRounding.AwayFromZero)
        If field.Precision > 0 AndAlso Math.Abs(pNumber) >= 10 ^ (field.Precision - field.Scale) Then Return DBNull.Value
        Return pNumber
    End Function
End Module

End Namespace
