Namespace App

Partial Public Module ErrorReporter
    ''' <summary>The host's editor extension, asked whether the map is being edited.</summary>
    Public Function GetEditor() As ESRI.ArcGIS.Editor.IEditor
        Return New ESRI.ArcGIS.Editor.Editor
    End Function
End Module

End Namespace
