' Stand-in for the host GIS's API: the editor extension (ESRI.ArcGIS.Editor). No edit session is
' ever open here.
Namespace ESRI.ArcGIS.Editor

    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
    End Enum

    Public Interface IEditor
        ReadOnly Property EditState() As esriEditState
    End Interface

    ''' <summary>The host's editor, never in an edit session.</summary>
    Public Class Editor
        Implements IEditor

        Public ReadOnly Property EditState() As esriEditState Implements IEditor.EditState
            Get
                Return esriEditState.esriStateNotEditing
            End Get
        End Property
    End Class

End Namespace
