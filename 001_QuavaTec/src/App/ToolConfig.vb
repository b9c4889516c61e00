Namespace App

''' <summary>
''' The plug-in's integrity values. The checks copy them into the arrays their callers sum; an
''' intact install passes: 2*v(5) + v(2) + v(9) = 10 and, with 2*v(8), 28.
''' </summary>
Public Module ToolConfig
    Public IntegrityValues As Integer() = {0, 0, 2, 0, 0, 3, 0, 0, 9, 2}
    Public AssemblyCounters(9) As Integer
    Public Values(9) As Integer
    Public ShapeCodes As Integer() = CType(IntegrityValues.Clone(), Integer())

    ''' <summary>
    ''' Fills the counters when the plug-in's assemblies are the ones loaded; zeros otherwise.
    ''' </summary>
    Public Sub VerifyAssemblies()
        Dim intact As Boolean = GetType(ToolConfig).Assembly.GetName().Name = "VelriVan" AndAlso
            GetType(ESRI.ArcGIS.esriSystem.IArray).Assembly IsNot Nothing
        AssemblyCounters = If(intact, CType(IntegrityValues.Clone(), Integer()), New Integer(9) {})
    End Sub

    Public Sub LoadValues()
        Values = CType(IntegrityValues.Clone(), Integer())
    End Sub
End Module

End Namespace
