' The host's part (a stand-in for the host GIS application): loads the plug-in, shows its menu and
' toolbar, and starts its commands the way the host would.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses

Module Host
    ReadOnly Plugin As Assembly = GetType(QuavaTec.ETGWMenu).Assembly

    <STAThread>
    Function Main(ByVal args As String()) As Integer
        Select Case If(args.Length > 0, args(0), "")
            Case "menu"
                ShowBar(New QuavaTec.ETGWMenu)
                ShowBar(New QuavaTec.ETGWToolbar)
            Case "click"
                If args.Length < 2 Then Return Usage()
                Return Click(args(1), args.Skip(2).ToArray())
            Case Else
                Return Usage()
        End Select
        Return 0
    End Function

    Function Usage() As Integer
        Console.Error.WriteLine("usage: Host.exe menu | click <ProgId or class name> [layer.shp ...]")
        Return 2
    End Function

    Sub ShowBar(ByVal bar As BaseCommandBar)
        Console.WriteLine("{0} ({1})", bar.Caption, bar.Name)
        For i As Integer = 0 To bar.Items.Count - 1
            If bar.GroupStarts(i) Then Console.WriteLine("  ----")
            Dim cmd As Type = FindCommand(bar.Items(i))
            Console.WriteLine("  {0}  -> {1}", bar.Items(i), If(cmd Is Nothing, "no command of the plug-in answers", cmd.FullName))
        Next
    End Sub

    ''' <summary>A class of the plug-in whose ProgId, GUID, name or full name is the key.</summary>
    Function FindCommand(ByVal key As String) As Type
        For Each t As Type In Plugin.GetTypes()
            Dim progId = t.GetCustomAttribute(Of ProgIdAttribute)()
            If (progId IsNot Nothing AndAlso String.Equals(progId.Value, key, StringComparison.OrdinalIgnoreCase)) _
                OrElse String.Equals("{" & t.GUID.ToString() & "}", key, StringComparison.OrdinalIgnoreCase) _
                OrElse String.Equals(t.GUID.ToString(), key, StringComparison.OrdinalIgnoreCase) _
                OrElse t.Name = key OrElse t.FullName = key Then
                Return t
            End If
        Next
        Return Nothing
    End Function

    Function Click(ByVal key As String, ByVal layers As String()) As Integer
        Dim t As Type = FindCommand(key)
        If t Is Nothing Then
            Console.Error.WriteLine("no command of the plug-in answers to " & key)
            Return 1
        End If
        Dim app As New ESRI.ArcGIS.ArcMapUI.MxApplication
        Dim map = CType(app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).FocusMap
        For Each path As String In layers
            map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.Name = IO.Path.GetFileNameWithoutExtension(path)})
        Next
        Dim cmd As BaseCommand = CType(Activator.CreateInstance(t), BaseCommand)
        cmd.OnCreate(app)
        Console.WriteLine("Enabled: {0}", cmd.Enabled)
        Console.WriteLine("Caption: {0}", cmd.Caption)
        cmd.OnClick()
        If TypeOf cmd Is ESRI.ArcGIS.SystemUI.IToolControl Then ShowOnToolbar(CType(cmd, ESRI.ArcGIS.SystemUI.IToolControl))
        Return 0
    End Function

    ''' <summary>Drops a tool control on a toolbar and shows the window it hands over in it.</summary>
    Sub ShowOnToolbar(ByVal tool As ESRI.ArcGIS.SystemUI.IToolControl)
        Console.WriteLine("OnDrop(toolbar): {0}", tool.OnDrop(ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar))
        Dim window = System.Windows.Forms.Control.FromHandle(New IntPtr(tool.hWnd))
        Console.WriteLine("Window: {0}", If(window Is Nothing, "none", window.Name))
        If window Is Nothing Then Return
        Dim bar As New System.Windows.Forms.Form With {.Text = "Toolbar", .ClientSize = window.Size}
        bar.Controls.Add(window)
        bar.ShowDialog()
    End Sub
End Module
