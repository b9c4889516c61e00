' Adds an ArcMap command that opens the settings form as a modal dialog. Shared COM hooks put the
' class in the ArcMap command category using a key made from its GUID. The constructor fixes
' category, caption, message, tooltip and name from string-table entries, and OnCreate enables it
' only inside ArcMap. OnClick centers, shows and disposes a fresh form each time.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports App
Namespace QuavaTec
<ComClass(ETGWSettings.ClassId, ETGWSettings.InterfaceId, ETGWSettings.EventsId), _
 ProgId("VelriVan.ETGWSettings")> _
Public NotInheritable Class ETGWSettings
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "365D7217-8802-4bdf-985A-59EDF76295AE"
    Public Const InterfaceId As String = "FAA48E7D-1560-41ea-B61A-A838916A91C2"
    Public Const EventsId As String = "BF28E768-37A1-4aeb-8BE2-2763EDA82868"
#End Region

#Region "Class Factory Component Registration "

    <ComRegisterFunction()> _
     <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Overloads Shared Sub ArcGISCategoryRegistration(ByVal e As Type)
        ' Same key pattern as the unregistration below, so registering and unregistering touch the
        ' same entry.
        Dim stringGuid As String = String.Format(StringTable.GetString(1), e.GUID)
        MxCommands.Register(stringGuid)

    End Sub
    Private Overloads Shared Sub ArcGISCategoryUnregistration(ByVal e As Type)
        Dim stringGuid As String = String.Format(StringTable.GetString(1), e.GUID)
        MxCommands.Unregister(stringGuid)
    End Sub

#End Region
#End Region

    Private m_application As IApplication

    Public Sub New()
        MyBase.New()
        '
        ' Set the basic properties of the this command.
        '
        m_category = StringTable.GetString(148)   'localizable text
        ' Caption uses a different table entry from message and tooltip, which share one.
        m_caption = StringTable.GetString(1696) 'localizable text 
        m_message = StringTable.GetString(1713)  'localizable text
        m_toolTip = StringTable.GetString(1713)  'localizable text 
        m_name = StringTable.GetString(1758)   'unique id, non-localizable
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' hook must implement IApplication or this cast throws; Nothing skips the whole check
            ' and leaves the enabled flag as it was.
            m_application = CType(hook, IApplication)

            '
            ' Disable if not ArcMap
            '
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' A callback method that is called when this command is invoked
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim left As Integer, top As Integer
        ' A new form is created on every click and disposed after the dialog closes, so no form
        ' state carries between openings.
        Dim fET As New frmSettingsMain
        If Not fET Is Nothing And Not (fET.IsDisposed) Then
            Dim formWidth As Integer = fET.Width
            Dim formHeight As Integer = fET.Height
            ' left and top are applied only when CalculateCenterForm returns True; otherwise the
            ' form opens where its own settings place it.
            If ErrorReporter.CalculateCenterForm(left, top, formWidth, formHeight) Then
                fET.Left = left
                fET.Top = top
            End If
            fET.ShowDialog()
            fET.Dispose()
        End If
    End Sub

End Class
End Namespace
