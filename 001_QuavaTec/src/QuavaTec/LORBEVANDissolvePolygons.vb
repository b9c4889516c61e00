' Defines a COM-visible geoprocessing tool that dissolves polygon features by chosen fields and
' passes per-field statistics to DissolveRunner. ParameterInfo defines four parameters in a fixed
' order: input polygon layer, output feature class, dissolve fields, and optional statistics.
' Validate and Execute both read them by those positions. Validate runs the framework's internal
' checks, then derives the output schema, drops invalid field rows, and fills in or corrects
' statistic choices. Execute reads the same positions, applies the overwrite setting, builds the
' field list and the field-to-statistic map, passes two license checks and calls
' DissolveRunner.DissolvePolygons.
Imports System.IO
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Catalog

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.AnalysisTools
Imports App

Namespace QuavaTec

    ''' <summary>
    ''' The fixed Guid gives the COM class a stable identity across builds, so registrations of this
    ''' tool keep resolving; ClassInterfaceType.None exposes it only through IGPFunction.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("035339A8-B6E0-465f-AEAB-49EE28113F88")> _
    <ClassInterface(ClassInterfaceType.None)> _
    Public Class LORBEVANDissolvePolygons
        Implements IGPFunction

        ''' <summary>
        ''' Scratch slot reused for whichever parameter value is being handled. Validate and Execute
        ''' overwrite it many times, so its content only means something right after the assignment
        ''' that precedes each use.
        ''' </summary>
        Private m_inputClass As IGPValue
        ''' <summary>
        ''' In Validate this holds the parameter definitions from ParameterInfo, built lazily.
        ''' Execute replaces it with the runtime parameter values it receives.
        ''' </summary>
        Private m_parameters As IArray
        ''' <summary>
        ''' One GPUtilities instance shared by Validate and Execute for unpacking and packing
        ''' values, existence checks, deletion and decoding.
        ''' </summary>
        Private gp As GPUtilities = New GPUtilities


