' Stand-in for the host GIS's API: ESRI.ArcGIS.Geoprocessing. Tools (IGPFunction) are reached
' through a function factory; parameters hold values set from text; GPUtilities validates values,
' opens the datasets behind them and packs derived outputs (values are in GPValues.vb).
Imports System.IO
Imports System.Linq
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geoprocessing

    Public Enum esriGPParameterDirection
        esriGPParameterDirectionInput = 0
        esriGPParameterDirectionOutput = 1
    End Enum

    Public Enum esriGPParameterType
        esriGPParameterTypeRequired = 0
        esriGPParameterTypeOptional = 1
        esriGPParameterTypeDerived = 2
    End Enum

    Public Interface IGPEnvironmentManager
    End Interface

    Public Interface IGeoProcessorSettings
        Property OverwriteOutput() As Boolean
    End Interface

    ''' <summary>The environment the host hands to Validate and Execute.</summary>
    Public Class GPEnvironmentManager
        Implements IGPEnvironmentManager, IGeoProcessorSettings
        Public Property OverwriteOutput() As Boolean Implements IGeoProcessorSettings.OverwriteOutput
    End Class

    Public Interface IGPFunction
        ReadOnly Property DisplayName() As String
        ReadOnly Property FullName() As IName
        ReadOnly Property HelpContext() As Integer
        ReadOnly Property HelpFile() As String
        ReadOnly Property MetadataFile() As String
        ReadOnly Property Name() As String
        ReadOnly Property DialogCLSID() As UID
        Function GetRenderer(ByVal pParam As IGPParameter) As Object
        Function IsLicensed() As Boolean
        ReadOnly Property ParameterInfo() As IArray
        Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages
        Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages)
    End Interface

    Public Interface IGPName
        Property Name() As String
        Property DisplayName() As String
        Property Category() As String
        Property Description() As String
        Property Factory() As IGPFunctionFactory
    End Interface

    Public Interface IGPFunctionName
        Inherits IGPName
    End Interface

    ''' <summary>A tool's name as its factory publishes it; Open creates the tool.</summary>
    Public Class GPFunctionName
        Implements IGPFunctionName, IName
        Public Property Name() As String Implements IGPName.Name
        Public Property DisplayName() As String Implements IGPName.DisplayName
        Public Property Category() As String Implements IGPName.Category
        Public Property Description() As String Implements IGPName.Description
        Public Property Factory() As IGPFunctionFactory Implements IGPName.Factory

        Public ReadOnly Property NameString() As String Implements IName.NameString
            Get
                Return Name
            End Get
        End Property

        Public Function Open() As IGPFunction
            Return Factory.GetFunction(Name)
        End Function
    End Class

    Public Class GPFunctionNameClass
        Inherits GPFunctionName
    End Class

    Public Interface IEnumGPName
        Function [Next]() As IGPName
        Sub Reset()
    End Interface

    ''' <summary>The names in a list, one after the other; Nothing at the end.</summary>
    Public Class EnumGPName
        Implements IEnumGPName
        Private ReadOnly m_names As List(Of IGPName)
        Private m_next As Integer

        Public Sub New(ByVal names As IEnumerable(Of IGPName))
            m_names = names.ToList()
        End Sub

        Public Function [Next]() As IGPName Implements IEnumGPName.Next
            If m_next >= m_names.Count Then Return Nothing
            m_next += 1
            Return m_names(m_next - 1)
        End Function

        Public Sub Reset() Implements IEnumGPName.Reset
            m_next = 0
        End Sub
    End Class

    ''' <summary>How the host reaches a plug-in's tools.</summary>
    Public Interface IGPFunctionFactory
        ReadOnly Property Name() As String
        ReadOnly Property [Alias]() As String
        ReadOnly Property CLSID() As UID
        Function GetFunction(ByVal name As String) As IGPFunction
        Function GetFunctionName(ByVal name As String) As IGPName
        Function GetFunctionNames() As IEnumGPName
    End Interface

    Public Interface IGPParameter
        Property Name() As String
        Property DisplayName() As String
        Property DataType() As IGPDataType
        Property Value() As IGPValue
        Property Direction() As esriGPParameterDirection
        Property ParameterType() As esriGPParameterType
        Property Domain() As IGPDomain
        Property Enabled() As Boolean
        Property Altered() As Boolean
        Property Category() As String
        Property ControlCLSID() As UID
        ReadOnly Property Dependencies() As List(Of String)
    End Interface

    Public Interface IGPParameterEdit
        Inherits IGPParameter
        Sub AddDependency(ByVal name As String)
    End Interface

    Public Interface IGPParameterEdit3
        Inherits IGPParameterEdit
    End Interface

    Public Class GPParameter
        Implements IGPParameterEdit3
        Public Property Name() As String = "" Implements IGPParameter.Name
        Public Property DisplayName() As String = "" Implements IGPParameter.DisplayName
        Public Property DataType() As IGPDataType Implements IGPParameter.DataType
        Public Property Value() As IGPValue Implements IGPParameter.Value
        Public Property Direction() As esriGPParameterDirection Implements IGPParameter.Direction
        Public Property ParameterType() As esriGPParameterType Implements IGPParameter.ParameterType
        Public Property Domain() As IGPDomain Implements IGPParameter.Domain
        Public Property Enabled() As Boolean = True Implements IGPParameter.Enabled
        Public Property Altered() As Boolean Implements IGPParameter.Altered
        Public Property Category() As String Implements IGPParameter.Category
        Public Property ControlCLSID() As UID Implements IGPParameter.ControlCLSID
        Public ReadOnly Property Dependencies() As New List(Of String) Implements IGPParameter.Dependencies

        Public Sub AddDependency(ByVal name As String) Implements IGPParameterEdit.AddDependency
            Dependencies.Add(name)
        End Sub
    End Class

    Public Class GPParameterClass
        Inherits GPParameter
    End Class

    Public Interface IGPUtilities
        ''' <summary>
        ''' One message per parameter: an error for an empty required value, an input dataset that
        ''' does not exist, an output that exists while overwriting is off, or a value outside its
        ''' domain; an empty message otherwise.
        ''' </summary>
        Function InternalValidate(ByVal paramInfo As IArray, ByVal paramValues As IArray, ByVal updateValues As Boolean, ByVal validateDatasets As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages
        ''' <summary>A parameter's value (or the value itself); never Nothing for a parameter with a value.</summary>
        Function UnpackGPValue(ByVal value As Object) As IGPValue
        ''' <summary>Whether the dataset or folder a value names is on disk.</summary>
        Function Exists(ByVal value As IGPValue) As Boolean
        ''' <summary>Opens the feature class a layer or feature class value names; the filter is none.</summary>
        Sub DecodeFeatureLayer(ByVal value As IGPValue, ByRef featureClass As IFeatureClass, ByRef filter As IQueryFilter)
        ''' <summary>The value's data element, whose schema edits stay with the value; Nothing for other values.</summary>
        Function DecodeDETable(ByVal value As IGPValue) As IDETable
        ''' <summary>Makes the value the parameter's value (how Validate fills a derived output).</summary>
        Sub PackGPValue(ByVal value As IGPValue, ByVal parameter As IGPParameter)
        ''' <summary>Deletes the dataset a value names.</summary>
        Sub Delete(ByVal value As IGPValue)
    End Interface

    Public Interface IGPUtilities2
        Inherits IGPUtilities
    End Interface

    Public Interface IGPUtilities3
        Inherits IGPUtilities2
    End Interface

    Public Class GPUtilities
        Implements IGPUtilities3

        Public Function InternalValidate(ByVal paramInfo As IArray, ByVal paramValues As IArray, ByVal updateValues As Boolean, ByVal validateDatasets As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPUtilities.InternalValidate
            Dim msgs As New GPMessages
            Dim overwrite As Boolean = TypeOf envMgr Is IGeoProcessorSettings AndAlso CType(envMgr, IGeoProcessorSettings).OverwriteOutput
            For i As Integer = 0 To paramValues.Count - 1
                Dim def = CType(paramInfo.Element(i), IGPParameter), param = CType(paramValues.Element(i), IGPParameter)
                Dim v As IGPValue = param.Value
                Dim problem As IGPMessage = New GPMessage
                If param.ParameterType = esriGPParameterType.esriGPParameterTypeDerived Then
                ElseIf v Is Nothing OrElse v.IsEmpty() Then
                    If param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired Then problem = GPMessage.Failure(param.DisplayName & ": a value is required.")
                ElseIf validateDatasets AndAlso IsDataset(v) AndAlso param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput AndAlso Not Exists(v) Then
                    problem = GPMessage.Failure(param.DisplayName & ": " & v.GetAsText() & " does not exist.")
                ElseIf validateDatasets AndAlso IsDataset(v) AndAlso param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput AndAlso Exists(v) AndAlso Not overwrite Then
                    problem = GPMessage.Failure(param.DisplayName & ": " & v.GetAsText() & " already exists.")
                ElseIf If(param.Domain, def.Domain) IsNot Nothing Then
                    problem = If(param.Domain, def.Domain).MemberOf(v)
                    If problem.IsError Then problem.Description = param.DisplayName & ": " & problem.Description
                End If
                msgs.Add(problem)
            Next
            Return msgs
        End Function

        Private Shared Function IsDataset(ByVal v As IGPValue) As Boolean
            Return TypeOf v Is GPFeatureLayer OrElse TypeOf v Is DEFeatureClass
        End Function

        Public Function UnpackGPValue(ByVal value As Object) As IGPValue Implements IGPUtilities.UnpackGPValue
            If TypeOf value Is IGPParameter Then Return CType(value, IGPParameter).Value
            If TypeOf value Is IGPVariable Then Return CType(value, IGPVariable).Value
            Return CType(value, IGPValue)
        End Function

        Public Function Exists(ByVal value As IGPValue) As Boolean Implements IGPUtilities.Exists
            Dim path As String = value.GetAsText()
            Return path <> "" AndAlso (File.Exists(DEFeatureClass.ShapefileOf(path)) OrElse Directory.Exists(path) OrElse (TypeOf value Is DEFile AndAlso File.Exists(path)))
        End Function

        Public Sub DecodeFeatureLayer(ByVal value As IGPValue, ByRef featureClass As IFeatureClass, ByRef filter As IQueryFilter) Implements IGPUtilities.DecodeFeatureLayer
            featureClass = ShapefileClass.Open(DEFeatureClass.ShapefileOf(value.GetAsText()))
            filter = Nothing
        End Sub

        Public Function DecodeDETable(ByVal value As IGPValue) As IDETable Implements IGPUtilities.DecodeDETable
            If TypeOf value Is GPFeatureLayer Then Return CType(value, GPFeatureLayer).DataElement
            Return TryCast(value, IDETable)
        End Function

        Public Sub PackGPValue(ByVal value As IGPValue, ByVal parameter As IGPParameter) Implements IGPUtilities.PackGPValue
            parameter.Value = value
        End Sub

        Public Sub Delete(ByVal value As IGPValue) Implements IGPUtilities.Delete
            If TypeOf value Is DEFile Then File.Delete(value.GetAsText()) : Return
            Dim shp As String = DEFeatureClass.ShapefileOf(value.GetAsText())
            For Each ext As String In {".shp", ".shx", ".dbf", ".prj", ".cpg", ".sbn", ".sbx"}
                File.Delete(Path.ChangeExtension(shp, ext))
            Next
            ShapefileClass.Forget(shp)
        End Sub
    End Class

    Public Class GPUtilitiesClass
        Inherits GPUtilities
    End Class

    Public Interface IGPFeatureClassDomain
        Inherits IGPDomain
        Sub AddType(ByVal type As esriGeometryType)
    End Interface

    ''' <summary>Feature classes of the given shape types (checked when the dataset exists).</summary>
    Public Class GPFeatureClassDomain
        Implements IGPFeatureClassDomain
        Private ReadOnly m_types As New List(Of esriGeometryType)

        Public Sub AddType(ByVal type As esriGeometryType) Implements IGPFeatureClassDomain.AddType
            m_types.Add(type)
        End Sub

        Public Function MemberOf(ByVal value As IGPValue) As IGPMessage Implements IGPDomain.MemberOf
            Dim shp As String = DEFeatureClass.ShapefileOf(value.GetAsText())
            If Not File.Exists(shp) OrElse m_types.Contains(ShapefileClass.Open(shp).ShapeType) Then Return New GPMessage
            Return GPMessage.Failure("the feature type " & ShapefileClass.Open(shp).ShapeType.ToString() & " is not allowed.")
        End Function
    End Class

    Public Class GPFeatureClassDomainClass
        Inherits GPFeatureClassDomain
    End Class

    ''' <summary>Text values among the codes added.</summary>
    Public Class GPCodedValueDomain
        Implements IGPCodedValueDomain
        Private ReadOnly m_codes As New List(Of String)

        ''' <summary>
        ''' The name argument is dropped in this stub and only the code is kept, unlike the
        ''' ArcObjects coded value domain, which stores each code together with its display name.
        ''' </summary>
        Public Sub AddStringCode(ByVal code As String, ByVal name As String) Implements IGPCodedValueDomain.AddStringCode
            m_codes.Add(code)
        End Sub

        Public ReadOnly Property CodeCount() As Integer Implements IGPCodedValueDomain.CodeCount
            Get
                Return m_codes.Count
            End Get
        End Property

        Public Function MemberOf(ByVal value As IGPValue) As IGPMessage Implements IGPDomain.MemberOf
            If m_codes.Contains(value.GetAsText()) Then Return New GPMessage
            Return GPMessage.Failure("the value " & value.GetAsText() & " is not one of " & String.Join(", ", m_codes.Where(Function(c) c <> "")) & ".")
        End Function
    End Class

    Public Class GPCodedValueDomainClass
        Inherits GPCodedValueDomain
    End Class

    Public Interface IGPNumericDomain
        Inherits IGPDomain
        Property AllowEmpty() As Boolean
        Property LowLimit() As Double
        Property LowLimitInclusive() As Boolean
        Sub SetHighLimit(ByVal inclusive As Boolean, ByVal limit As Double)
    End Interface

    ''' <summary>Numbers within the limits set.</summary>
    Public Class GPNumericDomain
        Implements IGPNumericDomain
        Private m_high As Double = Double.PositiveInfinity
        Private m_highInclusive As Boolean = True
        Public Property AllowEmpty() As Boolean = True Implements IGPNumericDomain.AllowEmpty
        Public Property LowLimit() As Double = Double.NegativeInfinity Implements IGPNumericDomain.LowLimit
        Public Property LowLimitInclusive() As Boolean = True Implements IGPNumericDomain.LowLimitInclusive

        Public Sub SetHighLimit(ByVal inclusive As Boolean, ByVal limit As Double) Implements IGPNumericDomain.SetHighLimit
            m_highInclusive = inclusive
            m_high = limit
        End Sub

        Public Function MemberOf(ByVal value As IGPValue) As IGPMessage Implements IGPDomain.MemberOf
            Dim d As Double
            If Not Double.TryParse(value.GetAsText(), d) Then Return GPMessage.Failure("the value " & value.GetAsText() & " is not a number.")
            Dim aboveLow As Boolean = d > LowLimit OrElse (LowLimitInclusive AndAlso d = LowLimit)
            Dim belowHigh As Boolean = d < m_high OrElse (m_highInclusive AndAlso d = m_high)
            If aboveLow AndAlso belowHigh Then Return New GPMessage
            Return GPMessage.Failure("the value " & value.GetAsText() & " is out of the range " & LowLimit & " to " & m_high & ".")
        End Function
    End Class

    Public Class GPNumericDomainClass
        Inherits GPNumericDomain
    End Class

    Public Interface IGPFieldDomain
        Inherits IGPDomain
        Sub AddType(ByVal type As esriFieldType)
    End Interface

    ''' <summary>Field names; the types are checked by the tools against their own input.</summary>
    Public Class GPFieldDomain
        Implements IGPFieldDomain
        Friend ReadOnly Types As New List(Of esriFieldType)

        Public Sub AddType(ByVal type As esriFieldType) Implements IGPFieldDomain.AddType
            Types.Add(type)
        End Sub

        Public Function MemberOf(ByVal value As IGPValue) As IGPMessage Implements IGPDomain.MemberOf
            Return New GPMessage
        End Function
    End Class

    Public Class GPFieldDomainClass
        Inherits GPFieldDomain
    End Class

    Public Interface IGPCompositeDomain
        Inherits IGPDomain
        Sub AddDomain(ByVal domain As IGPDomain)
    End Interface

    ''' <summary>Values that belong to any one of the domains added (Nothing, a column without a domain, is skipped).</summary>
    Public Class GPCompositeDomain
        Implements IGPCompositeDomain
        Private ReadOnly m_domains As New List(Of IGPDomain)

        Public Sub AddDomain(ByVal domain As IGPDomain) Implements IGPCompositeDomain.AddDomain
            m_domains.Add(domain)
        End Sub

        Public Function MemberOf(ByVal value As IGPValue) As IGPMessage Implements IGPDomain.MemberOf
            Dim results = m_domains.Where(Function(d) d IsNot Nothing).Select(Function(d) d.MemberOf(value)).ToList()
            Return If(results.FirstOrDefault(Function(m) Not m.IsError), If(results.FirstOrDefault(), New GPMessage))
        End Function
    End Class

    Public Class GPCompositeDomainClass
        Inherits GPCompositeDomain
    End Class

End Namespace
