' Stand-in for the host GIS's API: the workspace factories (DataSourcesFile, DataSourcesGDB). Every
' workspace is a folder of shapefiles, also for file and personal geodatabase paths. Their ProgIds are
' those the plug-in asks for, as its string table gives them (numbers).
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesFile

    <System.Runtime.InteropServices.ProgId("53560")>
    Public Class ShapefileWorkspaceFactory
        Implements IWorkspaceFactory

        ''' <summary>The folder as a workspace (made when a geodatabase path does not exist yet).</summary>
        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not IO.Directory.Exists(fileName) Then
                If Not fileName.EndsWith(".gdb", StringComparison.OrdinalIgnoreCase) AndAlso Not fileName.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) Then Throw New IO.DirectoryNotFoundException("The workspace does not exist: " & fileName)
                IO.Directory.CreateDirectory(fileName)
            End If
            Return New ShapefileWorkspace(fileName)
        End Function
    End Class

    Public Class ShapefileWorkspaceFactoryClass
        Inherits ShapefileWorkspaceFactory
    End Class

End Namespace

Namespace ESRI.ArcGIS.DataSourcesGDB

    <System.Runtime.InteropServices.ProgId("53660")>
    Public Class FileGDBWorkspaceFactory
        Inherits ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
    End Class

    Public Class FileGDBWorkspaceFactoryClass
        Inherits FileGDBWorkspaceFactory
    End Class

    <System.Runtime.InteropServices.ProgId("53752")>
    Public Class AccessWorkspaceFactory
        Inherits ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
    End Class

    Public Class AccessWorkspaceFactoryClass
        Inherits AccessWorkspaceFactory
    End Class

End Namespace