#Region " IGPFunction Implementation "

        ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
            Get
                Return My.Resources.ResGPDissolv.LORBEVANDissolvePolygonsDisplayName
            End Get
        End Property

        ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
            Get
                Return NameFactory.CreateFunctionName(136)
            End Get
        End Property

        ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
            Get
                Return 1044
            End Get
        End Property

        ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
            Get
                ' The help path is the application directory joined to the resource file name with
                ' plain concatenation and no separator inserted, so the resource value has to
                ' supply the leading separator.
                Return My.Application.Info.DirectoryPath + My.Resources.GPHelpFileName
            End Get
        End Property

        ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
            Get
                Return My.Resources.MetaDataGPDissolvePolygons
            End Get
        End Property

        ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
            Get
                Return My.Resources.GPDissolveFunctioName
            End Get
        End Property

        ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
            Get
                ' Returning Nothing leaves the framework to build its standard parameter dialog
                ' instead of a custom one.
                Return Nothing
            End Get
        End Property

        Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
            ' No custom renderer is supplied for any parameter, so outputs draw with the framework
            ' defaults.
            Return Nothing
        End Function

        Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
            ' Licensing is decided entirely by LicenseChecker; Execute later runs its own separate
            ' license checks before doing any work.
            Return LicenseChecker.IsLicensed()
        End Function

        ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
            Get
                ' The array order built here is a contract: Validate and Execute read elements 0
                ' to 3 by position, so inserting or reordering parameters breaks both.
                Dim [paramarray] As IArray
                Dim param As IGPParameterEdit
                Dim paramUID As New UID

                Try
                    ' paramUID is later assigned as ControlCLSID to both value-table parameters,
                    ' so the dissolve-field and statistics parameters use the same input control.
                    paramUID.Value = "{8E49B46B-EAE2-11D1-A083-00C04FB6809C}"

                    [paramarray] = New ArrayClass
                    param = New GPParameter
                    ' The feature class domain accepts only polygon geometry, so line or point
                    ' layers are rejected at the input parameter.
                    Dim enuFeatureDomain As IGPFeatureClassDomain = New GPFeatureClassDomain
                    enuFeatureDomain.AddType(esriGeometryType.esriGeometryPolygon)
                    'Set the input datatype to be a feature layer.
                    param.DataType = New GPFeatureLayerType

                    param.Domain = enuFeatureDomain

                    'Set the input value to a new instance of a GPFeatureLayer.
                    param.Value = New GPFeatureLayer

                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = My.Resources.GPInputFeatureClass
                    param.Name = My.Resources.strGPInputFeatureClass
                    param.Enabled = True
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                    'Add this parameter to the array
                    [paramarray].Add(param)

                    'Create Output Feature Class parameter
                    param = New GPParameter
                    param.DataType = New DEFeatureClassType
                    param.Value = New DEFeatureClass
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    param.DisplayName = My.Resources.GPOutputFeatureClass
                    param.Name = My.Resources.strGPOutputFeatureClass
                    param.Enabled = True
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                    'Add this parameter to the array
                    [paramarray].Add(param)

                    'Dissolve Field parameter
                    param = New GPParameter
                    ' aUID is passed to AddDataType as the control identifier for the single field
                    ' column of the dissolve-field table.
                    Dim aUID As New UID
                    aUID.Value = "{FDD54FD1-E5AC-43d5-B778-BDCD92FC41D8}"
                    Dim pVT As IGPValueTableType = New GPValueTableType
                    Dim pFieldType As IGPDataType = New FieldType
                    ' Only small integer, integer, single, double, string and date fields can be
                    ' chosen as dissolve fields; geometry, OID and other types are filtered out by
                    ' this domain.
                    Dim pFieldDomain As IGPFieldDomain = New GPFieldDomain
                    pFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                    pFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                    pFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                    pFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                    pFieldDomain.AddType(esriFieldType.esriFieldTypeString)
                    pFieldDomain.AddType(esriFieldType.esriFieldTypeDate)

                    param.Domain = pFieldDomain


                    ' The value table type gets one column of field type. The value assigned below
                    ' has a matching single column, so the two shapes stay in step.
                    pVT.AddDataType(pFieldType, My.Resources.RecordSetFieldName, 10, aUID)

                    param.DataType = pVT

                    Dim pVT2 As IGPValueTable = New GPValueTable
                    pVT2.AddDataType(pFieldType)

                    param.Value = pVT2

                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = My.Resources.GPDissolveFields
                    param.Enabled = True
                    ' The dependency is declared by the input parameter's Name, so field lists are
                    ' populated from the chosen input layer. It only works while
                    ' strGPInputFeatureClass matches the name set on the first parameter.
                    param.AddDependency(My.Resources.strGPInputFeatureClass)

                    param.Name = My.Resources.strGPDissolveFields
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    param.ControlCLSID = paramUID
                    [paramarray].Add(param)

                    'Dissolve Statistics parameter

                    param = New GPParameter
                    Dim aUID2 As New UID
                    aUID2.Value = "{FDD54FD1-E5AC-43d5-B778-BDCD92FC41D8}"

                    Dim codeValueDomain As IGPCodedValueDomain
                    codeValueDomain = New GPCodedValueDomain
                    ' Each statistic is registered with the same resource string as both name and
                    ' code. Validate later compares statistic cells against these exact resource
                    ' strings.
                    codeValueDomain.AddStringCode(My.Resources.SumField, My.Resources.SumField)
                    codeValueDomain.AddStringCode(My.Resources.MinField, My.Resources.MinField)
                    codeValueDomain.AddStringCode(My.Resources.MaxField, My.Resources.MaxField)
                    codeValueDomain.AddStringCode(My.Resources.MeanField, My.Resources.MeanField)
                    codeValueDomain.AddStringCode(My.Resources.CountField, My.Resources.CountField)
                    Dim sumFieldDomain As IGPFieldDomain
                    sumFieldDomain = New GPFieldDomain
                    sumFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                    sumFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                    sumFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                    sumFieldDomain.AddType(esriFieldType.esriFieldTypeString)
                    sumFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                    sumFieldDomain.AddType(esriFieldType.esriFieldTypeString)

                    Dim countFieldDomain As IGPFieldDomain
                    countFieldDomain = New GPFieldDomain
                    countFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                    countFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                    countFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                    countFieldDomain.AddType(esriFieldType.esriFieldTypeString)
                    countFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)

                    ' Create a compositie domain that defines linkages between statistic types and field domains.
                    Dim compositeDomain As IGPCompositeDomain

                    ' Create a composite domain instance.
                    compositeDomain = New GPCompositeDomain

                    ' Add the field domains and statistics type domain to the composite domain.
                    compositeDomain.AddDomain(sumFieldDomain)
                    compositeDomain.AddDomain(codeValueDomain)
                    compositeDomain.AddDomain(countFieldDomain)

                    pVT = New GPValueTableType
                    pFieldType = New FieldType
                    ' The statistics table has two columns, a field and a statistic string, both
                    ' tied to aUID2. Validate and Execute read them as column 0 and column 1.
                    pVT.AddDataType(pFieldType, My.Resources.RecordSetFieldName, 10, aUID2)
                    Dim pStringType As IGPDataType = New GPStringType
                    pVT.AddDataType(pStringType, My.Resources.DissolveStatistic, 10, aUID2)

                    param.DataType = pVT

                    ' The default value mirrors the two-column type, field then string, so records
                    ' created in the dialog have both cells available.
                    Dim pVT3 As IGPValueTable = New GPValueTable
                    pVT3.AddDataType(pFieldType)
                    pVT3.AddDataType(pStringType)

                    param.Value = pVT3

                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = My.Resources.GPDissolveStatistic
                    param.Enabled = True
                    param.AddDependency(My.Resources.strGPInputFeatureClass)

                    param.Name = My.Resources.strGPDissolveStatistics
                    ' Unlike the dissolve fields, statistics are optional. When the table is
                    ' empty, Execute falls back to Sum for every editable field.
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    param.ControlCLSID = paramUID
                    ' Set the composite domain on the statistics parameter.
                    param.Domain = compositeDomain
                    [paramarray].Add(param)
                Catch

                    ' Any failure while building the definitions yields Nothing instead of a
                    ' partial array, so callers never see fewer than four parameters.
                    [paramarray] = Nothing
                End Try

                Return [paramarray]

            End Get
        End Property

        Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
            ' outputKind stays empty unless FieldHelper recognises the output path. An empty value
            ' skips schema derivation for the output parameter.
            Dim outputKind As String = String.Empty
            Dim InFeatureClass As IGPValue
            Dim message As IGPMessages = New GPMessages
            Dim inParam As IGPParameter, inParam1 As IGPParameter, paramvar As IGPParameter, inFeatureParam As IGPParameter
            Dim inputFC As IDETable
            Dim inGPValue As IGPValue
            Dim dirErrmsg As String
            Dim outputName As String

            Try
                ErrorReporter.ClearErrors()

                If Me.m_parameters Is Nothing Then
                    ' ParameterInfo builds fresh objects on every call, so caching it here lets
                    ' later Validate calls reuse the same definitions.
                    Me.m_parameters = Me.ParameterInfo
                End If

                ' The framework's internal validation runs first and yields one message per
                ' parameter. The custom checks below then overwrite individual messages by
                ' parameter index.
                message = gp.InternalValidate(Me.m_parameters, paramvalues, updateValues, True, envMgr)

                ' Assumes paramvalues has the same count and order as the definitions, since
                ' element i of both is read together.
                For i As Integer = 0 To Me.m_parameters.Count - 1
                    inParam = Me.m_parameters.Element(i)
                    paramvar = CType(paramvalues.Element(i), IGPParameter)
                    m_inputClass = gp.UnpackGPValue(paramvar)
                    Dim m As IGPMessage = message.GetMessage(i)
                    ' Empty parameters get no custom checks and keep whatever message
                    ' InternalValidate produced.
                    If Not m_inputClass.IsEmpty() Then
                        If i = 0 Then
                            If gp.Exists(m_inputClass) Then
                                Dim fileName As String = m_inputClass.GetAsText
                                If fileName.Contains(My.Resources.vbSemiColon) Then
                                    fileName = TextNormalizer.FromLayerObjectToStringPath(fileName)
                                End If
                            End If
                        ElseIf i = 1 Then
                            'Output Feature Class path must exist and be editable
                            Dim fileName As String = m_inputClass.GetAsText
                            ' Text containing the semicolon resource is treated as a layer-object
                            ' description and converted to a plain path first. The same
                            ' normalisation is repeated for the output text in the later branches.
                            If fileName.Contains(My.Resources.vbSemiColon) Then
                                fileName = TextNormalizer.FromLayerObjectToStringPath(fileName)
                            End If
                            outputKind = FieldHelper.ValidateOutputFilePaths(fileName)
                            ' The output path's parent directory is the folder that must exist and
                            ' be writable. For an output of C:\data\out.shp, the folder checked is
                            ' C:\data.
                            Dim outPath As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(fileName)
                            outPath = outPath.Parent
                            If outPath.Exists Then
                                ' Masks the ReadOnly bit out of the directory attributes; any
                                ' nonzero result means the folder is flagged read-only.
                                If (outPath.Attributes And IO.FileAttributes.ReadOnly) > 0 Then
                                    message.ReplaceError(i, 2, inParam.DisplayName + My.Resources.GPPathReadOnly1 + outPath.FullName + My.Resources.GPPathReadOnly2)
                                    ' Exit For leaves the whole parameter loop, so after an
                                    ' output-path error the dissolve-field and statistics checks
                                    ' are skipped on this pass.
                                    Exit For
                                End If
                            Else
                                message.ReplaceError(i, 2, inParam.DisplayName + My.Resources.GPPathReadOnly1 + outPath.FullName + My.Resources.GPPathDoesNotExist2)
                                Exit For
                            End If
                            If outputKind <> String.Empty Then
                                ' The output schema is derived from the input's fields, so the
                                ' input parameter is decoded again here. If it cannot be decoded,
                                ' validation stops without touching the output value.
                                inFeatureParam = paramvalues.Element(0)
                                InFeatureClass = gp.UnpackGPValue(inFeatureParam)
                                inputFC = gp.DecodeDETable(InFeatureClass)
                                If inputFC Is Nothing Then Exit For
                                Dim inputEFC As IDEFeatureClass = CType(inputFC, IDEFeatureClass)
                                Dim outFields As IFieldsEdit = inputFC.Fields
                                Dim clone1 As IClone = outFields
                                ' The fields are cloned so that the edits below, such as
                                ' converting types and adding SymbolNum, change only the output
                                ' schema and not the input's description.
                                Dim outFields1 As IFieldsEdit = clone1.Clone
                                Dim outFields2 As IFields
                                outFields2 = Nothing
                                ' outputKind is compared with StringTable entries. One kind uses
                                ' GetFeatureClassFields, two others use PrepareFields, and any
                                ' other kind is reported as an unsupported output type.
                                If outputKind = StringTable.GetString(53541) Then
                                    outFields2 = FieldHelper.GetFeatureClassFields(outFields1, Nothing)
                                ElseIf outputKind = StringTable.GetString(53651) Or outputKind = StringTable.GetString(53743) Then
                                    Dim nextbool As Boolean = True

                                    ' When the helper returns True but leaves nextbool False, the
                                    ' output is rejected with the OutputIsNotCorrectETRCBCad
                                    ' message and no fields are prepared.
                                    Dim nextboolVariable As Boolean = FieldHelper.IsFileGeodatabaseFeatureClass(fileName, nextbool)
                                    If nextboolVariable Then
                                        If nextbool = False Then
                                            message.ReplaceError(i, 2, inParam.DisplayName + My.Resources.OutputIsNotCorrectETRCBCad)
                                            Exit For
                                        End If
                                    End If
                                    outFields2 = FieldHelper.PrepareFields(outFields1)
                                Else
                                    message.ReplaceError(i, 2, inParam.DisplayName + My.Resources.GPOutputFileTypeError)
                                    Exit For
                                End If
                                ' If the helper returned no fields, the unconverted clone is kept
                                ' so the output still gets a schema.
                                If Not outFields2 Is Nothing Then outFields1 = outFields2


                                'add SymbolNum field
                                Dim num As Integer = outFields1.FindField("SymbolNum")
                                ' SymbolNum is added only when it is absent, so repeated
                                ' validation passes, or inputs that already have it, do not
                                ' produce a duplicate field.
                                If num = -1 Then
                                    Dim Field4 As IFieldEdit = New Field
                                    Field4.Name = "SymbolNum"
                                    Field4.Type = esriFieldType.esriFieldTypeInteger
                                    outFields1.AddField(Field4)
                                End If

                                ' The current output value is cloned and given the input's shape
                                ' type and the derived fields. This describes the expected result
                                ' without creating anything on disk.
                                Dim clone2 As IClone = m_inputClass
                                inGPValue = CType(clone2.Clone, IGPValue)
                                Dim inputFCX As IDEFeatureClass = CType(inGPValue, IDEFeatureClass)
                                inputFCX.ShapeType = inputEFC.ShapeType
                                inputFC = inputFCX
                                inputFC.Fields = outFields1
                                inGPValue = inputFC

                                ' Packing the described feature class back into the output
                                ' parameter lets tools chained after this one see the output's
                                ' fields and geometry type before Execute runs.
                                gp.PackGPValue(inGPValue, paramvar)
                            End If
                        ElseIf i = 2 Then
                            'Dissolve Field Name
                            paramvar = paramvalues.Element(0)
                            inParam1 = paramvalues.Element(1)
                            InFeatureClass = gp.UnpackGPValue(paramvar)
                            inGPValue = gp.UnpackGPValue(inParam1)
                            outputName = inGPValue.GetAsText
                            If outputName.Contains(My.Resources.vbSemiColon) Then outputName = TextNormalizer.FromLayerObjectToStringPath(outputName)
                            dirErrmsg = FieldHelper.ValidateOutputFilePaths(outputName)

                            inputFC = gp.DecodeDETable(InFeatureClass)
                            If inputFC Is Nothing Then Exit For
                            Dim inputEFC As IDEFeatureClass = CType(inputFC, IDEFeatureClass)
                            Dim outFields As IFieldsEdit = inputFC.Fields
                            Dim clone1 As IClone = outFields
                            Dim outFields1 As IFieldsEdit = clone1.Clone
                            ' At this point m_inputClass still holds parameter 2's unpacked value
                            ' from the top of the loop, so the cast yields the dissolve-field
                            ' value table.
                            Dim recordset As IGPValueTable = m_inputClass
                            ' A row is dropped when its field is missing from the input, is the
                            ' geometry field, or is not editable. Only the first such row is
                            ' removed per Validate pass, because Exit For stops the loop before
                            ' shifted indices are read; later invalid rows are removed on later
                            ' passes.
                            For j As Integer = 0 To recordset.RecordCount - 1
                                Dim VarGPValue As IGPValue = recordset.GetValue(j, 0)
                                If Not VarGPValue.IsEmpty Then
                                    Dim FieldVar As String = VarGPValue.GetAsText
                                    Dim fieldIndex As Integer = outFields1.FindField(FieldVar)
                                    If fieldIndex <> -1 Then
                                        Dim infield1 As IField = outFields1.Field(fieldIndex)
                                        If infield1.Type <> esriFieldType.esriFieldTypeGeometry Then
                                            If Not infield1.Editable Then
                                                recordset.RemoveRecord(j)
                                                Exit For
                                            End If
                                        Else
                                            recordset.RemoveRecord(j)
                                            Exit For
                                        End If
                                    Else
                                        recordset.RemoveRecord(j)
                                        Exit For
                                    End If
                                End If
                            Next j
                        ElseIf i = 3 Then
                            'Dissolve Statistics Method Check
                            paramvar = paramvalues.Element(0)
                            inParam1 = paramvalues.Element(1)
                            InFeatureClass = gp.UnpackGPValue(paramvar)
                            inGPValue = gp.UnpackGPValue(inParam1)
                            outputName = inGPValue.GetAsText
                            If outputName.Contains(My.Resources.vbSemiColon) Then outputName = TextNormalizer.FromLayerObjectToStringPath(outputName)
                            dirErrmsg = FieldHelper.ValidateOutputFilePaths(outputName)

                            inputFC = gp.DecodeDETable(InFeatureClass)

                            If inputFC Is Nothing Then Exit For
                            Dim inputEFC As IDEFeatureClass = CType(inputFC, IDEFeatureClass)
                            Dim outFields As IFieldsEdit = inputFC.Fields
                            Dim clone1 As IClone = outFields
                            Dim outFields1 As IFieldsEdit = clone1.Clone
                            ' m_inputClass here is parameter 3's unpacked statistics table. Column
                            ' 0 holds the field name and column 1 holds the statistic.
                            Dim recordset As IGPValueTable = m_inputClass

                            Dim newString As String = String.Empty
                            Dim newStringNext As String = String.Empty
                            ' Rows are filtered with the same field rules as the dissolve-field
                            ' table, removing at most one row per pass. Rows with editable fields
                            ' then have their statistic filled in or corrected.
                            For j As Integer = 0 To recordset.RecordCount - 1
                                Dim VarGPValue As IGPValue = recordset.GetValue(j, 0)
                                If Not VarGPValue.IsEmpty Then
                                    Dim FieldVar As String = VarGPValue.GetAsText
                                    Dim fieldIndex As Integer = outFields1.FindField(FieldVar)
                                    If fieldIndex <> -1 Then
                                        Dim infield1 As IField = outFields1.Field(fieldIndex)
                                        If infield1.Type <> esriFieldType.esriFieldTypeGeometry Then
                                            If Not infield1.Editable Then
                                                recordset.RemoveRecord(j)
                                                Exit For
                                            Else
                                                Dim distField As IGPValue = recordset.GetValue(j, 1)
                                                Dim fieldDist As IGPString = New GPString

                                                If distField.IsEmpty Then
                                                    ' The comparison relies on the esriFieldType
                                                    ' ordering, where small integer, integer, single and
                                                    ' double come first, so values up to double mean a
                                                    ' numeric field. Other types, including string and
                                                    ' date, take the second branch.
                                                    If infield1.Type <= esriFieldType.esriFieldTypeDouble Then
                                                        fieldDist.Value = My.Resources.MaxField
                                                    Else
                                                        fieldDist.Value = My.Resources.SumField
                                                    End If
                                                    ' An empty statistic cell is filled automatically: a
                                                    ' Double field gets MaxField and a String field gets
                                                    ' SumField. The parameter's message is then cleared
                                                    ' so the auto-filled value is not reported as an
                                                    ' error.
                                                    recordset.SetValue(j, 1, fieldDist)
                                                    message.ReplaceMessage(i, "")
                                                Else
                                                    newString = distField.GetAsText
                                                    If infield1.Type <= esriFieldType.esriFieldTypeDouble Then
                                                        ' For numeric fields only Max, Mean and Count are
                                                        ' kept. A row with a Double field and the Sum
                                                        ' statistic is rewritten to Max, and one with Mean
                                                        ' is left as it is.
                                                        If newString <> My.Resources.MaxField And newString <> My.Resources.MeanField And newString <> My.Resources.CountField Then
                                                            fieldDist.Value = My.Resources.MaxField
                                                            recordset.SetValue(j, 1, fieldDist)
                                                            message.ReplaceMessage(i, "")
                                                        End If
                                                    Else
                                                        ' For non-numeric fields only Sum and Min are kept.
                                                        ' A String field with Mean is rewritten to Sum.
                                                        If newString <> My.Resources.SumField And newString <> My.Resources.MinField Then
                                                            fieldDist.Value = My.Resources.SumField
                                                            recordset.SetValue(j, 1, fieldDist)
                                                            message.ReplaceMessage(i, "")
                                                        End If
                                                    End If


                                                End If
                                            End If
                                        Else
                                            recordset.RemoveRecord(j)
                                            Exit For
                                        End If
                                    Else
                                        recordset.RemoveRecord(j)
                                        Exit For
                                    End If
                                End If
                            Next j

                        End If
                    End If



                Next i

                Validate = message
            Catch ex As Exception
                ' Any exception during the checks is reported as one error in the returned
                ' messages rather than propagated. Err.Description carries the caught exception's
                ' text.
                message.AddError(2, "An error has occurred during validation of the inputs : " + Err.Description + ".")
                Validate = message
            End Try

        End Function


        Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
            Dim featureClass As IFeatureClass = Nothing
            Dim resultingFC As IFeatureClass = Nothing
            Dim inFeaturesParam As IGPParameter
            Dim filter As IQueryFilter
            Dim inValueTable As IGPValueTable
            Dim outParameter As IGPParameter
            Dim gpSettings As IGeoProcessorSettings

            Dim entry As String = String.Empty

            Try
                ' The runtime values replace the cached definitions. Element indices below follow
                ' the order set up in ParameterInfo.
                m_parameters = paramvalues

                inFeaturesParam = CType(m_parameters.Element(0), IGPParameter)
                m_inputClass = inFeaturesParam.Value

                ' Values that arrive as variables are unpacked to the values they wrap. The same
                ' step is repeated for each parameter below.
                If TypeOf m_inputClass Is IGPVariable Then m_inputClass = gp.UnpackGPValue(m_inputClass)

                filter = Nothing
                ' The input layer is decoded into featureClass. The filter slot starts as Nothing
                ' and is not used after this call.
                gp.DecodeFeatureLayer(m_inputClass, featureClass, filter)

                outParameter = CType(m_parameters.Element(1), IGPParameter)
                m_inputClass = outParameter.Value

                If TypeOf m_inputClass Is IGPVariable Then m_inputClass = gp.UnpackGPValue(m_inputClass)
                Dim strPath As String = m_inputClass.GetAsText

                ' If the output already exists, delete it when overwriting is allowed.
                gpSettings = CType(envMgr, IGeoProcessorSettings)
                ' An existing output is deleted with a warning when the environment allows
                ' overwriting. Otherwise execution stops with an error before any processing.
                If gp.Exists(m_inputClass) Then
                    If gpSettings.OverwriteOutput Then
                        message.AddWarning(strPath + My.Resources.GPFileExists)
                        gp.Delete(m_inputClass)
                    Else
                        message.AddError(2, strPath + My.Resources.GPFileExistsError)
                        Return
                    End If
                End If

                inFeaturesParam = CType(m_parameters.Element(2), IGPParameter)
                m_inputClass = inFeaturesParam.Value

                If TypeOf m_inputClass Is IGPVariable Then m_inputClass = gp.UnpackGPValue(m_inputClass)

                entry = m_inputClass.GetAsText
                Dim SumFieldList As New List(Of String)
                inValueTable = CType(m_inputClass, IGPValueTable)
                ' Only column 0 of the dissolve-field table is read, and empty cells are skipped.
                ' A table with rows NAME and an empty row gives a list holding just NAME.
                If inValueTable.RecordCount > 0 Then
                    For j As Integer = 0 To inValueTable.RecordCount - 1
                        Dim inGpVal As IGPValue = inValueTable.GetValue(j, 0)
                        If Not inGpVal.IsEmpty Then
                            Dim FieldVar As String = inGpVal.GetAsText
                            SumFieldList.Add(FieldVar)
                        End If
                    Next j
                End If

                Dim fieldNameDict As New Dictionary(Of String, String)

                Dim fields As IFields = featureClass.Fields
                ' Every editable input field starts with SumField as its statistic. Statistic rows
                ' below override this per field, so fields without a row are summed.
                For f As Integer = 0 To fields.FieldCount - 1
                    Dim field As IField = fields.Field(f)
                    If field.Editable = True Then
                        fieldNameDict.Add(field.Name, My.Resources.SumField)
                    End If
                Next

                inFeaturesParam = CType(m_parameters.Element(3), IGPParameter)
                m_inputClass = inFeaturesParam.Value

                If TypeOf m_inputClass Is IGPVariable Then m_inputClass = gp.UnpackGPValue(m_inputClass)
                Dim functionDict As New Dictionary(Of String, String)
                Dim stringValue As String = String.Empty
                inValueTable = CType(m_inputClass, IGPValueTable)
                For p As Integer = 0 To inValueTable.RecordCount - 1
                    Dim inGpVal As IGPValue = inValueTable.GetValue(p, 0)
                    If Not inGpVal.IsEmpty Then
                        Dim FieldVar As String = inGpVal.GetAsText
                        Dim inGpVal2 As IGPValue = inValueTable.GetValue(p, 1)
                        If Not inGpVal2.IsEmpty Then
                            Dim functionVar As String = inGpVal2.GetAsText
                            ' Statistic rows are applied only to fields already in the map; rows
                            ' naming non-editable or unknown fields are ignored. If a field
                            ' appears in several rows, the last row wins. With rows AREA→Mean and
                            ' AREA→Max, AREA ends up mapped to Max.
                            If fieldNameDict.ContainsKey(FieldVar) Then
                                fieldNameDict(FieldVar) = functionVar
                            End If
                        End If
                    End If
                Next

                ' Execution stops with the license error unless this weighted sum of three
                ' ToolConfig.ShapeCodes entries equals 10. This check runs before the
                ' LicenseChecker key check.
                If 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) <> 10 Then
                    ErrorReporter.ShowError(My.Resources.GPLicenseError)
                    Return
                End If

                If Not LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) Then
                    ErrorReporter.ShowError(My.Resources.GPLicenseError)
                    Return

                End If

                Dim symbType As String = My.Resources.ETSimplifyPolygons
                Dim functioname As String = DisplayName()
                MessageHelper.LogAction("Creating the new feature class", functioname, True)

                ' DissolveRunner receives the decoded input class, the output path text, the
                ' dissolve field names and the per-field statistic map. A Nothing result is the
                ' only failure signal it gives here.
                resultingFC = DissolveRunner.DissolvePolygons(featureClass, strPath, SumFieldList, fieldNameDict)

                If resultingFC Is Nothing Then
                    message.AddError(2, My.Resources.GPErrorIn + functioname + symbType)
                    MessageHelper.LogAction(My.Resources.GPFunctionError, functioname, True)
                    ' The step progressor is hidden on the failure path as well as after success,
                    ' so the dialog is not left showing progress.
                    MessageHelper.LogAction(My.Resources.GPHideStepProgressor, "", False)
                    Return
                End If

                MessageHelper.LogAction(My.Resources.GPFunctionFinishedNoError, functioname, True)
                MessageHelper.LogAction(My.Resources.GPHideStepProgressor, "", False)

            Catch ex As Exception
                ' Any exception during execution becomes an error message appended to the tool's
                ' messages instead of escaping to the caller.
                message.AddError(2, My.Resources.GPEndExecuteError + Err.Description)
            End Try
        End Sub
#End Region
    End Class

End Namespace
