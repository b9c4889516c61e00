' Stand-in for the host GIS's API: the geoprocessing value and data-type classes of
' ESRI.ArcGIS.Geoprocessing. Each value is set from and read as text; an unset value is empty.
Imports System.Linq
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geoprocessing

    Public Interface IGPString
        Property Value() As String
    End Interface

    Public Interface IGPDouble
        Property Value() As Double
    End Interface

    Public Interface IGPLong
        Property Value() As Integer
    End Interface

    Public Interface IGPBoolean
        Property Value() As Boolean
    End Interface

    Public Interface IGPEnvelope
        Property Extent() As IEnvelope
    End Interface

    Public Interface IGPSpatialReference
        Property SpatialReference() As ISpatialReference
    End Interface

    ''' <summary>A value held as its text; the kinds below read the text as what they hold.</summary>
    Public MustInherit Class GPTextValue
        Implements IGPValue, IClone
        Protected Text As String = ""

        Public MustOverride ReadOnly Property DataType() As IGPDataType Implements IGPValue.DataType

        ''' <summary>An error text when the text cannot be this kind of value, else "".</summary>
        Protected Overridable Function Check(ByVal text As String) As String
            Return ""
        End Function

        Public Overridable Function IsEmpty() As Boolean Implements IGPValue.IsEmpty
            Return Text = ""
        End Function

        Public Overridable Function GetAsText() As String Implements IGPValue.GetAsText
            Return Text
        End Function

        Public Overridable Function SetAsText(ByVal text As String) As IGPMessage Implements IGPValue.SetAsText
            Dim problem As String = If(text = "", "", Check(text))
            If problem <> "" Then Return New GPMessage With {.Type = esriGPMessageType.esriGPMessageTypeError, .Description = problem}
            Me.Text = If(text, "")
            Return New GPMessage
        End Function

        Public Sub Empty() Implements IGPValue.Empty
            SetAsText("")
        End Sub

        Public Overridable Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
    End Class

    Public Class GPString
        Inherits GPTextValue
        Implements IGPString

        Public Property Value() As String Implements IGPString.Value
            Get
                Return Text
            End Get
            Set(ByVal v As String)
                Text = If(v, "")
            End Set
        End Property

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Return New GPStringType
            End Get
        End Property
    End Class

    Public Class GPStringClass
        Inherits GPString
    End Class

    Public Class GPDouble
        Inherits GPTextValue
        Implements IGPDouble

        Protected Overrides Function Check(ByVal text As String) As String
            Dim d As Double
            Return If(Double.TryParse(text, d), "", text & " is not a number.")
        End Function

        Public Property Value() As Double Implements IGPDouble.Value
            Get
                Return If(Text = "", 0, Double.Parse(Text))
            End Get
            Set(ByVal v As Double)
                Text = v.ToString()
            End Set
        End Property

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Return New GPDoubleType
            End Get
        End Property
    End Class

    Public Class GPDoubleClass
        Inherits GPDouble
    End Class

    Public Class GPLong
        Inherits GPTextValue
        Implements IGPLong

        Protected Overrides Function Check(ByVal text As String) As String
            Dim n As Integer
            Return If(Integer.TryParse(text, n), "", text & " is not a whole number.")
        End Function

        Public Property Value() As Integer Implements IGPLong.Value
            Get
                Return If(Text = "", 0, Integer.Parse(Text))
            End Get
            Set(ByVal v As Integer)
                Text = v.ToString()
            End Set
        End Property

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Return New GPLongType
            End Get
        End Property
    End Class

    Public Class GPLongClass
        Inherits GPLong
    End Class

    ''' <summary>True or false (also 1 or 0); unset reads False.</summary>
    Public Class GPBoolean
        Inherits GPTextValue
        Implements IGPBoolean

        Protected Overrides Function Check(ByVal text As String) As String
            Dim b As Boolean
            Return If(Boolean.TryParse(text, b) OrElse text = "1" OrElse text = "0", "", text & " is neither true nor false.")
        End Function

        Public Property Value() As Boolean Implements IGPBoolean.Value
            Get
                Return Text = "1" OrElse String.Equals(Text, "true", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(ByVal v As Boolean)
                Text = If(v, "true", "false")
            End Set
        End Property

        Public Overrides Function GetAsText() As String
            Return If(Value, "true", "false")
        End Function

        Public Overrides Function IsEmpty() As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Return New GPBooleanType
            End Get
        End Property
    End Class

    Public Class GPBooleanClass
        Inherits GPBoolean
    End Class

    ''' <summary>An extent, as text "xmin ymin xmax ymax".</summary>
    Public Class GPEnvelope
        Inherits GPTextValue
        Implements IGPEnvelope

        Protected Overrides Function Check(ByVal text As String) As String
            Dim d As Double
            Dim parts = text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Return If(parts.Length = 4 AndAlso parts.All(Function(p) Double.TryParse(p, d)), "", text & " is not an extent (xmin ymin xmax ymax).")
        End Function

        Public Property Extent() As IEnvelope Implements IGPEnvelope.Extent
            Get
                If Text = "" Then Return Nothing
                Dim c = Text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf Double.Parse).ToArray()
                Dim e As New Envelope
                e.PutCoords(c(0), c(1), c(2), c(3))
                Return e
            End Get
            Set(ByVal e As IEnvelope)
                Text = If(e Is Nothing OrElse e.IsEmpty, "", String.Join(" ", e.XMin, e.YMin, e.XMax, e.YMax))
            End Set
        End Property

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Return New GPEnvelopeType
            End Get
        End Property
    End Class

    Public Class GPEnvelopeClass
        Inherits GPEnvelope
    End Class

    ''' <summary>A spatial reference, as its well-known text.</summary>
    Public Class GPSpatialReference
        Inherits GPTextValue
        Implements IGPSpatialReference

        Public Property SpatialReference() As ISpatialReference Implements IGPSpatialReference.SpatialReference
            Get
                Return If(Text = "", Nothing, Geometry.SpatialReference.FromWkt(Text))
            End Get
            Set(ByVal sr As ISpatialReference)
                Text = If(TypeOf sr Is Geometry.SpatialReference, CType(sr, Geometry.SpatialReference).Wkt, "")
            End Set
        End Property

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Return New GPSpatialReferenceType
            End Get
        End Property
    End Class

    Public Class GPSpatialReferenceClass
        Inherits GPSpatialReference
    End Class

    ''' <summary>A feature layer, named by the path of its feature class; its data element holds the schema.</summary>
    Public Class GPFeatureLayer
        Inherits GPTextValue
        Public Property DataElement() As New DEFeatureClass

        Public Overrides Function IsEmpty() As Boolean
            Return DataElement.IsEmpty()
        End Function

        Public Overrides Function GetAsText() As String
            Return DataElement.GetAsText()
        End Function

        Public Overrides Function SetAsText(ByVal text As String) As IGPMessage
            Return DataElement.SetAsText(text)
        End Function

        Public Overrides Function Clone() As IClone
            Return New GPFeatureLayer With {.DataElement = CType(DataElement.Clone(), DEFeatureClass)}
        End Function

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Return New GPFeatureLayerType
            End Get
        End Property
    End Class

    Public Class GPFeatureLayerClass
        Inherits GPFeatureLayer
    End Class

    Public Interface IGPValueTable
        Sub AddDataType(ByVal type As IGPDataType)
        ReadOnly Property RecordCount() As Integer
        Function GetValue(ByVal record As Integer, ByVal column As Integer) As IGPValue
        Sub SetValue(ByVal record As Integer, ByVal column As Integer, ByVal value As IGPValue)
        Sub RemoveRecord(ByVal record As Integer)
    End Interface

    ''' <summary>
    ''' Rows of values, one column per data type added. As text: rows split by ";", columns by
    ''' spaces ('quoted' text may hold spaces); a missing cell is an empty value.
    ''' </summary>
    Public Class GPValueTable
        Inherits GPTextValue
        Implements IGPValueTable
        Private m_types As New List(Of IGPDataType)
        Private m_rows As New List(Of IGPValue())

        Public Sub AddDataType(ByVal type As IGPDataType) Implements IGPValueTable.AddDataType
            m_types.Add(type)
        End Sub

        Public ReadOnly Property RecordCount() As Integer Implements IGPValueTable.RecordCount
            Get
                Return m_rows.Count
            End Get
        End Property

        Public Function GetValue(ByVal record As Integer, ByVal column As Integer) As IGPValue Implements IGPValueTable.GetValue
            Return m_rows(record)(column)
        End Function

        Public Sub SetValue(ByVal record As Integer, ByVal column As Integer, ByVal value As IGPValue) Implements IGPValueTable.SetValue
            m_rows(record)(column) = value
        End Sub

        Public Sub RemoveRecord(ByVal record As Integer) Implements IGPValueTable.RemoveRecord
            m_rows.RemoveAt(record)
        End Sub

        Public Overrides Function IsEmpty() As Boolean
            Return m_rows.Count = 0
        End Function

        Public Overrides Function GetAsText() As String
            Return String.Join(";", m_rows.Select(Function(r) String.Join(" ", r.Select(Function(v) Quoted(v.GetAsText())))))
        End Function

        Private Shared Function Quoted(ByVal s As String) As String
            Return If(s = "" OrElse s.Contains(" "), "'" & s & "'", s)
        End Function

        Public Overrides Function SetAsText(ByVal text As String) As IGPMessage
            m_rows.Clear()
            For Each record As String In If(text, "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim cells = Regex.Matches(record, "'([^']*)'|(\S+)").Cast(Of Match)().Select(Function(m) If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value)).ToList()
                m_rows.Add(m_types.Select(Function(t, c) t.CreateValue(If(c < cells.Count, cells(c), ""))).ToArray())
            Next
            Return New GPMessage
        End Function

        Public Overrides Function Clone() As IClone
            Dim c = CType(MemberwiseClone(), GPValueTable)
            c.m_types = New List(Of IGPDataType)(m_types)
            c.m_rows = m_rows.Select(Function(r) r.Select(Function(v) CType(CType(v, IClone).Clone(), IGPValue)).ToArray()).ToList()
            Return c
        End Function

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Dim t As New GPValueTableType
                For Each column As IGPDataType In m_types
                    t.AddDataType(column, "", 0, Nothing)
                Next
                Return t
            End Get
        End Property
    End Class

    Public Class GPValueTableClass
        Inherits GPValueTable
    End Class

    ''' <summary>A data type that makes values of one class.</summary>
    Public MustInherit Class GPDataType(Of T As {IGPValue, New})
        Implements IGPDataType

        Public Overridable ReadOnly Property Name() As String Implements IGPDataType.Name
            Get
                Return GetType(T).Name
            End Get
        End Property

        Public Overridable Function CreateValue(ByVal text As String) As IGPValue Implements IGPDataType.CreateValue
            Dim v As New T
            Dim problem As IGPMessage = v.SetAsText(text)
            If problem.IsError Then Throw New ArgumentException(problem.Description)
            Return v
        End Function
    End Class

    Public Class GPStringType
        Inherits GPDataType(Of GPString)
    End Class

    Public Class GPStringTypeClass
        Inherits GPStringType
    End Class

    Public Class GPDoubleType
        Inherits GPDataType(Of GPDouble)
    End Class

    Public Class GPDoubleTypeClass
        Inherits GPDoubleType
    End Class

    Public Class GPLongType
        Inherits GPDataType(Of GPLong)
    End Class

    Public Class GPLongTypeClass
        Inherits GPLongType
    End Class

    Public Class GPBooleanType
        Inherits GPDataType(Of GPBoolean)
    End Class

    Public Class GPBooleanTypeClass
        Inherits GPBooleanType
    End Class

    Public Class GPEnvelopeType
        Inherits GPDataType(Of GPEnvelope)
    End Class

    Public Class GPEnvelopeTypeClass
        Inherits GPEnvelopeType
    End Class

    Public Class GPSpatialReferenceType
        Inherits GPDataType(Of GPSpatialReference)
    End Class

    Public Class GPSpatialReferenceTypeClass
        Inherits GPSpatialReferenceType
    End Class

    Public Class GPFeatureLayerType
        Inherits GPDataType(Of GPFeatureLayer)
    End Class

    Public Class GPFeatureLayerTypeClass
        Inherits GPFeatureLayerType
    End Class

    Public Interface IGPValueTableType
        Sub AddDataType(ByVal type As IGPDataType, ByVal name As String, ByVal width As Integer, ByVal clsid As UID)
    End Interface

    ''' <summary>Value tables with the columns added.</summary>
    Public Class GPValueTableType
        Inherits GPDataType(Of GPValueTable)
        Implements IGPValueTableType
        Private ReadOnly m_columns As New List(Of IGPDataType)

        ''' <summary>
        ''' The name, width and clsid arguments are ignored in this stub, which keeps only the
        ''' column's data type; in ArcObjects the name and width give the column its name and width.
        ''' </summary>
        Public Sub AddDataType(ByVal type As IGPDataType, ByVal name As String, ByVal width As Integer, ByVal clsid As UID) Implements IGPValueTableType.AddDataType
            m_columns.Add(type)
        End Sub

        Public Overrides Function CreateValue(ByVal text As String) As IGPValue
            Dim table As New GPValueTable
            m_columns.ForEach(AddressOf table.AddDataType)
            table.SetAsText(text)
            Return table
        End Function
    End Class

    Public Class GPValueTableTypeClass
        Inherits GPValueTableType
    End Class

End Namespace
