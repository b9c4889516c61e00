' Adds an ArcMap command that opens the plug-in's help through HelpLauncher. Unlike the
' license-related commands, OnCreate runs no counter check and enables the command whenever the
' hook is an ArcMap application. The shared registration methods add the class to the ArcMap
' command category.
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports App

Namespace QuavaTec
<ComClass(ETGWHelp.ClassId, ETGWHelp.InterfaceId, ETGWHelp.EventsId), _
  ProgId("VelriVan.ETGWHelp")> _
Public NotInheritable Class ETGWHelp
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
  ' These  GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "fa57b444-4fd7-4892-93f8-6d9f08378016"
  Public Const InterfaceId As String = "293941d6-a862-491c-a972-7be410616733"
  Public Const EventsId As String = "34838641-3dde-4861-a12a-dc1f3bb435ec"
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
    ' Caption, message and tooltip all share the text at entry 684.
    m_caption = StringTable.GetString(684)
    m_message = StringTable.GetString(684)
    m_toolTip = StringTable.GetString(684)
    m_name = StringTable.GetString(733)
  End Sub

  Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook Is Nothing Then Return

        pApp = CType(hook, IApplication)

        If TypeOf hook Is IMxApplication Then
            ' Any IMxApplication hook enables help; other hosts leave it disabled.
            m_enabled = True
        Else
            m_enabled = False
        End If
  End Sub

  Public Overrides Sub OnClick()
        Dim counter As Integer = 0

        ' ShowHelp receives a zero counter and the string at entry 651.
        Call HelpLauncher.ShowHelp(counter, StringTable.GetString(651))
    End Sub

End Class
End Namespace
