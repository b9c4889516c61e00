' Stand-in for the host GIS's API: colours and symbols (Display), layer renderers, selections,
' definition queries and the map's layers and extent (Carto), selection sets and table sorts
' (Geodatabase). A layer draws with a simple renderer of one symbol unless it is given another.
Imports System.Linq
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    Public Interface IColor
        ''' <summary>Red + 256 * green + 65536 * blue.</summary>
        Property RGB() As Integer
    End Interface

    Public Class RgbColor
        Implements IColor
        Public Property RGB() As Integer Implements IColor.RGB
    End Class

    Public Interface ISymbol
    End Interface

    Public Interface IMarkerSymbol
        Inherits ISymbol
        Property Color() As IColor
        Property Size() As Double
    End Interface

    Public Interface ILineSymbol
        Inherits ISymbol
        Property Color() As IColor
        Property Width() As Double
    End Interface

    Public Interface IFillSymbol
        Inherits ISymbol
        Property Color() As IColor
        Property Outline() As ILineSymbol
    End Interface

    Public Class SimpleMarkerSymbol
        Implements IMarkerSymbol
        Public Property Color() As IColor = New RgbColor Implements IMarkerSymbol.Color
        Public Property Size() As Double = 8 Implements IMarkerSymbol.Size
    End Class

    Public Class SimpleLineSymbol
        Implements ILineSymbol
        Public Property Color() As IColor = New RgbColor Implements ILineSymbol.Color
        Public Property Width() As Double = 1 Implements ILineSymbol.Width
    End Class

    Public Class SimpleFillSymbol
        Implements IFillSymbol
        Public Property Color() As IColor = New RgbColor Implements IFillSymbol.Color
        Public Property Outline() As ILineSymbol = New SimpleLineSymbol Implements IFillSymbol.Outline
    End Class

End Namespace

Namespace ESRI.ArcGIS.Carto

    Public Interface IFeatureRenderer
    End Interface

    Public Interface ILegendInfo
    End Interface

    Public Interface ISimpleRenderer
        Inherits IFeatureRenderer
        Property Symbol() As ISymbol
    End Interface

    Public Interface IUniqueValueRenderer
        Inherits IFeatureRenderer
        ReadOnly Property FieldCount() As Integer
        ReadOnly Property Field(ByVal index As Integer) As String
        ReadOnly Property DefaultSymbol() As ISymbol
        ReadOnly Property DefaultLabel() As String
        ReadOnly Property ValueCount() As Integer
        ReadOnly Property Value(ByVal index As Integer) As String
        ReadOnly Property Symbol(ByVal fieldValue As String) As ISymbol
    End Interface

    Public Interface IClassBreaksRenderer
        Inherits IFeatureRenderer
        ReadOnly Property Field() As String
        ReadOnly Property NormField() As String
        ReadOnly Property MinimumBreak() As Double
        ReadOnly Property SortClassesAscending() As Boolean
        ReadOnly Property BreakCount() As Integer
        ReadOnly Property Break(ByVal index As Integer) As Double
        ReadOnly Property Label(ByVal index As Integer) As String
        ReadOnly Property Symbol(ByVal index As Integer) As ISymbol
    End Interface

    Public Class SimpleRenderer
        Implements ISimpleRenderer, ILegendInfo
        Public Property Symbol() As ISymbol Implements ISimpleRenderer.Symbol
    End Class

    ''' <summary>A symbol for each listed value of the fields, the default symbol for the others.</summary>
    Public Class UniqueValueRenderer
        Implements IUniqueValueRenderer, ILegendInfo
        Private ReadOnly m_fields As New Dictionary(Of Integer, String)
        Private ReadOnly m_values As New List(Of String)
        Private ReadOnly m_symbols As New Dictionary(Of String, ISymbol)
        Public Property FieldCount() As Integer = 1 Implements IUniqueValueRenderer.FieldCount
        Public Property DefaultSymbol() As ISymbol Implements IUniqueValueRenderer.DefaultSymbol
        Public Property DefaultLabel() As String = "" Implements IUniqueValueRenderer.DefaultLabel

        Public Property Field(ByVal index As Integer) As String Implements IUniqueValueRenderer.Field
            Get
                Return m_fields(index)
            End Get
            Set(ByVal value As String)
                m_fields(index) = value
            End Set
        End Property

        ''' <summary>
        ''' The heading is ignored here. In ArcObjects, it groups the value under that heading in
        ''' the legend and table of contents.
        ''' </summary>
        Public Sub AddValue(ByVal value As String, ByVal heading As String, ByVal symbol As ISymbol)
            m_values.Add(value)
            m_symbols(value) = symbol
        End Sub

        Public ReadOnly Property ValueCount() As Integer Implements IUniqueValueRenderer.ValueCount
            Get
                Return m_values.Count
            End Get
        End Property

        Public ReadOnly Property Value(ByVal index As Integer) As String Implements IUniqueValueRenderer.Value
            Get
                Return m_values(index)
            End Get
        End Property

        Public ReadOnly Property Symbol(ByVal fieldValue As String) As ISymbol Implements IUniqueValueRenderer.Symbol
            Get
                Return m_symbols(fieldValue)
            End Get
        End Property
    End Class

    ''' <summary>Classes of a field's values (optionally divided by another field), each up to its break.</summary>
    Public Class ClassBreaksRenderer
        Implements IClassBreaksRenderer, ILegendInfo
        Private m_breaks As Double() = {}
        Private m_labels As String() = {}
        Private m_symbols As ISymbol() = {}
        Public Property Field() As String = "" Implements IClassBreaksRenderer.Field
        Public Property NormField() As String = "" Implements IClassBreaksRenderer.NormField
        Public Property MinimumBreak() As Double Implements IClassBreaksRenderer.MinimumBreak
        Public Property SortClassesAscending() As Boolean = True Implements IClassBreaksRenderer.SortClassesAscending

        Public Property BreakCount() As Integer Implements IClassBreaksRenderer.BreakCount
            Get
                Return m_breaks.Length
            End Get
            Set(ByVal value As Integer)
                ReDim Preserve m_breaks(value - 1), m_labels(value - 1), m_symbols(value - 1)
            End Set
        End Property

        Public Property Break(ByVal index As Integer) As Double Implements IClassBreaksRenderer.Break
            Get
                Return m_breaks(index)
            End Get
            Set(ByVal value As Double)
                m_breaks(index) = value
            End Set
        End Property

        Public Property Label(ByVal index As Integer) As String Implements IClassBreaksRenderer.Label
            Get
                Return m_labels(index)
            End Get
            Set(ByVal value As String)
                m_labels(index) = value
            End Set
        End Property

        Public Property Symbol(ByVal index As Integer) As ISymbol Implements IClassBreaksRenderer.Symbol
            Get
                Return m_symbols(index)
            End Get
            Set(ByVal value As ISymbol)
                m_symbols(index) = value
            End Set
        End Property
    End Class

    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
        Property Renderer() As IFeatureRenderer
    End Interface

    Public Interface IFeatureLayerDefinition
        Property DefinitionExpression() As String
    End Interface

    ''' <summary>
    ''' Only the new and add results exist here. ArcObjects also has subtract, and, and xor results,
    ''' which combine the filtered features with the current selection in those other ways.
    ''' </summary>
    Public Enum esriSelectionResultEnum
        esriSelectionResultNew = 0
        esriSelectionResultAdd = 1
    End Enum

    Public Interface IFeatureSelection
        ReadOnly Property SelectionSet() As ISelectionSet
        Sub SelectFeatures(ByVal filter As IQueryFilter, ByVal method As esriSelectionResultEnum, ByVal justOne As Boolean)
        Sub SelectionChanged()
    End Interface

    Partial Public Class FeatureLayer
        Implements IGeoFeatureLayer, IFeatureSelection, IFeatureLayerDefinition
        Private m_renderer As IFeatureRenderer
        Private m_selection As SelectionSet

        Public Property DefinitionExpression() As String = "" Implements IFeatureLayerDefinition.DefinitionExpression

        ''' <summary>A simple renderer of one symbol for the layer's shape type until another is set.</summary>
        Public Property Renderer() As IFeatureRenderer Implements IGeoFeatureLayer.Renderer
            Get
                If m_renderer Is Nothing Then
                    Dim pSymbol As ISymbol
                    Select Case FeatureClass.ShapeType
                        Case esriGeometryType.esriGeometryPolyline : pSymbol = New SimpleLineSymbol With {.Color = New RgbColor With {.RGB = &HFF0000}, .Width = 2}
                        Case esriGeometryType.esriGeometryPolygon : pSymbol = New SimpleFillSymbol With {.Color = New RgbColor With {.RGB = &H80FF80}}
                        Case Else : pSymbol = New SimpleMarkerSymbol With {.Color = New RgbColor With {.RGB = &HFF}}
                    End Select
                    m_renderer = New SimpleRenderer With {.Symbol = pSymbol}
                End If
                Return m_renderer
            End Get
            Set(ByVal value As IFeatureRenderer)
                m_renderer = value
            End Set
        End Property

        Public ReadOnly Property SelectionSet() As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                If m_selection Is Nothing Then m_selection = New SelectionSet(CType(FeatureClass, ShapefileClass), New List(Of Integer))
                Return m_selection
            End Get
        End Property

        Public Sub SelectFeatures(ByVal filter As IQueryFilter, ByVal method As esriSelectionResultEnum, ByVal justOne As Boolean) Implements IFeatureSelection.SelectFeatures
            Dim pOids As List(Of Integer) = CType(FeatureClass, ShapefileClass).Selected(filter).Select(Function(r) r.OID).Take(If(justOne, 1, Integer.MaxValue)).ToList()
            If method = esriSelectionResultEnum.esriSelectionResultAdd AndAlso m_selection IsNot Nothing Then pOids = m_selection.Oids.Union(pOids).ToList()
            m_selection = New SelectionSet(CType(FeatureClass, ShapefileClass), pOids)
        End Sub

        ''' <summary>
        ''' This is an empty body here. In ArcObjects, this call raises the layer's
        ''' selection-changed event, so listeners and views learn of the new selection. Here,
        ''' nothing is notified.
        ''' </summary>
        Public Sub SelectionChanged() Implements IFeatureSelection.SelectionChanged
        End Sub
    End Class

    Public Interface IEnumLayer
        Sub Reset()
        Function [Next]() As ILayer
    End Interface

    Public Interface IActiveView
        Property Extent() As IEnvelope
    End Interface

    Partial Public Class Map
        Implements IActiveView
        Private m_extent As IEnvelope

        ''' <summary>The feature layers, in drawing order (the uid is that of feature layers).</summary>
        Public ReadOnly Property Layers(ByVal uid As ESRI.ArcGIS.esriSystem.UID, ByVal recursive As Boolean) As IEnumLayer Implements IMap.Layers
            Get
                ' The uid and recursive arguments are ignored, so feature layers are returned
                ' whatever uid is passed. ArcObjects filters the layers by the uid's interface and
                ' looks inside group layers only when recursive is True.
                Return New EnumLayer(m_layers.OfType(Of IFeatureLayer)().Cast(Of ILayer)().ToList())
            End Get
        End Property

        ''' <summary>The extent shown: all layers' features until another is set.</summary>
        Public Property Extent() As IEnvelope Implements IActiveView.Extent
            Get
                If m_extent IsNot Nothing Then Return m_extent
                Dim e As New Envelope
                For Each l As IFeatureLayer In m_layers.OfType(Of IFeatureLayer)()
                    Dim le As IEnvelope = CType(l.FeatureClass, IGeoDataset).Extent
                    If Not le.IsEmpty Then e.Include(le.XMin, le.YMin) : e.Include(le.XMax, le.YMax)
                Next
                Return e
            End Get
            Set(ByVal value As IEnvelope)
                m_extent = value
            End Set
        End Property
    End Class

    Public Class EnumLayer
        Implements IEnumLayer
        Private ReadOnly m_items As List(Of ILayer)
        Private m_index As Integer

        Public Sub New(ByVal items As List(Of ILayer))
            m_items = items
        End Sub

        Public Sub Reset() Implements IEnumLayer.Reset
            m_index = 0
        End Sub

        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If m_index >= m_items.Count Then Return Nothing
            m_index += 1
            Return m_items(m_index - 1)
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.Geodatabase

    Public Interface ISelectionSet
        ReadOnly Property Count() As Integer
        Sub Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean, ByRef cursor As ICursor)
    End Interface

    ''' <summary>Features of a class by OID.</summary>
    Public Class SelectionSet
        Implements ISelectionSet
        Friend ReadOnly FeatureClass As ShapefileClass
        Friend ReadOnly Oids As List(Of Integer)

        Friend Sub New(ByVal fc As ShapefileClass, ByVal oids As List(Of Integer))
            FeatureClass = fc
            Me.Oids = oids
        End Sub

        Public ReadOnly Property Count() As Integer Implements ISelectionSet.Count
            Get
                Return Oids.Count
            End Get
        End Property

        Friend Function Rows(ByVal filter As IQueryFilter) As List(Of ShapeRow)
            Return FeatureClass.Selected(filter).Where(Function(r) Oids.Contains(r.OID)).ToList()
        End Function

        Public Sub Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean, ByRef cursor As ICursor) Implements ISelectionSet.Search
            cursor = New FeatureCursor(FeatureClass, Rows(filter))
        End Sub
    End Class

    Public Interface ITableSort
        Property Table() As ITable
        Property SelectionSet() As ISelectionSet
        Property QueryFilter() As IQueryFilter
        Property Fields() As String
        Property Ascending(ByVal field As String) As Boolean
        ReadOnly Property Rows() As ICursor
        Sub Sort(ByVal trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel)
    End Interface

    ''' <summary>The rows of a table or selection set that the filter selects, sorted on the first of the fields.</summary>
    Public Class TableSort
        Implements ITableSort
        Private ReadOnly m_ascending As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Private m_rows As ICursor
        Public Property Table() As ITable Implements ITableSort.Table
        Public Property SelectionSet() As ISelectionSet Implements ITableSort.SelectionSet
        Public Property QueryFilter() As IQueryFilter Implements ITableSort.QueryFilter
        Public Property Fields() As String Implements ITableSort.Fields

        Public Property Ascending(ByVal field As String) As Boolean Implements ITableSort.Ascending
            Get
                Return Not m_ascending.ContainsKey(field) OrElse m_ascending(field)
            End Get
            Set(ByVal value As Boolean)
                m_ascending(field) = value
            End Set
        End Property

        Public ReadOnly Property Rows() As ICursor Implements ITableSort.Rows
            Get
                Return m_rows
            End Get
        End Property

        Public Sub Sort(ByVal trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel) Implements ITableSort.Sort
            Dim pSet = TryCast(SelectionSet, SelectionSet)
            Dim fc As ShapefileClass = If(pSet IsNot Nothing, pSet.FeatureClass, CType(Table, ShapefileClass))
            Dim pRows As List(Of ShapeRow) = If(pSet IsNot Nothing, pSet.Rows(QueryFilter), fc.Selected(QueryFilter))
            ' Every field after the first comma is ignored here. ArcObjects sorts on all the
            ' listed fields in turn, using each later field to order rows that tie on the earlier
            ' ones.
            Dim pField As String = Fields.Split(","c)(0).Trim()
            Dim i As Integer = fc.FindField(pField)
            Dim pKey As Func(Of ShapeRow, Object) = Function(r) If(TypeOf r.Values(i) Is DBNull, Nothing, r.Values(i))
            pRows = If(Ascending(pField), pRows.OrderBy(pKey), pRows.OrderByDescending(pKey)).ToList()
            m_rows = New FeatureCursor(fc, pRows)
        End Sub
    End Class

End Namespace
