Namespace App

''' <summary>Error and notice helpers shared by the commands, tools and wizards.</summary>
Partial Public Module ErrorReporter
    Public LastError As String = ""

    ''' <summary>The Validate prologue: clears the errors of earlier runs.</summary>
    Public Sub ClearErrors()
        LastError = ""
    End Sub

    ''' <summary>The failure notice of a gate: logged, with no GP error.</summary>
    Public Function ShowError(ByVal text As String) As Boolean
        LastError = text
        Return MessageHelper.LogAction(text, StringTable.GetString(148), False)
    End Function

    ''' <summary>The text appended to an error description: the plug-in's name and version.</summary>
    Public Function GetErrorLocation() As String
        Return " (" & GetType(ErrorReporter).Assembly.GetName().Name & " " & GetType(ErrorReporter).Assembly.GetName().Version.ToString() & ")"
    End Function

    ''' <summary>Lets go of a host object; there is no COM here, so only the reference is dropped.</summary>
    Public Sub ReleaseComObject(ByRef o As Object)
        o = Nothing
    End Sub

    ''' <summary>Refreshes the integrity values the tool control tests.</summary>
    Public Sub VerifyAssembly()
        ToolConfig.VerifyAssemblies()
        ToolConfig.ShapeCodes = ToolConfig.AssemblyCounters
    End Sub
End Module

End Namespace
