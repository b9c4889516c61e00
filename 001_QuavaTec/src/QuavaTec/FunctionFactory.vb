Namespace QuavaTec
''' <summary>
''' The plug-in's function factory: the host reaches the geoprocessing tools only through it. It
''' publishes each tool of the plug-in that is in the build, by its Name, and creates it.
''' </summary>
Public Class FunctionFactory
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory

    ''' <summary>
    ''' The tools in the build, by the tool number their FullName passes to NameFactory. A tool
    ''' that comes into the build adds its line here.
    ''' </summary>
    Private Shared ReadOnly Tools As New SortedDictionary(Of Integer, Func(Of ESRI.ArcGIS.Geoprocessing.IGPFunction)) From {
        {2, Function() New LORBEVANCalculate},
        {3, Function() New LORBEVANPointToPolyline},
        {10, Function() New LORBEVANCleanPseudo},
        {17, Function() New LORBEVANPointsToPolygons},
        {19, Function() New LORBEVANBuildThiessen},
        {43, Function() New LORBEVANPolygonCoordinates},
        {44, Function() New LORBEVANPolylineCoordinates},
        {45, Function() New LORBEVANSplitPolylinesWithFeatureClass},
        {59, Function() New LORBEVANSnapPolylines},
        {63, Function() New LORBEVANPointGridExtents},
        {64, Function() New LORBEVANVectorGridExtents},
        {84, Function() New LORBEVANExportToGoogleEarth},
        {89, Function() New LORBEVANPolygonCharacteristics},
        {94, Function() New LORBEVANSplitPolylines},
        {131, Function() New LORBEVANRedefineFields},
        {136, Function() New LORBEVANDissolvePolygons}}

    ''' <summary>A new tool of the number, Nothing when no tool of the build has it.</summary>
    Friend Shared Function CreateTool(ByVal index As Integer) As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Dim pCreate As Func(Of ESRI.ArcGIS.Geoprocessing.IGPFunction) = Nothing
        If Not Tools.TryGetValue(index, pCreate) Then Return Nothing
        Return pCreate()
    End Function

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.Name
        Get
            Return GetType(FunctionFactory).Assembly.GetName().Name
        End Get
    End Property

    Public ReadOnly Property [Alias]() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.Alias
        Get
            Return Name
        End Get
    End Property

    Public ReadOnly Property CLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.CLSID
        Get
            Return New ESRI.ArcGIS.esriSystem.UIDClass With {.Value = "{" & GetType(FunctionFactory).GUID.ToString() & "}"}
        End Get
    End Property

    ''' <summary>The tool whose Name is the name, Nothing when none is.</summary>
    Public Function GetFunction(ByVal name As String) As ESRI.ArcGIS.Geoprocessing.IGPFunction Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.GetFunction
        For Each pCreate As Func(Of ESRI.ArcGIS.Geoprocessing.IGPFunction) In Tools.Values
            Dim pTool As ESRI.ArcGIS.Geoprocessing.IGPFunction = pCreate()
            If pTool.Name = name Then Return pTool
        Next
        Return Nothing
    End Function

    Public Function GetFunctionName(ByVal name As String) As ESRI.ArcGIS.Geoprocessing.IGPName Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.GetFunctionName
        Dim pTool As ESRI.ArcGIS.Geoprocessing.IGPFunction = GetFunction(name)
        If pTool Is Nothing Then Return Nothing
        Return CType(pTool.FullName, ESRI.ArcGIS.Geoprocessing.IGPName)
    End Function

    Public Function GetFunctionNames() As ESRI.ArcGIS.Geoprocessing.IEnumGPName Implements ESRI.ArcGIS.Geoprocessing.IGPFunctionFactory.GetFunctionNames
        Dim pNames As New List(Of ESRI.ArcGIS.Geoprocessing.IGPName)
        For Each pCreate As Func(Of ESRI.ArcGIS.Geoprocessing.IGPFunction) In Tools.Values
            pNames.Add(CType(pCreate().FullName, ESRI.ArcGIS.Geoprocessing.IGPName))
        Next
        Return New ESRI.ArcGIS.Geoprocessing.EnumGPName(pNames)
    End Function
End Class
End Namespace
