' Stand-in for the host GIS's API: the application, its document and map, and the UI interfaces
' (Framework, ArcMapUI, Carto, SystemUI) that the plug-in's commands use.
Namespace ESRI.ArcGIS.Framework

    Public Interface IDocument
    End Interface

    Public Interface IApplication
        ReadOnly Property Document() As IDocument
        ReadOnly Property hWnd() As Integer
    End Interface

End Namespace

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap() As ESRI.ArcGIS.Carto.IMap
    End Interface

    ''' <summary>The host's application: a document whose focus map holds the layers given.</summary>
    Public Class MxApplication
        Implements ESRI.ArcGIS.Framework.IApplication, IMxApplication
        Private ReadOnly m_document As New MxDocument

        Public ReadOnly Property Document() As ESRI.ArcGIS.Framework.IDocument Implements ESRI.ArcGIS.Framework.IApplication.Document
            Get
                Return m_document
            End Get
        End Property

        ''' <summary>
        ''' This stub always returns 0, whereas ArcMap returns the handle of its main window.
        ''' </summary>
        Public ReadOnly Property hWnd() As Integer Implements ESRI.ArcGIS.Framework.IApplication.hWnd
            Get
                Return 0
            End Get
        End Property
    End Class

    Public Class MxDocument
        Implements ESRI.ArcGIS.Framework.IDocument, IMxDocument
        ''' <summary>
        ''' This stub holds one map per document, empty until AddLayer is called, whereas an ArcMap
        ''' document can hold several maps, and FocusMap is the one that has focus.
        ''' </summary>
        Private ReadOnly m_map As New ESRI.ArcGIS.Carto.Map

        Public ReadOnly Property FocusMap() As ESRI.ArcGIS.Carto.IMap Implements IMxDocument.FocusMap
            Get
                Return m_map
            End Get
        End Property
    End Class

End Namespace

Namespace ESRI.ArcGIS.Carto

    Public Interface ILayer
        Property Name() As String
        Property Visible() As Boolean
        ReadOnly Property Valid() As Boolean
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass() As ESRI.ArcGIS.Geodatabase.IFeatureClass
    End Interface

    Public Class FeatureLayer
        Implements IFeatureLayer
        Public Property Name() As String Implements ILayer.Name
        Public Property Visible() As Boolean = True Implements ILayer.Visible
        Public Property FeatureClass() As ESRI.ArcGIS.Geodatabase.IFeatureClass Implements IFeatureLayer.FeatureClass

        Public ReadOnly Property Valid() As Boolean Implements ILayer.Valid
            Get
                Return FeatureClass IsNot Nothing
            End Get
        End Property
    End Class

    Public Interface IMap
        ReadOnly Property LayerCount() As Integer
        ReadOnly Property Layer(ByVal index As Integer) As ILayer
        ReadOnly Property Layers(ByVal uid As ESRI.ArcGIS.esriSystem.UID, ByVal recursive As Boolean) As IEnumLayer
        Sub AddLayer(ByVal layer As ILayer)
    End Interface

    Public Class Map
        Implements IMap
        Private ReadOnly m_layers As New List(Of ILayer)

        Public ReadOnly Property LayerCount() As Integer Implements IMap.LayerCount
            Get
                Return m_layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_layers(index)
            End Get
        End Property

        Public Sub AddLayer(ByVal layer As ILayer) Implements IMap.AddLayer
            m_layers.Insert(0, layer)
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.SystemUI

    Public Enum esriCmdBarType
        esriCmdBarTypeToolbar = 0
        esriCmdBarTypeMenu = 1
        esriCmdBarTypeShortcutMenu = 2
    End Enum

    Public Interface ICompletionNotify
        Sub SetComplete()
    End Interface

    Public Interface IToolControl
        ReadOnly Property hWnd() As Integer
        Function OnDrop(ByVal barType As esriCmdBarType) As Boolean
        Sub OnFocus(ByVal complete As ICompletionNotify)
    End Interface

End Namespace
