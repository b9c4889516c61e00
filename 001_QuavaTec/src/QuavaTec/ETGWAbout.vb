' Adds an ArcMap command that opens an about dialog with license details. The constructor fills
' the command's category, caption, message, tooltip and name from StringTable. OnCreate enables
' the command only when the counter check passes and the hook is an ArcMap application. OnClick
' builds frmAbout, fills it according to AppGlobals.ApplicationAdm, centres it and shows it
' modally. The shared registration methods add or remove the class GUID in the ArcMap command
' category when the assembly is registered for COM.
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports App

Namespace QuavaTec
<ComClass(ETGWAbout.ClassId, ETGWAbout.InterfaceId, ETGWAbout.EventsId), _
  ProgId("VelriVan.ETGWAbout")> _
Public NotInheritable Class ETGWAbout
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
  ' These  GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "ac658b72-0dbd-43cc-9e19-0a49915cfa83"
  Public Const InterfaceId As String = "20b43b78-9aa5-46b1-81d8-331651e945d5"
  Public Const EventsId As String = "12043a94-3017-4c63-a5f7-4c33491d12fa"
#End Region

    ''' <summary>
    ''' Host application, stored by OnCreate once the checks pass.
    ''' </summary>
    Private pApp As IApplication

#Region "COM Registration Function(s)"
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub RegisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryRegistration(registerType)
  End Sub

  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub UnregisterFunction(ByVal registerType As Type)
    ' Required for ArcGIS Component Category Registrar support
    ArcGISCategoryUnregistration(registerType)
  End Sub

#Region "ArcGIS Component Category Registrar generated code"
  Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
    ' The class GUID is formatted into the pattern held at StringTable entry 1, and the resulting
    ' key is registered with MxCommands, which is what makes ArcMap list the command.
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
    ' Caption, message and tooltip all share the text at entry 307.
    m_caption = StringTable.GetString(307)
    m_message = StringTable.GetString(307)
    m_toolTip = StringTable.GetString(307)
    m_name = StringTable.GetString(346)
  End Sub

  Public Overrides Sub OnCreate(ByVal hook As Object)
    Call ToolConfig.VerifyAssemblies()

    ' VerifyAssemblies runs first so the counters are filled before they are read. The weighted
    ' sum 2·c5 + c2 + c9 + 2·c8 must be exactly 28, otherwise the command stays disabled and the
    ' hook is never stored.
    If 2 * ToolConfig.AssemblyCounters(5) + ToolConfig.AssemblyCounters(2) + ToolConfig.AssemblyCounters(9) + 2 * ToolConfig.AssemblyCounters(8) <> 28 Then
      m_enabled = False
      Return
    End If

        ' With no hook, m_enabled keeps whatever value it already had.
        If hook Is Nothing Then Return

        pApp = CType(hook, IApplication)

        ' Only an IMxApplication hook enables the command; any other host leaves it disabled.
        If TypeOf hook Is IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub


    Public Overrides Sub OnClick()
        Dim pETGWAbout As New frmAbout
        Dim licenseInfo As String = String.Empty
        Dim serial As String = String.Empty

        ' In admin mode the form shows edition and license state and hides installation, serial
        ' and the register button; the other branch shows them instead.
        If AppGlobals.ApplicationAdm Then
            Dim nEdition As String = TempPathHelpers.GetReg(StringTable.GetString(64))
            Dim ePath As String = TempPathHelpers.GetReg(StringTable.GetString(81))

            pETGWAbout.cededitiontext.Text = pETGWAbout.cededitiontext.Text & StringTable.GetString(110)


            pETGWAbout.labinstallation.Visible = False
            pETGWAbout.labserial.Visible = False
            pETGWAbout.butregister.Visible = False

            ' A non-numeric registry value is replaced by StringTable entry 137 so CInt has
            ' something to convert; if that entry is not numeric either, CInt throws.
            If Not IsNumeric(nEdition) Then nEdition = StringTable.GetString(137)
            ' The result of the edition check picks which of two state texts, entry 184 or entry
            ' 257, is shown.
            If LicenseChecker.IsSucceeded(LicenseChecker.CheckEdition(StringTable.GetString(148), StringTable.GetString(175), ePath, CInt(nEdition))) Then
                pETGWAbout.licensestate.Text = StringTable.GetString(184)
            Else
                pETGWAbout.licensestate.Text = StringTable.GetString(257)
            End If
        Else

            ' GetInfo fills licenseInfo and serial through ByRef arguments. If it leaves them
            ' untouched, the labels show the empty strings they started with.
            Dim found As Boolean = LicenseChecker.GetInfo(licenseInfo, serial)

            pETGWAbout.labserial.Text = serial
            pETGWAbout.labinstallation.Text = licenseInfo
            pETGWAbout.licensestate.Text = StringTable.GetString(282)


            pETGWAbout.labinstallation.Visible = True
            pETGWAbout.labserial.Visible = True
            pETGWAbout.butregister.Visible = True

        End If


      Dim wAbout As Integer = pETGWAbout.Width
      Dim hAbout As Integer = pETGWAbout.Height
      Dim xAbout As Integer
      Dim yAbout As Integer
      ' The position is applied only when CalculateCenterForm reports success; otherwise the form
      ' keeps its default location.
      If ErrorReporter.CalculateCenterForm(xAbout, yAbout, wAbout, hAbout) Then
        pETGWAbout.Left = xAbout
        pETGWAbout.Top = yAbout
      End If

        pETGWAbout.ShowDialog()
        ' ShowDialog does not dispose a modal form, so it is disposed explicitly once closed.
        pETGWAbout.Dispose()
    End Sub

End Class
End Namespace
