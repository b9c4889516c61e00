Namespace App

''' <summary>The name objects of the plug-in's geoprocessing tools.</summary>
Partial Public Module NameFactory
    ''' <summary>
    ''' The name the function factory publishes for the tool of the number (the number its FullName
    ''' passes); Nothing when no tool of the build has it.
    ''' </summary>
    Public Function CreateFunctionName(ByVal index As Integer) As ESRI.ArcGIS.esriSystem.IName
        Dim pTool As ESRI.ArcGIS.Geoprocessing.IGPFunction = QuavaTec.FunctionFactory.CreateTool(index)
        If pTool Is Nothing Then Return Nothing
        Dim pName As New ESRI.ArcGIS.Geoprocessing.GPFunctionNameClass
        pName.Factory = New QuavaTec.FunctionFactory
        pName.Name = pTool.Name
        pName.DisplayName = pTool.DisplayName
        pName.Category = pName.Factory.Alias
        Return pName
    End Function
End Module

End Namespace
