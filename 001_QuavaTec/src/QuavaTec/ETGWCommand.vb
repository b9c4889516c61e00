' Adds an ArcMap toolbar control that embeds a panel from ApplicationHost.ToolForm rather than
' acting on click. OnCreate stores the hook in ApplicationHost and sets m_enabled by the same
' admin-state rule as ETGWAlternative. The Enabled override always returns True, so ArcMap treats
' the control as enabled in any case. ArcMap asks hWnd for the window to embed. OnDrop limits
' where the control may be placed.
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports App

Namespace QuavaTec
<ComClass(ETGWCommand.ClassId, ETGWCommand.InterfaceId, ETGWCommand.EventsId), _
  ProgId("VelriVan.ETGWCommand")> _
Public NotInheritable Class ETGWCommand
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
    Implements IToolControl

#Region "COM GUIDs"
  ' These  GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "2258066f-27c7-4cc4-8ffc-d321a661dc6a"
  Public Const InterfaceId As String = "b3e4613e-87e5-4606-9824-8af44a15f8be"
  Public Const EventsId As String = "eb7e279d-f3ea-4d3e-830c-25858c3731c2"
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
        Application.DoEvents()

        m_category = StringTable.GetString(148)
        ' The caption reuses the category text at entry 148.
        m_caption = StringTable.GetString(148)
        m_message = StringTable.GetString(536)
        m_toolTip = StringTable.GetString(536)
        m_name = StringTable.GetString(628)
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook Is Nothing Then Return

        pApp = CType(hook, IApplication)

        ' Published to ApplicationHost before the enabled state is decided, the same as in
        ' ETGWAlternative.
        ApplicationHost.MxApplication = CType(hook, IMxApplication)

        If TypeOf hook Is IMxApplication Then

            Dim pAdm As Boolean = False
            Dim admstate As String = TempPathHelpers.GetAdmState()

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

    ''' <summary>
    ''' ErrorReporter.VerifyAssembly runs first. The weighted sum 2·s5 + s2 + s9 must then equal 10;
    ''' on a mismatch controlHandle is still 0, which gives ArcMap no window to host.
    ''' </summary>
    ReadOnly Property hWnd() As Integer Implements IToolControl.hWnd
        Get
            Dim controlHandle As Integer
            Call ErrorReporter.VerifyAssembly()
            Dim hostHandle As Integer
            If 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) <> 10 Then
                Return controlHandle
            Else
                hostHandle = ApplicationHost.ToolForm.Handle.ToInt32()
                ' The embedded window is the ToolPanel inside ToolForm, not the form itself; its
                ' handle is narrowed to 32 bits with ToInt32.
                controlHandle = ApplicationHost.ToolForm.ToolPanel.Handle.ToInt32()
                Return controlHandle
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns True only for toolbars. For menus and other bar types the function ends without a
    ''' Return and yields the default False, so the control cannot be dropped there.
    ''' </summary>
    Friend Function OnDrop(ByVal barType As esriCmdBarType) As Boolean Implements IToolControl.OnDrop
        If barType = esriCmdBarType.esriCmdBarTypeToolbar Then Return True
    End Function
    ''' <summary>
    ''' Nothing happens when the control gets focus; the completion notifier is ignored.
    ''' </summary>
    Public Sub OnFocus(ByVal complete As ICompletionNotify) Implements IToolControl.OnFocus
    End Sub

    ''' <summary>
    ''' This override takes precedence over m_enabled, so the value OnCreate computes does not reach
    ''' ArcMap through this property.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property

  ''' <summary>
  ''' A click does nothing; the control's behaviour lives in the hosted panel.
  ''' </summary>
  Public Overrides Sub OnClick()
  End Sub

End Class
End Namespace
