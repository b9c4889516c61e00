' Stand-in for the host GIS's API: data elements of workspaces (Geodatabase) and the utilities that
' make them and refresh the catalog (Geoprocessing). A workspace element is its folder's path.
Namespace ESRI.ArcGIS.Geodatabase

    Public Interface IDEBrowseOptions
    End Interface

    Public Class DEBrowseOptions
        Implements IDEBrowseOptions
    End Class

    Public Class DEWorkspace
        Inherits ESRI.ArcGIS.Geoprocessing.GPTextValue
        Implements IDataElement

        Public Property CatalogPath() As String Implements IDataElement.CatalogPath
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = If(value, "")
            End Set
        End Property

        Public ReadOnly Property Name() As String Implements IDataElement.Name
            Get
                Return IO.Path.GetFileName(Text.TrimEnd("\"c, "/"c))
            End Get
        End Property

        Public Overrides ReadOnly Property DataType() As IGPDataType
            Get
                Return New DEWorkspaceType
            End Get
        End Property
    End Class

    Public Class DEWorkspaceType
        Inherits ESRI.ArcGIS.Geoprocessing.GPDataType(Of DEWorkspace)
    End Class

End Namespace

Namespace ESRI.ArcGIS.Geoprocessing

    Public Interface IDEUtilities
        Function MakeDataElement(ByVal catalogPath As String, ByVal browseOptions As ESRI.ArcGIS.Geodatabase.IDEBrowseOptions, ByVal type As ESRI.ArcGIS.Geodatabase.IGPDataType) As ESRI.ArcGIS.Geodatabase.IDataElement
        Sub RefreshCatalog(ByVal element As ESRI.ArcGIS.Geodatabase.IDataElement)
    End Interface

    Public Class DEUtilities
        Implements IDEUtilities

        ''' <summary>The element of the given type for the path.</summary>
        Public Function MakeDataElement(ByVal catalogPath As String, ByVal browseOptions As ESRI.ArcGIS.Geodatabase.IDEBrowseOptions, ByVal type As ESRI.ArcGIS.Geodatabase.IGPDataType) As ESRI.ArcGIS.Geodatabase.IDataElement Implements IDEUtilities.MakeDataElement
            Return CType(type.CreateValue(catalogPath), ESRI.ArcGIS.Geodatabase.IDataElement)
        End Function

        ''' <summary>There is no catalog view here; workspaces are read from their folders when opened.</summary>
        Public Sub RefreshCatalog(ByVal element As ESRI.ArcGIS.Geodatabase.IDataElement) Implements IDEUtilities.RefreshCatalog
        End Sub
    End Class

End Namespace
