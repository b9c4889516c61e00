Namespace My.Resources

    ''' <summary>The dissolve tool's display name (ResGPDissolv.resx).</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module ResGPDissolv
        Friend ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("ResGPDissolv", GetType(ResGPDissolv).Assembly)

        Friend ReadOnly Property LORBEVANDissolvePolygonsDisplayName() As String = ResourceManager.GetString("LORBEVANDissolvePolygonsDisplayName")
    End Module

End Namespace
