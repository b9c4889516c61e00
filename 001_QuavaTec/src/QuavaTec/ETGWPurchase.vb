' Adds an ArcMap command that opens a purchase page by starting an external process. OnCreate runs
' the counter check and enables the command only for an ArcMap hook. OnClick takes the program
' path from ErrorReporter.GetHomepage and passes the text at StringTable entry 1178 as its
' argument. Registration places the class GUID in the ArcMap command category.
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports App

Namespace QuavaTec
<ComClass(ETGWPurchase.ClassId, ETGWPurchase.InterfaceId, ETGWPurchase.EventsId), _
  ProgId("VelriVan.ETGWPurchase")> _
Public NotInheritable Class ETGWPurchase
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
  ' These  GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "a2005cb9-f452-472b-9e15-36b052c0fa9c"
  Public Const InterfaceId As String = "e2846bf3-36e0-4b98-a1ea-6f9c9573eadd"
  Public Const EventsId As String = "d0270315-3620-46b4-9de7-c0165c3b10f6"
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
    m_category = StringTable.GetString(148)
    ' Caption, message and tooltip all share the text at entry 1332.
    m_caption = StringTable.GetString(1332)
    m_message = StringTable.GetString(1332)
    m_toolTip = StringTable.GetString(1332)
    m_name = StringTable.GetString(1363)
  End Sub

  Public Overrides Sub OnCreate(ByVal hook As Object)
    Call ToolConfig.VerifyAssemblies()

    ' The same weighted counter sum as the other commands must equal 28; otherwise the command
    ' stays disabled and the hook is not stored.
    If 2 * ToolConfig.AssemblyCounters(5) + ToolConfig.AssemblyCounters(2) + ToolConfig.AssemblyCounters(9) + 2 * ToolConfig.AssemblyCounters(8) <> 28 Then
      m_enabled = False
      Return
    End If

    If hook Is Nothing Then Return

        pApp = CType(hook, IApplication)

        If TypeOf hook Is IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub

    Public Overrides Sub OnClick()
        ' FileName is the program to run and entry 1178 its command-line argument. Start launches
        ' it without waiting, and an exception from Start is not caught in this method.
        Dim psInfo As New System.Diagnostics.Process
        psInfo.StartInfo.FileName = ErrorReporter.GetHomepage()
        psInfo.StartInfo.Arguments = StringTable.GetString(1178)
        psInfo.Start()
    End Sub

End Class
End Namespace
