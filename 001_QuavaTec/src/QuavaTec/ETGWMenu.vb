' Defines the ArcMap menu that groups the plug-in's commands. The constructor adds items by the
' identifiers held in StringTable, separated into groups, and leaves one item out in admin mode.
' Caption and Name supply the menu's display text and internal name. Unlike the commands,
' registration goes to MxCommandBars, the category for menus and toolbars.
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports App

Namespace QuavaTec
<ComClass(ETGWMenu.ClassId, ETGWMenu.InterfaceId, ETGWMenu.EventsId), _
  ProgId("VelriVan.ETGWMenu")> _
Public NotInheritable Class ETGWMenu
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseMenu

#Region "COM GUIDs"
  ' These  GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "560ded33-ec28-4c41-8f4a-28d30d2e789d"
  Public Const InterfaceId As String = "88289926-f52f-4128-902b-dc686257953f"
    Public Const EventsId As String = "cc6f12a6-cbba-4800-b93a-30cea5d34b71"
#End Region

#Region "COM Registration Function(s)"

    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ' Registered as a command bar rather than a command, so ArcMap offers it as a menu.
        MxCommandBars.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommandBars.Unregister(regKey)
    End Sub

#End Region
#End Region

    Public Sub New()
        ' Each AddItem takes the identifier of a command registered elsewhere; the order of these
        ' calls is the order in which items appear.
        AddItem(StringTable.GetString(776))
        AddItem(StringTable.GetString(819))
        AddItem(StringTable.GetString(870))
        ' BeginGroup makes the next added item start a new group, drawn with a separator above it.
        BeginGroup() 'Separator
        AddItem(StringTable.GetString(919))
        BeginGroup()
        AddItem(StringTable.GetString(964))
        AddItem(StringTable.GetString(1013))
        ' The item at entry 1064 appears only outside admin mode. ApplicationAdm is read once,
        ' while the menu is built, so a later change does not alter the menu.
        If Not AppGlobals.ApplicationAdm Then
            AddItem(StringTable.GetString(1064))
        End If

        BeginGroup() 'Separator
        AddItem(StringTable.GetString(1115))
    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' Read from StringTable on every access rather than cached.
            Return StringTable.GetString(750)
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return StringTable.GetString(759)
        End Get
    End Property

End Class
End Namespace
