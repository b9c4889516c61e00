' Stand-in for the host GIS's API: the members the generate wizard adds to the map, datasets and the
' spatial reference factory (the map's coordinate system, deleting a dataset, reading a .prj file).
Imports System.Linq

Namespace ESRI.ArcGIS.Carto

    Partial Public Interface IMap
        ReadOnly Property SpatialReference() As ESRI.ArcGIS.Geometry.ISpatialReference
    End Interface

    Partial Public Class Map
        ''' <summary>That of the first feature layer added, as the host's map takes it; Nothing for none.</summary>
        Public ReadOnly Property SpatialReference() As ESRI.ArcGIS.Geometry.ISpatialReference Implements IMap.SpatialReference
            Get
                Dim first = m_layers.OfType(Of IFeatureLayer)().LastOrDefault(Function(l) l.FeatureClass IsNot Nothing)
                Return If(first Is Nothing, Nothing, CType(first.FeatureClass, ESRI.ArcGIS.Geodatabase.IGeoDataset).SpatialReference)
            End Get
        End Property
    End Class

End Namespace

Namespace ESRI.ArcGIS.Geodatabase

    Partial Public Interface IDataset
        Sub Delete()
    End Interface

    Partial Public Class ShapefileClass
        ''' <summary>Deletes the shapefile's files and forgets the open class.</summary>
        Public Sub Delete() Implements IDataset.Delete
            For Each ext As String In {".shp", ".shx", ".dbf", ".prj", ".cpg"}
                IO.File.Delete(IO.Path.ChangeExtension(FilePath, ext))
            Next
            Forget(FilePath)
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.Geometry

    Partial Public Interface ISpatialReferenceFactory
        Function CreateESRISpatialReferenceFromPRJFile(ByVal prjFile As String) As ISpatialReference
    End Interface

    Partial Public Class SpatialReferenceEnvironment
        ''' <summary>The spatial reference the projection file's text describes.</summary>
        Public Function CreateESRISpatialReferenceFromPRJFile(ByVal prjFile As String) As ISpatialReference Implements ISpatialReferenceFactory.CreateESRISpatialReferenceFromPRJFile
            Return SpatialReference.FromWkt(IO.File.ReadAllText(prjFile))
        End Function
    End Class

End Namespace
