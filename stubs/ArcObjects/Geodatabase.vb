' Stand-in for the host GIS's API: ESRI.ArcGIS.Geodatabase schema and data access. Fields and
' field sets hold their definitions; workspaces, feature classes, features and cursors are
' implemented over shapefiles in Shapefile.vb.
Imports System.Linq
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>Numbered as the host numbers them: callers compare types with &lt; and &lt;=.</summary>
    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeBlob = 8
        esriFieldTypeRaster = 9
        esriFieldTypeGUID = 10
        esriFieldTypeGlobalID = 11
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
    End Enum

    Public Enum esriDatasetType
        esriDTFeatureClass = 5
        esriDTTable = 10
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelUndefined = 0
        esriSpatialRelIntersects = 1
        esriSpatialRelEnvelopeIntersects = 2
        esriSpatialRelTouches = 5
        esriSpatialRelOverlaps = 6
        esriSpatialRelCrosses = 7
        esriSpatialRelWithin = 8
        esriSpatialRelContains = 9
    End Enum

    Public Interface IGeometryDef
        Property GeometryType() As esriGeometryType
        Property HasZ() As Boolean
        Property HasM() As Boolean
        Property SpatialReference() As ISpatialReference
    End Interface

    Public Interface IGeometryDefEdit
        Inherits IGeometryDef
    End Interface

    Public Class GeometryDef
        Implements IGeometryDefEdit, IClone
        Public Property GeometryType() As esriGeometryType Implements IGeometryDef.GeometryType
        Public Property HasZ() As Boolean Implements IGeometryDef.HasZ
        Public Property HasM() As Boolean Implements IGeometryDef.HasM
        Public Property SpatialReference() As ISpatialReference Implements IGeometryDef.SpatialReference

        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
    End Class

    Public Class GeometryDefClass
        Inherits GeometryDef
    End Class

    Public Interface IField
        Property Name() As String
        Property AliasName() As String
        Property Type() As esriFieldType
        Property Length() As Integer
        Property Precision() As Integer
        Property Scale() As Integer
        Property Editable() As Boolean
        Property IsNullable() As Boolean
        Property DefaultValue() As Object
        Property GeometryDef() As IGeometryDef
    End Interface

    ''' <summary>The setters, also under the spelling with the suffix _2.</summary>
    Public Interface IFieldEdit
        Inherits IField
        ''' <summary>
        ''' Only Name_2 and Type_2 are declared here. The library's IFieldEdit also has setters such
        ''' as Length_2, AliasName_2, IsNullable_2 and GeometryDef_2, so code that sets those
        ''' compiles against the library but not against this stub.
        ''' </summary>
        WriteOnly Property Name_2() As String
        WriteOnly Property Type_2() As esriFieldType
    End Interface

    ''' <summary>A field definition; as a GP value its text is the field's name.</summary>
    Public Class Field
        Implements IFieldEdit, IGPValue, IClone
        Private m_alias As String
        Public Property Name() As String = "" Implements IField.Name
        Public Property Type() As esriFieldType = esriFieldType.esriFieldTypeString Implements IField.Type
        Public Property Length() As Integer Implements IField.Length
        Public Property Precision() As Integer Implements IField.Precision
        Public Property Scale() As Integer Implements IField.Scale
        Public Property Editable() As Boolean = True Implements IField.Editable
        Public Property IsNullable() As Boolean = True Implements IField.IsNullable
        Public Property DefaultValue() As Object Implements IField.DefaultValue
        Public Property GeometryDef() As IGeometryDef Implements IField.GeometryDef

        Public Property AliasName() As String Implements IField.AliasName
            Get
                Return If(String.IsNullOrEmpty(m_alias), Name, m_alias)
            End Get
            Set(ByVal value As String)
                m_alias = value
            End Set
        End Property

        Public WriteOnly Property Name_2() As String Implements IFieldEdit.Name_2
            Set(ByVal value As String)
                Name = value
            End Set
        End Property

        Public WriteOnly Property Type_2() As esriFieldType Implements IFieldEdit.Type_2
            Set(ByVal value As esriFieldType)
                Type = value
            End Set
        End Property

        Public Function Clone() As IClone Implements IClone.Clone
            Dim c = CType(MemberwiseClone(), Field)
            If GeometryDef IsNot Nothing Then c.GeometryDef = CType(CType(GeometryDef, IClone).Clone(), IGeometryDef)
            Return c
        End Function

        Public ReadOnly Property DataType() As IGPDataType Implements IGPValue.DataType
            Get
                Return New FieldType
            End Get
        End Property

        Public Function IsEmpty() As Boolean Implements IGPValue.IsEmpty
            Return Name = ""
        End Function

        Public Function GetAsText() As String Implements IGPValue.GetAsText
            Return Name
        End Function

        Public Function SetAsText(ByVal text As String) As IGPMessage Implements IGPValue.SetAsText
            Name = text
            Return New GPMessage
        End Function

        Public Sub Empty() Implements IGPValue.Empty
            Name = ""
        End Sub
    End Class

    Public Class FieldClass
        Inherits Field
    End Class

    Public Class FieldType
        Implements IGPDataType
        Public ReadOnly Property Name() As String Implements IGPDataType.Name
            Get
                Return "Field"
            End Get
        End Property

        Public Function CreateValue(ByVal text As String) As IGPValue Implements IGPDataType.CreateValue
            Return New Field With {.Name = text}
        End Function
    End Class

    Public Class FieldTypeClass
        Inherits FieldType
    End Class

    Public Interface IFields
        ReadOnly Property FieldCount() As Integer
        ReadOnly Property Field(ByVal index As Integer) As IField
        ''' <summary>The index of the field of that name (any case), -1 when there is none.</summary>
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Inherits IFields
        Sub AddField(ByVal field As IField)
        Sub DeleteField(ByVal field As IField)
    End Interface

    Public Class Fields
        Implements IFieldsEdit, IClone
        Friend ReadOnly Items As New List(Of IField)

        Public ReadOnly Property FieldCount() As Integer Implements IFields.FieldCount
            Get
                Return Items.Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return Items(index)
            End Get
        End Property

        Public Function FindField(ByVal name As String) As Integer Implements IFields.FindField
            Return Items.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub AddField(ByVal field As IField) Implements IFieldsEdit.AddField
            Items.Add(field)
        End Sub

        Public Sub DeleteField(ByVal field As IField) Implements IFieldsEdit.DeleteField
            Items.Remove(field)
        End Sub

        Public Function Clone() As IClone Implements IClone.Clone
            Dim c As New Fields
            c.Items.AddRange(Items.Select(Function(f) CType(CType(f, IClone).Clone(), IField)))
            Return c
        End Function
    End Class

    Public Class FieldsClass
        Inherits Fields
    End Class

    ''' <summary>
    ''' Selects rows by a where clause of comparisons joined by AND: a field name (bare, quoted or in
    ''' brackets), one of = &lt;&gt; &lt; &gt; &lt;= &gt;=, and a number or a 'quoted' text.
    ''' </summary>
    Public Interface IQueryFilter
        Property WhereClause() As String
        Property SubFields() As String
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry() As IGeometry
        Property SpatialRel() As esriSpatialRelEnum
        Property GeometryField() As String
    End Interface

    ''' <summary>
    ''' Because QueryFilter itself implements ISpatialFilter, every QueryFilterClass here can be
    ''' cast to ISpatialFilter and given a geometry. In the library, QueryFilterClass does not
    ''' implement ISpatialFilter, so that cast fails, and only SpatialFilterClass takes a geometry
    ''' and spatial relation.
    ''' </summary>
    Public Class QueryFilter
        Implements ISpatialFilter
        Public Property WhereClause() As String = "" Implements IQueryFilter.WhereClause
        Public Property SubFields() As String = "*" Implements IQueryFilter.SubFields
        Public Property Geometry() As IGeometry Implements ISpatialFilter.Geometry
        Public Property SpatialRel() As esriSpatialRelEnum = esriSpatialRelEnum.esriSpatialRelIntersects Implements ISpatialFilter.SpatialRel
        Public Property GeometryField() As String Implements ISpatialFilter.GeometryField
    End Class

    Public Class QueryFilterClass
        Inherits QueryFilter
    End Class

    Public Class SpatialFilter
        Inherits QueryFilter
    End Class

    Public Class SpatialFilterClass
        Inherits SpatialFilter
    End Class

    Public Interface IDataset
        ReadOnly Property Name() As String
        ReadOnly Property Workspace() As IWorkspace
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property SpatialReference() As ISpatialReference
        ReadOnly Property Extent() As IEnvelope
    End Interface

    Public Interface IClass
        ReadOnly Property Fields() As IFields
        Function FindField(ByVal name As String) As Integer
        ''' <summary>Adds a field to the dataset itself (a shapefile cuts the name to 10 characters).</summary>
        Sub AddField(ByVal field As IField)
        Sub DeleteField(ByVal field As IField)
    End Interface

    Public Interface ITable
        Inherits IClass
        Function RowCount(ByVal filter As IQueryFilter) As Integer
    End Interface

    Public Interface IFeatureClass
        Inherits ITable
        ReadOnly Property ShapeType() As esriGeometryType
        ReadOnly Property ShapeFieldName() As String
        ReadOnly Property OIDFieldName() As String
        ReadOnly Property AliasName() As String
        ReadOnly Property FeatureType() As esriFeatureType
        Function FeatureCount(ByVal filter As IQueryFilter) As Integer
        ''' <summary>The features the filter selects (all for Nothing), in OID order.</summary>
        Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
        ''' <summary>As Search; UpdateFeature and DeleteFeature act on the feature last returned.</summary>
        Function Update(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
        Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor
        Function CreateFeatureBuffer() As IFeatureBuffer
        Function CreateFeature() As IFeature
        Function GetFeature(ByVal oid As Integer) As IFeature
    End Interface

    Public Interface IRowBuffer
        ReadOnly Property Fields() As IFields
        Property Value(ByVal index As Integer) As Object
    End Interface

    Public Interface IFeatureBuffer
        Inherits IRowBuffer
        Property Shape() As IGeometry
    End Interface

    Public Interface IRow
        Inherits IRowBuffer
        ReadOnly Property OID() As Integer
        ReadOnly Property HasOID() As Boolean
        ''' <summary>Writes the row's values and shape back to its dataset.</summary>
        Sub Store()
        Sub Delete()
    End Interface

    Public Interface IFeature
        Inherits IRow, IFeatureBuffer
        ReadOnly Property ShapeCopy() As IGeometry
        ReadOnly Property [Class]() As IFeatureClass
        ReadOnly Property Extent() As IEnvelope
    End Interface

    Public Interface ICursor
        ReadOnly Property Fields() As IFields
        Function FindField(ByVal name As String) As Integer
        Function NextRow() As IRow
        Sub Flush()
    End Interface

    Public Interface IFeatureCursor
        ReadOnly Property Fields() As IFields
        Function FindField(ByVal name As String) As Integer
        ''' <summary>The next feature; Nothing at the end, when pending changes are written back.</summary>
        Function NextFeature() As IFeature
        Sub UpdateFeature(ByVal feature As IFeature)
        Sub DeleteFeature()
        ''' <summary>Adds a feature made from the buffer; returns its OID.</summary>
        Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object
        ''' <summary>Writes the pending changes back to the dataset.</summary>
        Sub Flush()
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName() As String
    End Interface

    Public Interface IWorkspace2
        Function NameExists(ByVal type As esriDatasetType, ByVal name As String) As Boolean
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(ByVal name As String) As IFeatureClass
        ''' <summary>Creates the dataset (a shapefile) from the fields, one of which is the geometry field.</summary>
        Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extClsid As UID, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
    End Interface

End Namespace
