Namespace App

Partial Public Module ErrorReporter
    ''' <summary>Whether the class's workspace is being edited (an edit session is open on it).</summary>
    Public Function IsInEditSession(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass) As Boolean
        Dim pEdit As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit = TryCast(CType(fc, ESRI.ArcGIS.Geodatabase.IDataset).Workspace, ESRI.ArcGIS.Geodatabase.IWorkspaceEdit)
        Return pEdit IsNot Nothing AndAlso pEdit.IsBeingEdited()
    End Function
End Module

End Namespace
