' Adds an ArcMap command that opens frmAlternative as a modal dialog, but refuses while an edit
' session is active. OnCreate runs the same counter check as the other commands. It then publishes
' the hook to ApplicationHost.MxApplication for the rest of the plug-in. The command is enabled
' when an admin state is stored or when GetAdm reports true. Registration places the class GUID in
' the ArcMap command category.
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports App

Namespace QuavaTec
<ComClass(ETGWAlternative.ClassId, ETGWAlternative.InterfaceId, ETGWAlternative.EventsId), _
  ProgId("VelriVan101.ETGWAlternative")> _
Public NotInheritable Class ETGWAlternative
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
  ' These  GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "9f5c3fb7-9516-46eb-b470-1c8f5f2efc31"
  Public Const InterfaceId As String = "b08562a2-6ba8-4075-9a83-7604af2ca88a"
  Public Const EventsId As String = "9f4ad5ef-cbcb-43fc-b666-43ad45a89948"
#End Region

    Private pApp As IApplication
#Region "COM Registration Function(s)"
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub RegisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryRegistration(registerType)
  End Sub

  <ComVisible(False), ComUnregisterFunction()> _
  Public Shared Sub UnregisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryUnregistration(registerType)
  End Sub

#Region "ArcGIS Component Category Registrar generated code"
  Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
    Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
    MxCommands.Register(regKey)

  End Sub
  Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
    Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
    MxCommands.Unregister(regKey)
  End Sub

#End Region
#End Region

  Public Sub New()
        ' Pending window messages are processed before the string lookups and bitmap load.
        Application.DoEvents()
    m_category = StringTable.GetString(148)
    m_caption = StringTable.GetString(495)
    m_message = StringTable.GetString(536)
    m_toolTip = StringTable.GetString(536)
    m_name = StringTable.GetString(597)
    ' Only this command supplies a bitmap; the others show text only.
    m_bitmap = AppResources.etgw_small
  End Sub

  Public Overrides Sub OnCreate(ByVal hook As Object)
    Call ToolConfig.VerifyAssemblies()

    If 2 * ToolConfig.AssemblyCounters(5) + ToolConfig.AssemblyCounters(2) + ToolConfig.AssemblyCounters(9) + 2 * ToolConfig.AssemblyCounters(8) <> 28 Then
      m_enabled = False
      Return
    End If

    If hook Is Nothing Then Return

        pApp = CType(hook, IApplication)

        ' Stored globally before the enabled state is decided, so other parts of the plug-in can
        ' reach ArcMap through ApplicationHost.
        ApplicationHost.MxApplication = CType(hook, IMxApplication)

        If TypeOf hook Is IMxApplication Then

            Dim pAdm As Boolean = False
            Dim admstate As String = TempPathHelpers.GetAdmState()

            ' An empty stored admin state falls back to GetAdm; any non-empty value enables the
            ' command without calling it.
            If admstate = String.Empty Then
                pAdm = TempPathHelpers.GetAdm()
                If pAdm = True Then
                    m_enabled = True
                Else

                    m_enabled = False

                End If

            Else
                m_enabled = True
            End If

        Else
            m_enabled = False

        End If
  End Sub

  Public Overrides Sub OnClick()
    Try
        Dim pEditor As IEditor = ErrorReporter.GetEditor()

            ' Editing must be stopped first: during an edit session only the message at entry 365
            ' is shown and the form is never created.
            If pEditor.EditState = esriEditState.esriStateEditing Then
                Dim box As MsgBoxResult = MsgBox(StringTable.GetString(365))
                Return
            Else
                Dim frmAlternative As New frmAlternative
                If (Not frmAlternative Is Nothing) And Not frmAlternative.Disposing Then

                    frmAlternative.ShowDialog()
                    ' The modal form is disposed right after it closes, because ShowDialog does
                    ' not do this.
                    frmAlternative.Dispose()

                End If

            End If

        Catch ex As Exception
            ' Any exception in this method, including one from GetEditor, is reported as
            ' Err.Description followed by the text at entry 444.
            MsgBox(Err.Description & StringTable.GetString(444))
    End Try
  End Sub

End Class
End Namespace
