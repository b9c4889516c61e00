Namespace App

''' <summary>Output locations of the tools and the field sets their outputs take there.</summary>
Partial Public Module FieldHelper
    ''' <summary>
    ''' Classifies an output location: "" for no path; string 53541 for a dataset in a folder (a
    ''' shapefile); 53651 in a file geodatabase (.gdb); 53743 in a personal geodatabase (.mdb);
    ''' otherwise the folder itself, which does not exist.
    ''' </summary>
    Public Function ValidateOutputFilePaths(ByVal outputPath As String) As String
        If String.IsNullOrEmpty(outputPath) Then Return ""
        Dim pFolder As String = IO.Path.GetDirectoryName(outputPath)
        Select Case IO.Path.GetExtension(pFolder).ToLowerInvariant()
            Case ".gdb" : Return StringTable.GetString(53651)
            Case ".mdb" : Return StringTable.GetString(53743)
        End Select
        If IO.Directory.Exists(pFolder) Then Return StringTable.GetString(53541)
        Return pFolder
    End Function

    ''' <summary>
    ''' True for an output in a geodatabase, isValid then telling whether the geodatabase exists and
    ''' the name is a valid table name (a letter, then letters, digits or _); False for other places.
    ''' </summary>
    Public Function IsFileGeodatabaseFeatureClass(ByVal outputPath As String, ByRef isValid As Boolean) As Boolean
        Dim pKind As String = ValidateOutputFilePaths(outputPath)
        If pKind <> StringTable.GetString(53651) AndAlso pKind <> StringTable.GetString(53743) Then Return False
        isValid = IO.Directory.Exists(IO.Path.GetDirectoryName(outputPath)) AndAlso
            Text.RegularExpressions.Regex.IsMatch(IO.Path.GetFileNameWithoutExtension(outputPath), "^[A-Za-z]\w*$")
        Return True
    End Function

    ''' <summary>The fields as a shapefile holds them: names of 10 characters at most, no blob, raster or GUID fields.</summary>
    Public Function GetFeatureClassFields(ByVal fields As ESRI.ArcGIS.Geodatabase.IFields, ByVal extra As Object) As ESRI.ArcGIS.Geodatabase.IFields
        Return FitFields(fields, 10, True)
    End Function

    ''' <summary>The fields as a geodatabase holds them: names of 64 characters at most.</summary>
    Public Function PrepareFields(ByVal fields As ESRI.ArcGIS.Geodatabase.IFields) As ESRI.ArcGIS.Geodatabase.IFields
        Return FitFields(fields, 64, False)
    End Function

    ''' <summary>The index of the class's field of the name, added with the type when missing (an existing one is kept whatever its type).</summary>
    Public Function EnsureField(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal name As String, ByVal type As ESRI.ArcGIS.Geodatabase.esriFieldType) As Integer
        If fc.FindField(name) < 0 Then fc.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = name, .Type = type})
        Return fc.FindField(name)
    End Function

    ''' <summary>Runs the action on every feature of the class that has a shape and stores what it set.</summary>
    Public Sub UpdateEachFeature(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal action As Action(Of ESRI.ArcGIS.Geodatabase.IFeature))
        Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = fc.Update(Nothing, False)
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = pCursor.NextFeature
        Do While pFeature IsNot Nothing
            If pFeature.Shape IsNot Nothing AndAlso Not pFeature.Shape.IsEmpty Then
                action(pFeature)
                pCursor.UpdateFeature(pFeature)
            End If
            pFeature = pCursor.NextFeature
        Loop
    End Sub

    ''' <summary>Copies of the fields with names cut to the length (kept unique by a number at the end).</summary>
    Private Function FitFields(ByVal fields As ESRI.ArcGIS.Geodatabase.IFields, ByVal maxLength As Integer, ByVal plainTypesOnly As Boolean) As ESRI.ArcGIS.Geodatabase.IFields
        Dim pOut As ESRI.ArcGIS.Geodatabase.IFieldsEdit = New ESRI.ArcGIS.Geodatabase.FieldsClass
        For i As Integer = 0 To fields.FieldCount - 1
            Dim pField As ESRI.ArcGIS.Geodatabase.IFieldEdit = CType(fields.Field(i), ESRI.ArcGIS.esriSystem.IClone).Clone()
            If plainTypesOnly AndAlso pField.Type >= ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeBlob Then Continue For
            Dim pName As String = Left(pField.Name, maxLength)
            Dim n As Integer = 1
            Do While pOut.FindField(pName) >= 0
                pName = Left(pField.Name, maxLength - CStr(n).Length) & CStr(n)
                n += 1
            Loop
            pField.Name = pName
            pOut.AddField(pField)
        Next
        Return pOut
    End Function

    ''' <summary>
    ''' The workspace the output path lies in, opened with the factory of its kind: a file or
    ''' personal geodatabase (53651, 53743), else a folder of shapefiles.
    ''' </summary>
    Public Function OpenOutputWorkspace(ByVal outPath As String) As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pKind As String = ValidateOutputFilePaths(outPath)
        Dim pFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
        If pKind = StringTable.GetString(53651) Then pFactory = New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactory
        If pKind = StringTable.GetString(53743) Then pFactory = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory
        Return pFactory.OpenFromFile(IO.Path.GetDirectoryName(outPath), 0)
    End Function
End Module

End Namespace
