' Adds an ArcMap command that opens the log viewer form as a modal dialog. COM register and
' unregister hooks place it in the ArcMap command category under a GUID-based key. The constructor
' reads one string-table entry for caption, message and tooltip, and OnCreate enables the command
' only when the host is ArcMap. Each click builds, centers, shows and disposes a new form.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports App
Namespace QuavaTec
<ComClass(ETGWViewlog.ClassId, ETGWViewlog.InterfaceId, ETGWViewlog.EventsId), _
 ProgId("VelriVan.ETGWViewlog")> _
Public NotInheritable Class ETGWViewlog
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "ED1CAC19-15D2-4912-9271-5EEC6B6C2396"
    Public Const InterfaceId As String = "6B1BCD13-FEB9-4176-B4B4-D5641C1DE94D"
    Public Const EventsId As String = "1076D69D-2BCE-4c7c-947C-71DC7C96DE9D"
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
        ' The format pattern at table index 1 receives the type's GUID; unregistration builds the
        ' identical key.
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
        ' Caption, message and tooltip share one entry, so changing that entry changes all three.
        m_caption = StringTable.GetString(1898)  'localizable text 
        m_message = StringTable.GetString(1898)  'localizable text
        m_toolTip = StringTable.GetString(1898)  'localizable text 
        m_name = StringTable.GetString(1925)   'unique id, non-localizable

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' With no hook the method returns before storing the application or touching the enabled
        ' flag.
        If hook Is Nothing Then
            Exit Sub
        End If
        ' The cast throws if hook is not an IApplication, before the ArcMap type test runs.
        m_application = CType(hook, IApplication)

        '
        ' Disable if not ArcMap
        '
        If TypeOf hook Is IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub

    ''' <summary>
    ''' A callback method that is called when this command is invoked
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim left As Integer, top As Integer
        Dim fET As New frmViewLog
        Dim formWidth As Integer = fET.Width
        Dim formHeight As Integer = fET.Height
        If Not fET Is Nothing And Not (fET.IsDisposed) Then
            ' left and top start at 0 and are used only when CalculateCenterForm returns True;
            ' otherwise the form opens at its own default position.
            If ErrorReporter.CalculateCenterForm(left, top, formWidth, formHeight) Then
                fET.Left = left
                fET.Top = top
            End If
            fET.ShowDialog()
            ' Dispose after ShowDialog is needed because a modal form is only hidden, not
            ' disposed, when it closes.
            fET.Dispose()
        End If
    End Sub

End Class
End Namespace
