Namespace App

Partial Public Module ApplicationHost
    ''' <summary>
    ''' The workspace chooser of the KML import: a folder dialog titled caption, owned by owner. OK fills
    ''' ctx with the folder, its category (113138 for a .gdb folder, 113105 for an .mdb one, 113092 for a
    ''' folder of shapefiles) and wsValid True; cancel returns False and leaves wsValid False.
    ''' </summary>
    Public Function ChooseWorkspace(ByVal caption As String, ByRef ctx As ExportContext, ByVal owner As Form) As Boolean
        ctx.wsValid = False
        Using pDialog As New FolderBrowserDialog With {.Description = caption}
            If pDialog.ShowDialog(owner) <> DialogResult.OK Then Return False
            ctx.wsName = pDialog.SelectedPath
        End Using
        Select Case IO.Path.GetExtension(ctx.wsName).ToLowerInvariant()
            Case ".gdb" : ctx.wsCategory = StringTable.GetString(113138)
            Case ".mdb" : ctx.wsCategory = StringTable.GetString(113105)
            Case Else : ctx.wsCategory = StringTable.GetString(113092)
        End Select
        ctx.wsValid = True
        Return True
    End Function

    ''' <summary>
    ''' There is no COM: the class of the program (the plug-in or the host's API) whose ProgId attribute
    ''' is progId; Nothing when none has it, as for an unregistered ProgId.
    ''' </summary>
    Public Function GetTypeFromProgID(ByVal progId As String) As Type
        For Each pAssembly As Reflection.Assembly In {GetType(ApplicationHost).Assembly, GetType(ESRI.ArcGIS.Geodatabase.IWorkspaceFactory).Assembly}
            For Each pType As Type In pAssembly.GetTypes()
                Dim pAttribute = CType(Attribute.GetCustomAttribute(pType, GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)
                If pAttribute IsNot Nothing AndAlso String.Equals(pAttribute.Value, progId, StringComparison.OrdinalIgnoreCase) Then Return pType
            Next
        Next
        Return Nothing
    End Function
End Module

End Namespace
