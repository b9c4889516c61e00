' Stand-in for the host GIS's API: workspaces, feature classes, features and cursors over
' shapefiles. A workspace is a folder (also for geodatabase paths); a feature class is a shapefile
' in it, read with NetTopologySuite.IO.Esri.Shapefile, held in memory while open and written back
' when a cursor is flushed or runs out, a feature is stored, or a field is added.
Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri
Imports EsriShape = NetTopologySuite.IO.Esri.ShapeType
Imports NetTopologySuite.IO.Esri.Dbf
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>A folder of shapefiles.</summary>
    Public Class ShapefileWorkspace
        Implements IWorkspace, IWorkspace2, IFeatureWorkspace
        Private ReadOnly m_path As String

        Public Sub New(ByVal path As String)
            m_path = path
        End Sub

        Public ReadOnly Property PathName() As String Implements IWorkspace.PathName
            Get
                Return m_path
            End Get
        End Property

        Private Function FileOf(ByVal name As String) As String
            Return IO.Path.Combine(m_path, If(name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase), name, name & ".shp"))
        End Function

        ''' <summary>
        ''' The type argument is ignored in this stub, so any .shp of that name counts, whereas
        ''' ArcObjects also checks the dataset type.
        ''' </summary>
        Public Function NameExists(ByVal type As esriDatasetType, ByVal name As String) As Boolean Implements IWorkspace2.NameExists
            Return File.Exists(FileOf(name))
        End Function

        Public Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Return ShapefileClass.Open(FileOf(name))
        End Function

        Public Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extClsid As UID, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            If NameExists(esriDatasetType.esriDTFeatureClass, name) Then Throw New IOException("The dataset " & name & " already exists.")
            Return ShapefileClass.Create(FileOf(name), fields)
        End Function
    End Class

    ''' <summary>One row: its OID, shape and attribute values (one per field, Nothing for OID and shape).</summary>
    Friend Class ShapeRow
        Public OID As Integer
        Public Shape As IGeometry
        Public Values As New List(Of Object)
    End Class

    ''' <summary>A shapefile: fields FID (OID) and Shape (geometry), then the attribute fields.</summary>
    Public Class ShapefileClass
        Implements IFeatureClass, IGeoDataset, IDataset
        Private Shared ReadOnly Opened As New Dictionary(Of String, ShapefileClass)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly FilePath As String
        Friend ReadOnly Schema As New Fields
        Friend Rows As New List(Of ShapeRow)
        Private m_geometryDef As IGeometryDef
        Private m_stamp As DateTime
        Private m_dirty As Boolean

        Shared Sub New()
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() SaveAll()
        End Sub

        Private Sub New(ByVal path As String)
            FilePath = IO.Path.GetFullPath(path)
        End Sub

        ''' <summary>The open class of a .shp file, read (again) when the file changed on disk.</summary>
        Public Shared Function Open(ByVal path As String) As ShapefileClass
            Dim full As String = IO.Path.GetFullPath(path)
            If Not File.Exists(full) Then Throw New FileNotFoundException("The dataset does not exist: " & full)
            Dim fc As ShapefileClass = Nothing
            If Not Opened.TryGetValue(full, fc) OrElse (Not fc.m_dirty AndAlso File.GetLastWriteTimeUtc(full) <> fc.m_stamp) Then
                fc = New ShapefileClass(full)
                fc.Load()
                Opened(full) = fc
            End If
            Return fc
        End Function

        Friend Shared Function Create(ByVal path As String, ByVal fields As IFields) As ShapefileClass
            Dim fc As New ShapefileClass(path)
            fc.Schema.AddField(New Field With {.Name = "FID", .Type = esriFieldType.esriFieldTypeOID, .Editable = False})
            For i As Integer = 0 To fields.FieldCount - 1
                Dim f As IField = fields.Field(i)
                If f.Type = esriFieldType.esriFieldTypeGeometry Then
                    fc.m_geometryDef = CType(CType(f.GeometryDef, IClone).Clone(), IGeometryDef)
                    fc.Schema.Items.Insert(1, New Field With {.Name = "Shape", .Type = esriFieldType.esriFieldTypeGeometry, .GeometryDef = fc.m_geometryDef})
                ElseIf f.Type <> esriFieldType.esriFieldTypeOID Then
                    fc.AddSchemaField(f)
                End If
            Next
            If fc.m_geometryDef Is Nothing Then Throw New ArgumentException("A feature class needs a geometry field.")
            fc.Save()
            Opened(fc.FilePath) = fc
            Return fc
        End Function

        ''' <summary>Forgets an open class (its files were deleted).</summary>
        Friend Shared Sub Forget(ByVal path As String)
            Opened.Remove(IO.Path.GetFullPath(path))
        End Sub

        Private Shared Sub SaveAll()
            For Each fc As ShapefileClass In Opened.Values
                If fc.m_dirty AndAlso File.Exists(fc.FilePath) Then fc.Save()
            Next
        End Sub

        Private Sub Load()
            Dim kind As EsriShape = Shapefile.GetShapeType(FilePath)
            Dim prj As String = IO.Path.ChangeExtension(FilePath, ".prj")
            m_geometryDef = New GeometryDef With {.GeometryType = HostShapeType(kind), .HasZ = kind.HasZ(), .HasM = kind.HasM(),
                .SpatialReference = Geometry.SpatialReference.FromWkt(If(File.Exists(prj), File.ReadAllText(prj), ""))}
            Schema.AddField(New Field With {.Name = "FID", .Type = esriFieldType.esriFieldTypeOID, .Editable = False})
            Schema.AddField(New Field With {.Name = "Shape", .Type = esriFieldType.esriFieldTypeGeometry, .GeometryDef = m_geometryDef})
            Using reader = Shapefile.OpenRead(FilePath)
                For Each f As DbfField In reader.Fields
                    Schema.AddField(New Field With {.Name = f.Name, .Type = HostFieldType(f), .Length = f.Length, .Precision = f.Length, .Scale = f.NumericScale})
                Next
                While reader.Read()
                    Dim row As New ShapeRow With {.OID = Rows.Count, .Shape = If(reader.Geometry Is Nothing OrElse reader.Geometry.IsEmpty, Nothing, GeometryBridge.FromNts(reader.Geometry, ShapeType))}
                    If row.Shape IsNot Nothing Then row.Shape.SpatialReference = m_geometryDef.SpatialReference
                    row.Values.AddRange({Nothing, Nothing})
                    For Each f As DbfField In reader.Fields
                        row.Values.Add(If(f.Value Is Nothing, DBNull.Value, ToFieldType(f.Value, Schema.Field(row.Values.Count).Type)))
                    Next
                    Rows.Add(row)
                End While
            End Using
            m_stamp = File.GetLastWriteTimeUtc(FilePath)
        End Sub

        ''' <summary>Writes the whole class back to its files.</summary>
        Friend Sub Save()
            Dim dbf As New List(Of DbfField)
            For i As Integer = 2 To Schema.FieldCount - 1
                dbf.Add(DbfFieldOf(Schema.Field(i)))
            Next
            Dim options As New ShapefileWriterOptions(EsriShapeType(), dbf.ToArray())
            If m_geometryDef.SpatialReference IsNot Nothing AndAlso TypeOf m_geometryDef.SpatialReference Is SpatialReference Then
                Dim wkt As String = CType(m_geometryDef.SpatialReference, SpatialReference).Wkt
                If wkt <> "" Then options.Projection = wkt
            End If
            Using writer = Shapefile.OpenWrite(FilePath, options)
                For Each row As ShapeRow In Rows
                    writer.Geometry = If(row.Shape Is Nothing OrElse row.Shape.IsEmpty, Nothing, GeometryBridge.ToNts(row.Shape))
                    For i As Integer = 0 To dbf.Count - 1
                        Dim v As Object = row.Values(i + 2)
                        writer.Fields(i).Value = If(v Is Nothing OrElse TypeOf v Is DBNull, Nothing, DbfValue(v, Schema.Field(i + 2).Type))
                    Next
                    writer.Write()
                Next
            End Using
            m_stamp = File.GetLastWriteTimeUtc(FilePath)
            m_dirty = False
        End Sub

        Friend Sub Changed()
            m_dirty = True
        End Sub

        Friend Sub SaveIfChanged()
            If m_dirty Then Save()
        End Sub

        Private Function EsriShapeType() As EsriShape
            Dim z As Boolean = m_geometryDef.HasZ, m As Boolean = m_geometryDef.HasM
            Select Case m_geometryDef.GeometryType
                Case esriGeometryType.esriGeometryPoint : Return If(z, EsriShape.PointZM, If(m, EsriShape.PointM, EsriShape.Point))
                Case esriGeometryType.esriGeometryMultipoint : Return If(z, EsriShape.MultiPointZM, If(m, EsriShape.MultiPointM, EsriShape.MultiPoint))
                Case esriGeometryType.esriGeometryPolyline : Return If(z, EsriShape.PolyLineZM, If(m, EsriShape.PolyLineM, EsriShape.PolyLine))
                Case esriGeometryType.esriGeometryPolygon : Return If(z, EsriShape.PolygonZM, If(m, EsriShape.PolygonM, EsriShape.Polygon))
            End Select
            Throw New NotSupportedException("A shapefile cannot hold " & m_geometryDef.GeometryType.ToString())
        End Function

        Private Shared Function HostShapeType(ByVal t As EsriShape) As esriGeometryType
            If t.IsPoint() Then Return esriGeometryType.esriGeometryPoint
            If t.IsMultiPoint() Then Return esriGeometryType.esriGeometryMultipoint
            If t.IsPolyLine() Then Return esriGeometryType.esriGeometryPolyline
            If t.IsPolygon() Then Return esriGeometryType.esriGeometryPolygon
            Return esriGeometryType.esriGeometryMultiPatch
        End Function

        Private Shared Function HostFieldType(ByVal f As DbfField) As esriFieldType
            Select Case f.FieldType
                Case DbfType.Character, DbfType.Logical : Return esriFieldType.esriFieldTypeString
                Case DbfType.Date : Return esriFieldType.esriFieldTypeDate
                Case DbfType.Float : Return esriFieldType.esriFieldTypeDouble
                Case Else : Return If(f.NumericScale > 0 OrElse f.Length > 9, esriFieldType.esriFieldTypeDouble, If(f.Length > 4, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSmallInteger))
            End Select
        End Function

        Private Shared Function DbfFieldOf(ByVal f As IField) As DbfField
            Select Case f.Type
                Case esriFieldType.esriFieldTypeSmallInteger : Return New DbfNumericInt32Field(f.Name, 4)
                Case esriFieldType.esriFieldTypeInteger : Return New DbfNumericInt32Field(f.Name, 9)
                Case esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble
                    ' The precision asked for, also with scale 0, up to 19, the widest numeric field a dbf holds; the scale stays below it.
                    Dim width As Integer = Math.Min(f.Precision, 19)
                    Return If(width > 0, New DbfNumericDoubleField(f.Name, width, Math.Max(0, Math.Min(f.Scale, width - 1))), New DbfNumericDoubleField(f.Name))
                Case esriFieldType.esriFieldTypeDate : Return New DbfDateField(f.Name)
                Case Else : Return New DbfCharacterField(f.Name, If(f.Length > 0, Math.Min(f.Length, 254), 50))
            End Select
        End Function

        ''' <summary>A value converted to what a field of the type holds (DBNull for no value).</summary>
        Friend Shared Function ToFieldType(ByVal v As Object, ByVal t As esriFieldType) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Select Case t
                Case esriFieldType.esriFieldTypeSmallInteger : Return CShort(v)
                Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeOID : Return CInt(v)
                Case esriFieldType.esriFieldTypeSingle : Return CSng(v)
                Case esriFieldType.esriFieldTypeDouble : Return CDbl(v)
                Case esriFieldType.esriFieldTypeDate : Return CDate(v)
                Case esriFieldType.esriFieldTypeString : Return CStr(v)
                Case Else : Return v
            End Select
        End Function

        ''' <summary>A value as the dbf field of the type takes it.</summary>
        Private Shared Function DbfValue(ByVal v As Object, ByVal t As esriFieldType) As Object
            Select Case t
                Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger : Return CInt(v)
                Case esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble : Return CDbl(v)
                Case esriFieldType.esriFieldTypeDate : Return CDate(v)
                Case Else : Return CStr(v)
            End Select
        End Function

        Private Sub AddSchemaField(ByVal field As IField)
            Dim f = CType(CType(field, IClone).Clone(), IField)
            If f.Name.Length > 10 Then f.Name = f.Name.Substring(0, 10)
            If Schema.FindField(f.Name) >= 0 Then Throw New ArgumentException("The field " & f.Name & " already exists.")
            Schema.AddField(f)
        End Sub

        Public ReadOnly Property Fields() As IFields Implements IClass.Fields
            Get
                Return Schema
            End Get
        End Property

        Public Function FindField(ByVal name As String) As Integer Implements IClass.FindField
            Return Schema.FindField(name)
        End Function

        Public Sub AddField(ByVal field As IField) Implements IClass.AddField
            AddSchemaField(field)
            For Each row As ShapeRow In Rows
                row.Values.Add(ToFieldType(field.DefaultValue, field.Type))
            Next
            Save()
        End Sub

        Public Sub DeleteField(ByVal field As IField) Implements IClass.DeleteField
            Dim i As Integer = Schema.FindField(field.Name)
            If i < 2 Then Throw New ArgumentException("The field " & field.Name & " cannot be deleted.")
            Schema.Items.RemoveAt(i)
            For Each row As ShapeRow In Rows
                row.Values.RemoveAt(i)
            Next
            Save()
        End Sub

        Public ReadOnly Property ShapeType() As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return m_geometryDef.GeometryType
            End Get
        End Property

        Public ReadOnly Property ShapeFieldName() As String Implements IFeatureClass.ShapeFieldName
            Get
                Return Schema.Field(1).Name
            End Get
        End Property

        Public ReadOnly Property OIDFieldName() As String Implements IFeatureClass.OIDFieldName
            Get
                Return Schema.Field(0).Name
            End Get
        End Property

        Public ReadOnly Property AliasName() As String Implements IFeatureClass.AliasName
            Get
                Return IO.Path.GetFileNameWithoutExtension(FilePath)
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IDataset.Name
            Get
                Return AliasName
            End Get
        End Property

        Public ReadOnly Property Workspace() As IWorkspace Implements IDataset.Workspace
            Get
                Return New ShapefileWorkspace(IO.Path.GetDirectoryName(FilePath))
            End Get
        End Property

        Public ReadOnly Property FeatureType() As esriFeatureType Implements IFeatureClass.FeatureType
            Get
                Return esriFeatureType.esriFTSimple
            End Get
        End Property

        Public ReadOnly Property SpatialReference() As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return m_geometryDef.SpatialReference
            End Get
        End Property

        Public ReadOnly Property Extent() As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim e As New Envelope With {.SpatialReference = SpatialReference}
                For Each row As ShapeRow In Rows.Where(Function(r) r.Shape IsNot Nothing AndAlso Not r.Shape.IsEmpty)
                    Dim re As IEnvelope = row.Shape.Envelope
                    e.Include(re.XMin, re.YMin)
                    e.Include(re.XMax, re.YMax)
                Next
                Dim zs = Rows.Where(Function(r) r.Shape IsNot Nothing).SelectMany(Function(r) CType(r.Shape, GeometryBase).Vertices()).Select(Function(p) p.Z).Where(Function(z) Not Double.IsNaN(z)).ToList()
                If zs.Count > 0 Then e.ZMin = zs.Min() : e.ZMax = zs.Max()
                Return e
            End Get
        End Property

        ''' <summary>The rows the filter selects: its where clause, then its geometry and relation.</summary>
        Friend Function Selected(ByVal filter As IQueryFilter) As List(Of ShapeRow)
            Dim test As Func(Of ShapeRow, Boolean) = RowFilter.Build(filter, Me)
            Return Rows.Where(test).ToList()
        End Function

        Public Function RowCount(ByVal filter As IQueryFilter) As Integer Implements ITable.RowCount
            Return Selected(filter).Count
        End Function

        Public Function FeatureCount(ByVal filter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return Selected(filter).Count
        End Function

        Public Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' Recycling is ignored in this stub. Each NextFeature wraps the class's stored row in
            ' a new Feature, unlike ArcObjects, where a recycling cursor hands back the same
            ' object each time.
            Return New FeatureCursor(Me, Selected(filter))
        End Function

        Public Function Update(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Update
            Return New FeatureCursor(Me, Selected(filter))
        End Function

        Public Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            ' useBuffering is ignored in this stub. Inserted rows stay in memory until a Flush, a
            ' Save from elsewhere, or process exit writes the class, whereas ArcObjects writes
            ' each insert at once when buffering is off.
            Return New FeatureCursor(Me, New List(Of ShapeRow))
        End Function

        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return New Feature(Me, NewRow())
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Dim row As ShapeRow = NewRow()
            row.OID = NextOID()
            Return New Feature(Me, row)
        End Function

        Public Function GetFeature(ByVal oid As Integer) As IFeature Implements IFeatureClass.GetFeature
            Dim row As ShapeRow = Rows.FirstOrDefault(Function(r) r.OID = oid)
            If row Is Nothing Then Throw New ArgumentException("No feature has the OID " & oid)
            Return New Feature(Me, row)
        End Function

        Private Function NewRow() As ShapeRow
            Dim row As New ShapeRow With {.OID = -1}
            For i As Integer = 0 To Schema.FieldCount - 1
                row.Values.Add(If(i < 2, Nothing, ToFieldType(Schema.Field(i).DefaultValue, Schema.Field(i).Type)))
            Next
            Return row
        End Function

        Friend Function NextOID() As Integer
            Return If(Rows.Count = 0, 0, Rows.Max(Function(r) r.OID) + 1)
        End Function

        ''' <summary>Keeps a row's values and shape in the class (a new row is added).</summary>
        Friend Sub Keep(ByVal row As ShapeRow)
            If row.OID < 0 OrElse Not Rows.Contains(row) Then
                If row.OID < 0 Then row.OID = NextOID()
                Rows.Add(row)
            End If
            Changed()
        End Sub
    End Class

    ''' <summary>A row of a shapefile; buffers are rows not yet kept.</summary>
    Friend Class Feature
        Implements IFeature
        Private ReadOnly m_class As ShapefileClass
        Friend ReadOnly Row As ShapeRow

        Public Sub New(ByVal fc As ShapefileClass, ByVal row As ShapeRow)
            m_class = fc
            Me.Row = row
        End Sub

        Public ReadOnly Property Fields() As IFields Implements IRowBuffer.Fields
            Get
                Return m_class.Schema
            End Get
        End Property

        Public Property Value(ByVal index As Integer) As Object Implements IRowBuffer.Value
            Get
                Select Case index
                    Case 0 : Return Row.OID
                    Case 1 : Return Shape
                    Case Else : Return Row.Values(index)
                End Select
            End Get
            Set(ByVal v As Object)
                ' In this stub the setters write straight into the class's in-memory row. Other
                ' cursors therefore see an edit before Store, unlike ArcObjects, where an unstored
                ' edit stays in that feature object.
                If index = 1 Then
                    Shape = CType(v, IGeometry)
                ElseIf index > 1 Then
                    Row.Values(index) = ShapefileClass.ToFieldType(v, m_class.Schema.Field(index).Type)
                End If
            End Set
        End Property

        Public Property Shape() As IGeometry Implements IFeatureBuffer.Shape
            Get
                Return Row.Shape
            End Get
            Set(ByVal g As IGeometry)
                Row.Shape = If(g Is Nothing, Nothing, CType(CType(g, IClone).Clone(), IGeometry))
            End Set
        End Property

        Public ReadOnly Property ShapeCopy() As IGeometry Implements IFeature.ShapeCopy
            Get
                Return If(Row.Shape Is Nothing, Nothing, CType(CType(Row.Shape, IClone).Clone(), IGeometry))
            End Get
        End Property

        Public ReadOnly Property Extent() As IEnvelope Implements IFeature.Extent
            Get
                Return If(Row.Shape Is Nothing, New Envelope, Row.Shape.Envelope)
            End Get
        End Property

        Public ReadOnly Property OID() As Integer Implements IRow.OID
            Get
                Return Row.OID
            End Get
        End Property

        Public ReadOnly Property HasOID() As Boolean Implements IRow.HasOID
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property [Class]() As IFeatureClass Implements IFeature.Class
            Get
                Return m_class
            End Get
        End Property

        Public Sub Store() Implements IRow.Store
            m_class.Keep(Row)
            m_class.Save()
        End Sub

        Public Sub Delete() Implements IRow.Delete
            m_class.Rows.Remove(Row)
            m_class.Save()
        End Sub
    End Class

    ''' <summary>Search, update and insert cursors over the rows selected when it was made.</summary>
    Friend Class FeatureCursor
        Implements IFeatureCursor, ICursor
        Private ReadOnly m_class As ShapefileClass
        Private ReadOnly m_rows As List(Of ShapeRow)
        Private m_next As Integer
        Private m_current As ShapeRow

        Public Sub New(ByVal fc As ShapefileClass, ByVal rows As List(Of ShapeRow))
            m_class = fc
            m_rows = rows
        End Sub

        Public ReadOnly Property Fields() As IFields Implements IFeatureCursor.Fields, ICursor.Fields
            Get
                Return m_class.Schema
            End Get
        End Property

        Public Function FindField(ByVal name As String) As Integer Implements IFeatureCursor.FindField, ICursor.FindField
            Return m_class.FindField(name)
        End Function

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If m_next >= m_rows.Count Then
                m_current = Nothing
                m_class.SaveIfChanged()
                Return Nothing
            End If
            m_current = m_rows(m_next)
            m_next += 1
            Return New Feature(m_class, m_current)
        End Function

        Public Function NextRow() As IRow Implements ICursor.NextRow
            Return NextFeature()
        End Function

        Public Sub UpdateFeature(ByVal feature As IFeature) Implements IFeatureCursor.UpdateFeature
            ' In this stub the row is only marked changed and is written at Flush or when the
            ' cursor runs out. ArcObjects writes the row at this call.
            m_class.Keep(CType(feature, Feature).Row)
        End Sub

        Public Sub DeleteFeature() Implements IFeatureCursor.DeleteFeature
            m_class.Rows.Remove(m_current)
            m_class.Changed()
        End Sub

        Public Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            Dim source As ShapeRow = CType(buffer, Feature).Row
            Dim row As New ShapeRow With {.OID = -1, .Shape = source.Shape, .Values = New List(Of Object)(source.Values)}
            m_class.Keep(row)
            Return row.OID
        End Function

        Public Sub Flush() Implements IFeatureCursor.Flush, ICursor.Flush
            m_class.SaveIfChanged()
        End Sub
    End Class

    ''' <summary>Turns a query filter into a test on rows.</summary>
    Friend Module RowFilter
        ReadOnly Comparison As New Regex("^\s*[""\[]?(\w+)[""\]]?\s*(<>|<=|>=|=|<|>)\s*('(?:[^']|'')*'|[-+\d.eE]+)\s*$")

        Function Build(ByVal filter As IQueryFilter, ByVal fc As ShapefileClass) As Func(Of ShapeRow, Boolean)
            Dim tests As New List(Of Func(Of ShapeRow, Boolean))
            If filter IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(filter.WhereClause) Then
                ' This stub reads only comparisons of one field with a quoted string or a number,
                ' joined by AND. OR, IN, LIKE, IS NULL and parentheses throw here, though
                ' ArcObjects where clauses accept them.
                For Each part As String In Regex.Split(filter.WhereClause, "\s+AND\s+", RegexOptions.IgnoreCase)
                    Dim m As Match = Comparison.Match(part)
                    If Not m.Success Then Throw New ArgumentException("The where clause cannot be read: " & filter.WhereClause)
                    Dim index As Integer = fc.FindField(m.Groups(1).Value)
                    If index < 0 Then Throw New ArgumentException("No field " & m.Groups(1).Value)
                    Dim op As String = m.Groups(2).Value, text As String = m.Groups(3).Value
                    tests.Add(Function(r) Compares(If(index = 0, r.OID, r.Values(index)), op, text))
                Next
            End If
            Dim spatial = TryCast(filter, ISpatialFilter)
            If spatial IsNot Nothing AndAlso spatial.Geometry IsNot Nothing Then
                Dim g = GeometryBridge.ToNts(spatial.Geometry)
                Dim rel As esriSpatialRelEnum = spatial.SpatialRel
                tests.Add(Function(r) r.Shape IsNot Nothing AndAlso Relates(GeometryBridge.ToNts(r.Shape), g, rel))
            End If
            Return Function(r) tests.All(Function(t) t(r))
        End Function

        Private Function Compares(ByVal value As Object, ByVal op As String, ByVal text As String) As Boolean
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return False
            Dim c As Integer
            If text.StartsWith("'") Then
                c = String.Compare(CStr(value), text.Substring(1, text.Length - 2).Replace("''", "'"), StringComparison.Ordinal)
            Else
                c = CDbl(value).CompareTo(Double.Parse(text, Globalization.CultureInfo.InvariantCulture))
            End If
            Select Case op
                Case "=" : Return c = 0
                Case "<>" : Return c <> 0
                Case "<" : Return c < 0
                Case ">" : Return c > 0
                Case "<=" : Return c <= 0
                Case Else : Return c >= 0
            End Select
        End Function

        Private Function Relates(ByVal a As NetTopologySuite.Geometries.Geometry, ByVal b As NetTopologySuite.Geometries.Geometry, ByVal rel As esriSpatialRelEnum) As Boolean
            Select Case rel
                Case esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects : Return a.EnvelopeInternal.Intersects(b.EnvelopeInternal)
                Case esriSpatialRelEnum.esriSpatialRelTouches : Return a.Touches(b)
                Case esriSpatialRelEnum.esriSpatialRelOverlaps : Return a.Overlaps(b)
                Case esriSpatialRelEnum.esriSpatialRelCrosses : Return a.Crosses(b)
                Case esriSpatialRelEnum.esriSpatialRelWithin : Return a.Within(b)
                Case esriSpatialRelEnum.esriSpatialRelContains : Return a.Contains(b)
                ' Relations not listed, such as esriSpatialRelIndexIntersects or
                ' esriSpatialRelRelation, fall back to an exact intersects test in this stub,
                ' whereas ArcObjects handles each one separately.
                Case Else : Return a.Intersects(b)
            End Select
        End Function
    End Module

End Namespace
