' Adds an ArcMap command whose action depends on admin mode. In admin mode it releases the license
' held by AppGlobals.ArcGISAdmin; otherwise it opens the frmVelriVanSerial dialog. The constructor
' picks caption and tooltip texts for the same mode. OnCreate applies the counter check and the
' ArcMap hook test, and OnClick wraps both branches in one error handler.
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports App
Namespace QuavaTec
<ComClass(ETGWRegister.ClassId, ETGWRegister.InterfaceId, ETGWRegister.EventsId), _
  ProgId("VelriVan.ETGWRegister")> _
Public NotInheritable Class ETGWRegister
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "5d8c6a22-cf8e-42b3-8999-f503102f9a7d"
    Public Const InterfaceId As String = "3143caa1-57d9-4620-9622-20e2c2d0fe6e"
    Public Const EventsId As String = "a5acdabb-b7c9-4ee2-a867-5dcee4d25d27"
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
        ' The mode is read once, at construction, so the caption and tooltip stay as chosen even
        ' if the mode changes later.
        If AppGlobals.ApplicationAdm Then
            m_caption = StringTable.GetString(1449)
            m_message = StringTable.GetString(1449)
            m_toolTip = StringTable.GetString(1449)
        Else
            m_caption = StringTable.GetString(1480)
            m_message = StringTable.GetString(1497)
            m_toolTip = StringTable.GetString(1497)
        End If

        m_name = StringTable.GetString(1558)
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Call ToolConfig.VerifyAssemblies()

        ' The same weighted counter sum must equal 28 before the hook is even examined.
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
        ' Filled by CalculateCenterForm through ByRef arguments and applied only when it succeeds.
        Dim x, y As Integer
        ' Errors from either branch are reported through the plug-in's error notice.
        Try
            If AppGlobals.ApplicationAdm Then
                ' Without an ArcGISAdmin object nothing happens and no message appears. The
                ' confirmation at entry 1388 is shown only when ReleaseLicense returns True.
                If Not AppGlobals.ArcGISAdmin Is Nothing Then
                    If AppGlobals.ArcGISAdmin.ReleaseLicense() Then
                        Dim box As MsgBoxResult = MsgBox(StringTable.GetString(1388))
                    End If
                End If
            Else
                Dim frmSerial As New frmVelriVanSerial

                Dim wSerial As Integer = frmSerial.Width
                Dim hSerial As Integer = frmSerial.Height

                If ErrorReporter.CalculateCenterForm(x, y, wSerial, hSerial) Then
                    frmSerial.Left = x
                    frmSerial.Top = y
                End If

                ' The dialog result is not examined; whatever the serial dialog does happens
                ' inside the form, which is disposed once it closes.
                Dim dialRes As DialogResult = frmSerial.ShowDialog
                frmSerial.Dispose()
            End If
        Catch ex As Exception
            ' The reported text is Err.Description followed by the location string from
            ' ErrorReporter.GetErrorLocation.
            ErrorReporter.ShowError(Err.Description & ErrorReporter.GetErrorLocation())
        End Try
    End Sub


End Class
End Namespace
