' The host's part (a stand-in for the host GIS application): loads the plug-in, shows its menu and
' toolbar, starts its commands, and lists and runs its geoprocessing tools the way the host would.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing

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
            Case "tools"
                Tools()
            Case "run"
                Dim overwrite As Boolean = args.Length > 1 AndAlso args(1) = "--overwrite"
                Dim rest As String() = args.Skip(If(overwrite, 2, 1)).ToArray()
                If rest.Length < 1 Then Return Usage()
                Return Run(rest(0), rest.Skip(1).ToArray(), overwrite)
            Case Else
                Return Usage()
        End Select
        Return 0
    End Function

    Function Usage() As Integer
        Console.Error.WriteLine("usage: Host.exe menu | click <ProgId or class name> [layer.shp ...] | tools | run [--overwrite] <tool name> [value|# ...]")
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
        ' ArcMap finds a command by its ProgId or by its GUID, with or without braces. This loop
        ' also answers to the class's short or full name, so a key can match here that the real
        ' host would not resolve.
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
            Dim ws = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory().OpenFromFile(IO.Path.GetDirectoryName(IO.Path.GetFullPath(path)), 0), IFeatureWorkspace)
            map.AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.Name = IO.Path.GetFileNameWithoutExtension(path), .FeatureClass = ws.OpenFeatureClass(IO.Path.GetFileName(path))})
        Next
        Dim cmd As BaseCommand = CType(Activator.CreateInstance(t), BaseCommand)
        cmd.OnCreate(app)
        Console.WriteLine("Enabled: {0}", cmd.Enabled)
        Console.WriteLine("Caption: {0}", cmd.Caption)
        cmd.OnClick()
        If TypeOf cmd Is ESRI.ArcGIS.SystemUI.IToolControl Then ShowOnToolbar(CType(cmd, ESRI.ArcGIS.SystemUI.IToolControl))
        Return 0
    End Function

    ''' <summary>The tools the plug-in's function factory publishes: name, then display name.</summary>
    Sub Tools()
        Dim names As IEnumGPName = New QuavaTec.FunctionFactory().GetFunctionNames()
        Dim name As IGPName = names.Next()
        Do While name IsNot Nothing
            Console.WriteLine("{0}  ({1})", name.Name, name.DisplayName)
            name = names.Next()
        Loop
    End Sub

    ''' <summary>
    ''' Takes the tool from the plug-in's factory, sets its parameters from the texts in order (# or
    ''' a missing text leaves one empty), asks IsLicensed, validates and, without errors, executes.
    ''' </summary>
    Function Run(ByVal toolName As String, ByVal values As String(), ByVal overwrite As Boolean) As Integer
        Dim tool As IGPFunction = New QuavaTec.FunctionFactory().GetFunction(toolName)
        If tool Is Nothing Then
            Console.Error.WriteLine("no tool of the plug-in is named " & toolName)
            Return 1
        End If
        Dim params As ESRI.ArcGIS.esriSystem.IArray = tool.ParameterInfo
        For i As Integer = 0 To Math.Min(values.Length, params.Count) - 1
            If values(i) = "#" Then Continue For
            Dim problem As IGPMessage = CType(params.Element(i), IGPParameter).Value.SetAsText(values(i))
            If problem.IsError Then Return Report("Value " & i, problem.Description, 1)
        Next
        If Not tool.IsLicensed() Then Return Report(tool.Name, "is not licensed; the host does not run it.", 1)
        Dim env As New GPEnvironmentManager With {.OverwriteOutput = overwrite}
        Dim checks As IGPMessages = tool.Validate(params, True, env)
        Print("Validate", checks)
        If checks.MaxSeverity = esriGPMessageType.esriGPMessageTypeError Then Return 1
        Dim messages As New GPMessages
        ' The tracker handed to Execute always returns True from Continue. A run here can never be
        ' cancelled, unlike in ArcGIS, where a user's cancel makes Continue return False.
        tool.Execute(params, New ESRI.ArcGIS.Display.CancelTracker, env, messages)
        Print("Execute", messages)
        Return If(messages.MaxSeverity = esriGPMessageType.esriGPMessageTypeError, 1, 0)
    End Function

    Function Report(ByVal subject As String, ByVal text As String, ByVal code As Integer) As Integer
        Console.WriteLine("{0}: {1}", subject, text)
        Return code
    End Function

    Sub Print(ByVal stage As String, ByVal messages As IGPMessages)
        Console.WriteLine("{0}: {1} message(s)", stage, Enumerable.Range(0, messages.Count).Count(Function(i) messages.GetMessage(i).Type <> esriGPMessageType.esriGPMessageTypeEmpty))
        For i As Integer = 0 To messages.Count - 1
            Dim m As IGPMessage = messages.GetMessage(i)
            If m.Type <> esriGPMessageType.esriGPMessageTypeEmpty Then Console.WriteLine("  [{0}] {1}: {2}", i, m.Type.ToString().Replace("esriGPMessageType", ""), m.Description)
        Next
    End Sub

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
