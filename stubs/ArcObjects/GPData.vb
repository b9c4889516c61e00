' Stand-in for the host GIS's API: the geoprocessing values, messages and data elements that live in
' ESRI.ArcGIS.Geodatabase. A value is set and read as text; a dataset value's text is its path.
Imports System.IO
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Interface IGPDataType
        ReadOnly Property Name() As String
        ''' <summary>A new value of this type holding the text.</summary>
        Function CreateValue(ByVal text As String) As IGPValue
    End Interface

    Public Interface IGPValue
        ReadOnly Property DataType() As IGPDataType
        Function IsEmpty() As Boolean
        Function GetAsText() As String
        ''' <summary>Sets the value from text; the message is an error when the text does not fit.</summary>
        Function SetAsText(ByVal text As String) As IGPMessage
        Sub Empty()
    End Interface

    ''' <summary>A model variable; values reach tools unpacked here, so nothing implements it.</summary>
    Public Interface IGPVariable
        Property Value() As IGPValue
    End Interface

    Public Interface IGPDomain
        ''' <summary>An empty message when the value belongs to the domain, else an error message.</summary>
        Function MemberOf(ByVal value As IGPValue) As IGPMessage
    End Interface

    Public Interface IGPCodedValueDomain
        Inherits IGPDomain
        Sub AddStringCode(ByVal code As String, ByVal name As String)
        ReadOnly Property CodeCount() As Integer
    End Interface

    Public Enum esriGPMessageType
        esriGPMessageTypeEmpty = 0
        esriGPMessageTypeInformative = 1
        esriGPMessageTypeWarning = 2
        esriGPMessageTypeError = 3
    End Enum

    Public Interface IGPMessage
        Property Type() As esriGPMessageType
        Property ErrorCode() As Integer
        Property Description() As String
        ReadOnly Property IsError() As Boolean
        ReadOnly Property IsWarning() As Boolean
    End Interface

    Public Class GPMessage
        Implements IGPMessage
        Public Property Type() As esriGPMessageType Implements IGPMessage.Type
        Public Property ErrorCode() As Integer Implements IGPMessage.ErrorCode
        Public Property Description() As String = "" Implements IGPMessage.Description

        Public ReadOnly Property IsError() As Boolean Implements IGPMessage.IsError
            Get
                Return Type = esriGPMessageType.esriGPMessageTypeError
            End Get
        End Property

        Public ReadOnly Property IsWarning() As Boolean Implements IGPMessage.IsWarning
            Get
                Return Type = esriGPMessageType.esriGPMessageTypeWarning
            End Get
        End Property

        Friend Shared Function Failure(ByVal text As String) As GPMessage
            Return New GPMessage With {.Type = esriGPMessageType.esriGPMessageTypeError, .Description = text}
        End Function
    End Class

    Public Class GPMessageClass
        Inherits GPMessage
    End Class

    ''' <summary>
    ''' The messages of a validation (one per parameter, by index) or of a run (in the order added).
    ''' </summary>
    Public Interface IGPMessages
        ReadOnly Property Count() As Integer
        Function GetMessage(ByVal index As Integer) As IGPMessage
        Sub Add(ByVal message As IGPMessage)
        Sub AddMessage(ByVal text As String)
        Sub AddWarning(ByVal text As String)
        Sub AddError(ByVal errorCode As Integer, ByVal text As String)
        Sub ReplaceMessage(ByVal index As Integer, ByVal text As String)
        Sub ReplaceWarning(ByVal index As Integer, ByVal text As String)
        Sub ReplaceError(ByVal index As Integer, ByVal errorCode As Integer, ByVal text As String)
        ReadOnly Property MaxSeverity() As esriGPMessageType
    End Interface

    Public Class GPMessages
        Implements IGPMessages
        Private ReadOnly m_items As New List(Of IGPMessage)

        Public ReadOnly Property Count() As Integer Implements IGPMessages.Count
            Get
                Return m_items.Count
            End Get
        End Property

        Public Function GetMessage(ByVal index As Integer) As IGPMessage Implements IGPMessages.GetMessage
            Return m_items(index)
        End Function

        Public Sub Add(ByVal message As IGPMessage) Implements IGPMessages.Add
            m_items.Add(message)
        End Sub

        Public Sub AddMessage(ByVal text As String) Implements IGPMessages.AddMessage
            Add(New GPMessage With {.Type = esriGPMessageType.esriGPMessageTypeInformative, .Description = text})
        End Sub

        Public Sub AddWarning(ByVal text As String) Implements IGPMessages.AddWarning
            Add(New GPMessage With {.Type = esriGPMessageType.esriGPMessageTypeWarning, .Description = text})
        End Sub

        Public Sub AddError(ByVal errorCode As Integer, ByVal text As String) Implements IGPMessages.AddError
            Add(New GPMessage With {.Type = esriGPMessageType.esriGPMessageTypeError, .ErrorCode = errorCode, .Description = text})
        End Sub

        Public Sub ReplaceMessage(ByVal index As Integer, ByVal text As String) Implements IGPMessages.ReplaceMessage
            m_items(index) = New GPMessage With {.Type = If(text = "", esriGPMessageType.esriGPMessageTypeEmpty, esriGPMessageType.esriGPMessageTypeInformative), .Description = text}
        End Sub

        Public Sub ReplaceWarning(ByVal index As Integer, ByVal text As String) Implements IGPMessages.ReplaceWarning
            m_items(index) = New GPMessage With {.Type = esriGPMessageType.esriGPMessageTypeWarning, .Description = text}
        End Sub

        Public Sub ReplaceError(ByVal index As Integer, ByVal errorCode As Integer, ByVal text As String) Implements IGPMessages.ReplaceError
            m_items(index) = New GPMessage With {.Type = esriGPMessageType.esriGPMessageTypeError, .ErrorCode = errorCode, .Description = text}
        End Sub

        Public ReadOnly Property MaxSeverity() As esriGPMessageType Implements IGPMessages.MaxSeverity
            Get
                Dim worst As esriGPMessageType = esriGPMessageType.esriGPMessageTypeEmpty
                For Each m As IGPMessage In m_items
                    If m.Type > worst Then worst = m.Type
                Next
                Return worst
            End Get
        End Property
    End Class

    Public Class GPMessagesClass
        Inherits GPMessages
    End Class

    Public Interface IDataElement
        Property CatalogPath() As String
        ReadOnly Property Name() As String
    End Interface

    Public Interface IDETable
        Inherits IDataElement
        ''' <summary>The schema; for an existing dataset, read from it the first time it is asked.</summary>
        Property Fields() As IFields
    End Interface

    Public Interface IDEGeoDataset
        Property SpatialReference() As ISpatialReference
        Property Extent() As IEnvelope
    End Interface

    Public Interface IDEFeatureClass
        Inherits IDETable, IDEGeoDataset
        Property ShapeType() As esriGeometryType
        Property ShapeFieldName() As String
        Property HasZ() As Boolean
        Property HasM() As Boolean
    End Interface

    ''' <summary>
    ''' A feature class described by path: its schema is read from the shapefile when one exists
    ''' there, and stays with the element (edits of Fields are kept, clones copy it).
    ''' </summary>
    Public Class DEFeatureClass
        Implements IDEFeatureClass, IGPValue, IClone
        Private m_path As String = ""
        Private m_fields As IFields
        Private m_shapeType As esriGeometryType
        Private m_shapeFieldName As String = "Shape"
        Private m_hasZ, m_hasM As Boolean
        Private m_sr As ISpatialReference
        Private m_extent As IEnvelope

        ''' <summary>The .shp file a dataset path names (a path without extension gets .shp).</summary>
        Public Shared Function ShapefileOf(ByVal path As String) As String
            If String.IsNullOrEmpty(path) Then Return ""
            Return If(path.EndsWith(".shp", StringComparison.OrdinalIgnoreCase), path, path & ".shp")
        End Function

        Public Property CatalogPath() As String Implements IDataElement.CatalogPath
            Get
                Return m_path
            End Get
            Set(ByVal value As String)
                m_path = If(value, "")
                m_fields = Nothing
            End Set
        End Property

        Public ReadOnly Property Name() As String Implements IDataElement.Name
            Get
                Return Path.GetFileNameWithoutExtension(m_path)
            End Get
        End Property

        ''' <summary>Reads the described dataset's schema once, when there is one and none is held.</summary>
        Private Sub Describe()
            If m_fields IsNot Nothing Then Return
            m_fields = New Fields
            If Not File.Exists(ShapefileOf(m_path)) Then Return
            Dim fc As ShapefileClass = ShapefileClass.Open(ShapefileOf(m_path))
            m_fields = CType(CType(fc.Fields, IClone).Clone(), IFields)
            m_shapeType = fc.ShapeType
            m_shapeFieldName = fc.ShapeFieldName
            Dim def As IGeometryDef = fc.Fields.Field(fc.FindField(fc.ShapeFieldName)).GeometryDef
            m_hasZ = def.HasZ : m_hasM = def.HasM
            m_sr = fc.SpatialReference
            m_extent = fc.Extent
        End Sub

        Public Property Fields() As IFields Implements IDETable.Fields
            Get
                Describe()
                Return m_fields
            End Get
            Set(ByVal value As IFields)
                Describe()
                m_fields = value
            End Set
        End Property

        Public Property ShapeType() As esriGeometryType Implements IDEFeatureClass.ShapeType
            Get
                Describe()
                Return m_shapeType
            End Get
            Set(ByVal value As esriGeometryType)
                Describe()
                m_shapeType = value
            End Set
        End Property

        Public Property ShapeFieldName() As String Implements IDEFeatureClass.ShapeFieldName
            Get
                Describe()
                Return m_shapeFieldName
            End Get
            Set(ByVal value As String)
                Describe()
                m_shapeFieldName = value
            End Set
        End Property

        Public Property HasZ() As Boolean Implements IDEFeatureClass.HasZ
            Get
                Describe()
                Return m_hasZ
            End Get
            Set(ByVal value As Boolean)
                Describe()
                m_hasZ = value
            End Set
        End Property

        Public Property HasM() As Boolean Implements IDEFeatureClass.HasM
            Get
                Describe()
                Return m_hasM
            End Get
            Set(ByVal value As Boolean)
                Describe()
                m_hasM = value
            End Set
        End Property

        Public Property SpatialReference() As ISpatialReference Implements IDEGeoDataset.SpatialReference
            Get
                Describe()
                Return m_sr
            End Get
            Set(ByVal value As ISpatialReference)
                Describe()
                m_sr = value
            End Set
        End Property

        Public Property Extent() As IEnvelope Implements IDEGeoDataset.Extent
            Get
                Describe()
                Return m_extent
            End Get
            Set(ByVal value As IEnvelope)
                Describe()
                m_extent = value
            End Set
        End Property

        Public Function Clone() As IClone Implements IClone.Clone
            Describe()
            Dim c = CType(MemberwiseClone(), DEFeatureClass)
            c.m_fields = CType(CType(m_fields, IClone).Clone(), IFields)
            Return c
        End Function

        Public ReadOnly Property DataType() As IGPDataType Implements IGPValue.DataType
            Get
                Return New DEFeatureClassType
            End Get
        End Property

        Public Function IsEmpty() As Boolean Implements IGPValue.IsEmpty
            Return m_path = ""
        End Function

        Public Function GetAsText() As String Implements IGPValue.GetAsText
            Return m_path
        End Function

        Public Function SetAsText(ByVal text As String) As IGPMessage Implements IGPValue.SetAsText
            CatalogPath = text
            Return New GPMessage
        End Function

        Public Sub Empty() Implements IGPValue.Empty
            CatalogPath = ""
        End Sub
    End Class

    Public Class DEFeatureClassClass
        Inherits DEFeatureClass
    End Class

    Public Class DEFeatureClassType
        Implements IGPDataType
        Public ReadOnly Property Name() As String Implements IGPDataType.Name
            Get
                Return "DEFeatureClass"
            End Get
        End Property

        Public Function CreateValue(ByVal text As String) As IGPValue Implements IGPDataType.CreateValue
            Dim v As New DEFeatureClass
            v.SetAsText(text)
            Return v
        End Function
    End Class

    Public Class DEFeatureClassTypeClass
        Inherits DEFeatureClassType
    End Class

End Namespace
