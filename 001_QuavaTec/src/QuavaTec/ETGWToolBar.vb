' Defines an ArcMap toolbar holding two commands split by a group separator. Its COM register and
' unregister hooks file it in the ArcMap command-bar category under a key built from the type's
' GUID.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports App


Namespace QuavaTec
<ComClass(ETGWToolbar.ClassId, ETGWToolbar.InterfaceId, ETGWToolbar.EventsId), _
 ProgId("VelriVan.ETGWToolbar")> _
Public NotInheritable Class ETGWToolbar
    Inherits BaseToolbar

#Region "COM GUIDs"
    Public Const ClassId As String = "8d95e2b8-46cc-46a5-91a1-e877cd1535e0"
    Public Const InterfaceId As String = "4f008282-ee7d-4cea-bf5e-633f5ead698d"
    Public Const EventsId As String = "a48a5700-a3b9-4bb4-9fe2-a504d3393434"
#End Region

    #Region "class factory registration"

#Region "COMRegister and UnRegister"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Overloads Shared Sub ArcGISCategoryRegistration(ByVal e As Type)
        Dim key As String = String.Format(StringTable.GetString(1), e.GUID)
        ' MxCommandBars rather than MxCommands is used because this class is a toolbar, not a
        ' command.
        MxCommandBars.Register(key)
    End Sub

    Private Overloads Shared Sub ArcGISCategoryUnregistration(ByVal e As Type)
        Dim key As String = String.Format(StringTable.GetString(1), e.GUID)
        MxCommandBars.Unregister(key)
    End Sub
#End Region

#End Region

    Public Sub New()
        ' Items are named by strings from the table; the order of AddItem and BeginGroup sets the
        ' layout, with BeginGroup putting a separator before the second item.
        MyBase.AddItem(StringTable.GetString(1806)) ' Command
        MyBase.BeginGroup()
        MyBase.AddItem(StringTable.GetString(1855)) ' Command
    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' Each read fetches from the string table again; the caption uses the same entry as
            ' the commands' category.
            Return StringTable.GetString(148)
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return StringTable.GetString(1783)
        End Get
    End Property


End Class
End Namespace
