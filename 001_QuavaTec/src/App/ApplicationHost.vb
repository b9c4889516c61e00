Namespace App

''' <summary>
''' The host's application as the panel commands stored it, and the form that holds the tool panel.
''' </summary>
Partial Public Module ApplicationHost
    ''' <summary>The hook, stored by every OnCreate of the tool control and the Alternative command.</summary>
    Public MxApplication As ESRI.ArcGIS.ArcMapUI.IMxApplication

    Private m_toolForm As QuavaTec.frmAlternative

    ''' <summary>The stored application, as the wizards use it.</summary>
    Public ReadOnly Property ArcApplication() As ESRI.ArcGIS.Framework.IApplication
        Get
            Return CType(MxApplication, ESRI.ArcGIS.Framework.IApplication)
        End Get
    End Property

    ''' <summary>The form whose ToolPanel the tool control lends to the host, made on first use.</summary>
    Public ReadOnly Property ToolForm() As QuavaTec.frmAlternative
        Get
            If m_toolForm Is Nothing Then m_toolForm = New QuavaTec.frmAlternative
            Return m_toolForm
        End Get
    End Property

    ''' <summary>An output class chosen in a save dialog; classReplace when it exists and is replaced.</summary>
    Public Structure ReplaceTarget
        Public fullName As String
        Public classReplace As Boolean
        Public locationPath As String
        Public baseName As String
        Public locationCategory As String
    End Structure

    ''' <summary>A workspace chosen for an import: its name, its category, and whether it was chosen.</summary>
    Public Structure ExportContext
        Public wsName As String
        Public wsCategory As String
        Public wsValid As Boolean
    End Structure
End Module

End Namespace
