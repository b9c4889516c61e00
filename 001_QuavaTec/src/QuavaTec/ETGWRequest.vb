' Adds an ArcMap command that opens one of two modal request forms, chosen by
' LicenseInfo.IsRegistered. COM register and unregister hooks place the class in the ArcMap
' command category under a key built from its GUID. The constructor takes caption, message and
' tooltip from one of two string-table entries, depending on the same flag. OnCreate enables the
' command only when a weighted sum of loaded ToolConfig values equals 28 and the host is ArcMap.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports App
Namespace QuavaTec
<ComClass(ETGWRequest.ClassId, ETGWRequest.InterfaceId, ETGWRequest.EventsId), _
 ProgId("VelriVan.ETGWRequest")> _
Public NotInheritable Class ETGWRequest

    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "207b9e81-3f1a-4238-a7f2-d044055b3a01"
    Public Const InterfaceId As String = "c5d70a1b-0f2e-4872-b028-221598669327"
    Public Const EventsId As String = "ae24b87b-410c-4729-acdc-7c36d2a6fe42"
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
        ' The string-table entry at index 1 is a format pattern that receives the type's GUID;
        ' registration and unregistration build the same key, so one undoes the other.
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
        ' Set the basic properties of the this command.
        m_category = StringTable.GetString(148)   'localizable text
        ' The registration state is read once, at construction, so a later change in
        ' LicenseInfo.IsRegistered shows in the texts only on a new instance.
        If LicenseInfo.IsRegistered Then
            m_caption = StringTable.GetString(1583)  'localizable text
            m_message = StringTable.GetString(1583)  'localizable text 
            m_toolTip = StringTable.GetString(1583)  'localizable text
        Else
            m_caption = StringTable.GetString(1634)  'localizable text
            m_message = StringTable.GetString(1634)  'localizable text
            m_toolTip = StringTable.GetString(1634)  'localizable text
        End If

        m_name = StringTable.GetString(1673)   'unique id, non-localizable

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' LoadValues must run before Values is read. For example, Values(5)=5, Values(2)=4,
        ' Values(9)=6 and Values(8)=4 give 10+4+6+8=28 and pass. Any other sum disables the
        ' command and returns before the hook is examined.
        ToolConfig.LoadValues()
        Dim checkSum = 0
        checkSum = 2 * ToolConfig.Values(5) + ToolConfig.Values(2) + ToolConfig.Values(9) + 2 * (ToolConfig.Values(8))
        If Not (checkSum = 28) Then
            m_enabled = False
            Exit Sub
        End If

        If Not hook Is Nothing Then
            ' The cast throws if hook isn't an IApplication; when hook is Nothing the enabled flag
            ' is left as it was.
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
        ' Any exception from building or showing either dialog is reported through the plug-in's
        ' error notice, so a click never passes errors to the host.
        Try
            If LicenseInfo.IsRegistered Then
                Dim fRequest As New ETGWRegisteredRequestForm
                ' A manual start position makes the dialog open at the form's own Location rather
                ' than one Windows picks.
                fRequest.StartPosition = FormStartPosition.Manual
                fRequest.ShowDialog()
                fRequest.Dispose()
            Else
                Dim fET As New ETGWRequestForm
                Dim formWidth As Integer = fET.Width
                Dim formHeight As Integer = fET.Height
                ' left and top start at 0 and are applied only when CalculateCenterForm returns
                ' True; otherwise the form keeps its designer position.
                If ErrorReporter.CalculateCenterForm(left, top, formWidth, formHeight) Then
                    fET.Left = left
                    fET.Top = top
                End If
                Dim ret As DialogResult = fET.ShowDialog()
                fET.Dispose()
            End If


        Catch
            ErrorReporter.ShowError(Err.Description & ErrorReporter.GetErrorLocation())
        End Try
    End Sub
End Class
End Namespace
