' Defines a geoprocessing function that reads a polyline feature layer, an output feature class
' path, an optional list of field names and an optional table of per-field rules, and hands them
' to FeatureClassBuilder.CleanToolStr to produce the output. The framework calls Validate while
' parameters are edited. It derives the output schema from the input fields, adds an integer
' field, and prunes or fills rows in the two field tables. Execute reads the same four parameters
' by position, handles an existing output according to the overwrite setting, and builds a field
' list and a name-to-rule dictionary for the builder. Both methods depend on the order
' ParameterInfo creates: 0 input, 1 output, 2 fields, 3 rules. The paramArray field is shared
' between them.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports App


Namespace QuavaTec
    ''' <summary>
    ''' Geoprocessing tool class. The framework reaches it only through IGPFunction, so every member
    ''' is private and bound by its Implements clause.
    ''' </summary>
    Public Class LORBEVANCleanPseudo
        Implements IGPFunction
        ''' <summary>
        ''' Scratch slot that Validate and Execute reuse for whichever parameter value they unpacked
        ''' last, so its content depends on where the code currently is.
        ''' </summary>
        Dim ipTOCLayerParameter As IGPValue
        ''' <summary>
        ''' Validate treats this as the parameter definitions and fills it from ParameterInfo only
        ''' while it is Nothing. Execute overwrites it with the run's values, and after that
        ''' Validate reuses those values instead of rebuilding the definitions.
        ''' </summary>
        Dim [paramArray] As ESRI.ArcGIS.esriSystem.IArray
        ''' <summary>
        ''' One GPUtilities instance serves all unpacking, packing, decoding, existence and delete
        ''' calls in this class.
        ''' </summary>
        Private m_gpUtilities As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass


        ''' <summary>
        ''' Execute also uses this text as the tool name in its log entries and error messages.
        ''' </summary>
        Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
            Get
                Return StringTable.GetString(11005)
            End Get
        End Property

        Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
            Get
                Return NameFactory.CreateFunctionName(10)
            End Get
        End Property

        Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
            Get
                Return 1016
            End Get
        End Property

        Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
            Get
                ' Joins the application folder and the string table entry directly, so any path
                ' separator has to come from the entry itself.
                Return My.Application.Info.DirectoryPath & StringTable.GetString(112642)
            End Get
        End Property

        Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
            Get
                Return StringTable.GetString(171420)
            End Get
        End Property

        Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
            Get
                Return StringTable.GetString(2391)
            End Get
        End Property

        Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
            Get
                ' Returning Nothing means the tool supplies no custom dialog of its own.
                Return Nothing
            End Get
        End Property

        Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
            ' No parameter gets a custom renderer.
            Return Nothing
        End Function

        Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
            ' Delegates the licensing check to LicenseChecker. Execute performs a separate key
            ' check before it does any work.
            Return LicenseChecker.IsLicensed()
        End Function

        ''' <summary>
        ''' Builds a fresh array of four parameter definitions on every read. Assigning to
        ''' ParameterInfo inside the getter sets the value it returns. Validate and Execute address
        ''' parameters by index, so reordering the Add calls below changes what each index means.
        ''' </summary>
        Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
            Get
                Dim pClsUID As New ESRI.ArcGIS.esriSystem.UID
                Try
                    ' This control UID is shared by the two table parameters, which both get it as
                    ' their ControlCLSID.
                    pClsUID.Value = StringTable.GetString(142939)

                    'First create the output array
                    ParameterInfo = New ESRI.ArcGIS.esriSystem.Array

                    'Set up the input features
                    Dim inputLayer As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit3 = New ESRI.ArcGIS.Geoprocessing.GPParameter

                    ' The feature class domain admits only polyline geometry, so the dialog offers
                    ' only polyline layers for the input.
                    Dim FeatureDomains As ESRI.ArcGIS.Geoprocessing.IGPFeatureClassDomain = New ESRI.ArcGIS.Geoprocessing.GPFeatureClassDomain
                    FeatureDomains.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline)

                    inputLayer.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerType
                    inputLayer.Domain = FeatureDomains
                    inputLayer.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayer
                    inputLayer.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    inputLayer.DisplayName = StringTable.GetString(138887)
                    ' This name is the dependency key that the field and rule parameters register
                    ' below, so their field pickers list the fields of this input layer.
                    inputLayer.Name = StringTable.GetString(138914)
                    inputLayer.Enabled = True
                    inputLayer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                    ParameterInfo.Add(inputLayer)

                    'Set up the output features
                    inputLayer = New ESRI.ArcGIS.Geoprocessing.GPParameter
                    ' The output is a new feature-class data element. Validate later replaces its
                    ' shape type and fields with values derived from the input.
                    inputLayer.DataType = New ESRI.ArcGIS.Geodatabase.DEFeatureClassType
                    inputLayer.Value = New ESRI.ArcGIS.Geodatabase.DEFeatureClass
                    inputLayer.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    inputLayer.DisplayName = StringTable.GetString(138941)
                    inputLayer.Name = StringTable.GetString(138982)
                    inputLayer.Enabled = True
                    inputLayer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                    ParameterInfo.Add(inputLayer)


                    ' Parameter 2 is an optional one-column value table of field names. Its field
                    ' domain restricts picks to the numeric, string and date types listed below.
                    Dim FieldParamter As IGPParameterEdit3 = New ESRI.ArcGIS.Geoprocessing.GPParameter

                    Dim ClsuidGD As New ESRI.ArcGIS.esriSystem.UID()
                    ClsuidGD.Value = StringTable.GetString(137257)

                    Dim pValueTableType As IGPValueTableType = New GPValueTableType
                    Dim pFieldType0 As IGPDataType = New ESRI.ArcGIS.Geodatabase.FieldType

                    Dim FieldDomain0 As IGPFieldDomain = New GPFieldDomain
                    FieldDomain0.AddType(esriFieldType.esriFieldTypeSmallInteger)
                    FieldDomain0.AddType(esriFieldType.esriFieldTypeInteger)
                    FieldDomain0.AddType(esriFieldType.esriFieldTypeSingle)
                    FieldDomain0.AddType(esriFieldType.esriFieldTypeDouble)
                    FieldDomain0.AddType(esriFieldType.esriFieldTypeString)
                    FieldDomain0.AddType(esriFieldType.esriFieldTypeDate)
                    FieldParamter.Domain = FieldDomain0

                    ' Declares the table's single column with a display name, width 10 and a
                    ' column UID. The value table created next needs a matching column, so even an
                    ' empty table has one column for GetValue(row, 0).
                    pValueTableType.AddDataType(pFieldType0, StringTable.GetString(63496), 10, ClsuidGD)
                    FieldParamter.DataType = pValueTableType

                    Dim pGPPValueTable As IGPValueTable = New GPValueTable
                    pGPPValueTable.AddDataType(pFieldType0)

                    FieldParamter.Value = pGPPValueTable
                    FieldParamter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    FieldParamter.DisplayName = StringTable.GetString(167600)
                    FieldParamter.Enabled = True
                    FieldParamter.AddDependency(StringTable.GetString(138914))
                    FieldParamter.Name = StringTable.GetString(167631)
                    FieldParamter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    FieldParamter.ControlCLSID = pClsUID

                    ParameterInfo.Add(FieldParamter)

                    ' Parameter 3 is an optional three-column table. Validate and Execute read
                    ' column 0 as the target field, column 1 as a rule string and column 2 as a
                    ' second field.
                    Dim reservefield As IGPParameterEdit3 = New ESRI.ArcGIS.Geoprocessing.GPParameter
                    Dim ClsuidGD11 As New ESRI.ArcGIS.esriSystem.UID()
                    ClsuidGD11.Value = StringTable.GetString(137257)

                    'policys
                    Dim pValueTable5 As IGPCodedValueDomain
                    pValueTable5 = New GPCodedValueDomain

                    ' Each rule entry uses the same string as code and as name, so the text shown
                    ' in the dialog is exactly the value that Validate and Execute compare
                    ' against.
                    pValueTable5.AddStringCode(StringTable.GetString(99286), StringTable.GetString(99286))
                    pValueTable5.AddStringCode(StringTable.GetString(101140), StringTable.GetString(101140))
                    pValueTable5.AddStringCode(StringTable.GetString(102051), StringTable.GetString(102051))
                    pValueTable5.AddStringCode(StringTable.GetString(101179), StringTable.GetString(101179))
                    pValueTable5.AddStringCode(StringTable.GetString(101164), StringTable.GetString(101164))
                    pValueTable5.AddStringCode(StringTable.GetString(101149), StringTable.GetString(101149))
                    pValueTable5.AddStringCode(StringTable.GetString(171461), StringTable.GetString(171461))
                    pValueTable5.AddStringCode(StringTable.GetString(101140), StringTable.GetString(101140))
                    pValueTable5.AddStringCode(StringTable.GetString(102070), StringTable.GetString(102070))

                    ' FieldDomain and FieldDomain3 both allow the four numeric types and string
                    ' but not date, unlike the domain of the simpler field list.
                    Dim FieldDomain As IGPFieldDomain = New GPFieldDomain
                    FieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                    FieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                    FieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                    FieldDomain.AddType(esriFieldType.esriFieldTypeString)
                    FieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                    FieldDomain.AddType(esriFieldType.esriFieldTypeString)

                    Dim FieldDomain3 As IGPFieldDomain = New GPFieldDomain
                    FieldDomain3.AddType(esriFieldType.esriFieldTypeDouble)
                    FieldDomain3.AddType(esriFieldType.esriFieldTypeInteger)
                    FieldDomain3.AddType(esriFieldType.esriFieldTypeSingle)
                    FieldDomain3.AddType(esriFieldType.esriFieldTypeString)
                    FieldDomain3.AddType(esriFieldType.esriFieldTypeSmallInteger)

                    ' Combines the two field domains with the rule list, added in the same order
                    ' as the three columns declared below.
                    Dim ValueDomain As IGPCompositeDomain = New GPCompositeDomain
                    ValueDomain.AddDomain(FieldDomain)
                    ValueDomain.AddDomain(pValueTable5)
                    ValueDomain.AddDomain(FieldDomain3)


                    Dim pValueTableType6 As IGPValueTableType = New GPValueTableType
                    Dim pFieldType As IGPDataType = New ESRI.ArcGIS.Geodatabase.FieldType
                    ' All three columns are declared with width 10 and the same column UID. Only
                    ' the middle column is a plain string type, and it carries the rule text.
                    pValueTableType6.AddDataType(pFieldType, StringTable.GetString(63496), 10, ClsuidGD11)
                    Dim pStringType As IGPDataType = New GPStringType
                    pValueTableType6.AddDataType(pStringType, StringTable.GetString(143016), 10, ClsuidGD11)
                    Dim pFieldType2 As IGPDataType = New ESRI.ArcGIS.Geodatabase.FieldType
                    pValueTableType6.AddDataType(pFieldType2, StringTable.GetString(171494), 10, ClsuidGD11)

                    reservefield.DataType = pValueTableType6

                    ' The value table's columns must mirror the table type's columns in the same
                    ' order. Otherwise GetValue(row, 1) and GetValue(row, 2) in Validate and
                    ' Execute would read the wrong column or fail.
                    Dim pGPPValueTable6 As IGPValueTable = New GPValueTable
                    pGPPValueTable6.AddDataType(pFieldType)
                    pGPPValueTable6.AddDataType(pStringType)
                    pGPPValueTable6.AddDataType(pFieldType2)

                    reservefield.Value = pGPPValueTable6
                    reservefield.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    reservefield.DisplayName = StringTable.GetString(143039)
                    reservefield.Enabled = True
                    reservefield.AddDependency(StringTable.GetString(138914))
                    reservefield.Name = StringTable.GetString(143084)
                    reservefield.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    reservefield.ControlCLSID = pClsUID
                    reservefield.Domain = ValueDomain

                    ParameterInfo.Add(reservefield)

                Catch

                    ' Any exception while building leaves the property returning Nothing. Validate
                    ' would then fail on paramArray.Count and report through its own Catch.
                    ParameterInfo = Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Runs the framework's default checks, then walks the parameters by index and applies
        ''' custom checks to the output, field list and rule table. Errors replace the message at
        ''' the parameter's own index. An Exit For placed directly in the outer loop stops checking
        ''' later parameters. An Exit For inside a row loop leaves only that row loop.
        ''' </summary>
        Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
            Dim iMsg As ESRI.ArcGIS.Geodatabase.IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessages


            Try
                ' Clears errors collected by ErrorReporter in earlier passes before this pass
                ' starts.
                ErrorReporter.ClearErrors()

                Dim cleanstr As String
                Dim DETable As ESRI.ArcGIS.Geodatabase.IDETable
                Dim DEFeature As IDEFeatureClass
                Dim pFieldsEdit As IFieldsEdit
                Dim newFieldsEdit As IFieldsEdit
                Dim pClone As IClone
                Dim xyjjj As Integer
                Dim pFieldsEdit3 As IFields

                Dim cleanlst As String
                Dim xyjj As Integer

                Dim cfield As IFieldEdit

                If [paramArray] Is Nothing Then
                    [paramArray] = ParameterInfo
                End If

                'First use default implementation to open any messages produced by the UID property conditions.
                iMsg = m_gpUtilities.InternalValidate([paramArray], paramvalues, updateValues, True, envMgr)

                For xyj As Integer = 0 To [paramArray].Count - 1
                    Dim pParam As IGPParameter = [paramArray].Element(xyj)
                    Dim pValue As IGPParameter = paramvalues.Element(xyj)
                    ' Unpacking turns a variable-wrapped value into the underlying value.
                    ' Parameters with an empty value skip every custom check.
                    ipTOCLayerParameter = m_gpUtilities.UnpackGPValue(pValue)

                    Dim iMessage As ESRI.ArcGIS.Geodatabase.IGPMessage = iMsg.GetMessage(xyj)
                    If Not ipTOCLayerParameter.IsEmpty Then
                        If xyj = 0 Then
                            ' For the input, the layer text is normalized through TextNormalizer
                            ' only when the layer exists and its text contains the marker string
                            ' 51533.
                            If m_gpUtilities.Exists(ipTOCLayerParameter) Then
                                cleanstr = ipTOCLayerParameter.GetAsText()
                                If cleanstr.Contains(StringTable.GetString(51533)) Then
                                    cleanstr = TextNormalizer.FromLayerObjectToStringPath(cleanstr)
                                End If
                            End If
                        ElseIf xyj = 1 Then
                            ' For the output, the path text is normalized the same way as the
                            ' input's, then classified by FieldHelper. Its parent location is
                            ' checked before a schema is built.
                            cleanstr = ipTOCLayerParameter.GetAsText()
                            If cleanstr.Contains(StringTable.GetString(51533)) Then
                                cleanstr = TextNormalizer.FromLayerObjectToStringPath(cleanstr)

                            End If

                            ' The classification string decides which schema builder applies
                            ' further down. An empty result skips schema building but still runs
                            ' the parent-folder checks.
                            cleanlst = FieldHelper.ValidateOutputFilePaths(cleanstr)


                            ' Takes the parent of the output path, which is the folder or
                            ' container that would hold it. For C:\data\out.gdb\lines the parent
                            ' checked is C:\data\out.gdb.
                            Dim cDirInfo As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(cleanstr)

                            cDirInfo = cDirInfo.Parent

                            ' A parent that is missing, or that carries the read-only attribute,
                            ' produces an error on the output parameter and stops validation of
                            ' the remaining parameters.
                            If cDirInfo.Exists = True Then
                                If (cDirInfo.Attributes And IO.FileAttributes.ReadOnly) > 0 Then
                                    iMsg.ReplaceError(xyj, 2, pParam.DisplayName & StringTable.GetString(62321) & cDirInfo.FullName & StringTable.GetString(144619))
                                    Exit For
                                End If

                            Else
                                iMsg.ReplaceError(xyj, 2, pParam.DisplayName & StringTable.GetString(62321) & cDirInfo.FullName & StringTable.GetString(144646))
                                Exit For
                            End If

                            If cleanlst <> String.Empty Then
                                ' The output schema is derived from the input's fields (parameter
                                ' 0), not from anything already at the output location.
                                Dim pMs As IGPParameter = paramvalues.Element(0)
                                Dim pgv As IGPValue = m_gpUtilities.UnpackGPValue(pMs)
                                DETable = m_gpUtilities.DecodeDETable(pgv)

                                ' If the input cannot be decoded as a table, for example while it
                                ' is still unset, validation stops without an error.
                                If DETable Is Nothing Then
                                    Exit For
                                End If

                                DEFeature = DETable
                                pFieldsEdit = DETable.Fields
                                pClone = pFieldsEdit
                                ' Clones the field collection so that adding fields for the output
                                ' never changes the input's own schema.
                                newFieldsEdit = pClone.Clone()

                                Dim pFieldsEdit2 As IFields = Nothing

                                ' ValidateOutputFilePaths classifies the output location. One kind
                                ' builds fields with GetFeatureClassFields, two kinds build them with
                                ' PrepareFields, and any other location is rejected with an error.
                                If cleanlst = StringTable.GetString(53541) Then
                                    pFieldsEdit3 = newFieldsEdit
                                    ' The first location kind converts the cloned fields with
                                    ' GetFeatureClassFields, passing Nothing as the second
                                    ' argument.
                                    pFieldsEdit2 = FieldHelper.GetFeatureClassFields(pFieldsEdit3, Nothing)

                                ElseIf cleanlst = StringTable.GetString(53651) _
                                Or cleanlst = StringTable.GetString(53743) Then
                                    ' Starts as True and is passed by reference, so its value
                                    ' after the call is whatever FieldHelper sets.
                                    Dim bdd As Boolean = True
                                    ' IsFileGeodatabaseFeatureClass returns whether the output is in
                                    ' a geodatabase and sets bdd by reference. Only such an output
                                    ' with bdd False is an error.
                                    Dim bcl As Boolean = FieldHelper.IsFileGeodatabaseFeatureClass(cleanstr, bdd)

                                    If bcl Then
                                        If Not bdd Then
                                            iMsg.ReplaceError(xyj, 2, pParam.DisplayName & StringTable.GetString(139518))
                                            Exit For

                                        End If

                                    End If
                                    pFieldsEdit3 = newFieldsEdit
                                    pFieldsEdit2 = FieldHelper.PrepareFields(pFieldsEdit3)
                                Else
                                    iMsg.ReplaceError(xyj, 2, pParam.DisplayName & StringTable.GetString(139670))
                                    Exit For
                                End If

                                ' If the helper returns Nothing, the unmodified clone of the input
                                ' fields is kept as the output schema.
                                If Not pFieldsEdit2 Is Nothing Then
                                    newFieldsEdit = pFieldsEdit2
                                End If

                                ' Makes sure the output schema contains an integer field named by
                                ' string 54859. It is added only when FindField returns -1, so
                                ' repeated validation passes never add it twice.
                                xyjj = newFieldsEdit.FindField(StringTable.GetString(54859))
                                If xyjj = -1 Then
                                    cfield = New Field
                                    cfield.Name = StringTable.GetString(54859)
                                    cfield.Type = esriFieldType.esriFieldTypeInteger
                                    newFieldsEdit.AddField(cfield)
                                End If

                                ' Clones the output value so the packed result is a separate data
                                ' element. It copies the input's shape type and assigns the
                                ' derived fields, then packs the result back into the output
                                ' parameter so the caller sees the new schema.
                                pClone = ipTOCLayerParameter
                                Dim da As IGPValue = pClone.Clone
                                Dim newDETable As IDEFeatureClass = da
                                newDETable.ShapeType = DEFeature.ShapeType
                                DETable = newDETable

                                DETable.Fields = newFieldsEdit
                                da = DETable
                                m_gpUtilities.PackGPValue(da, pValue)

                            End If

                        ElseIf xyj = 2 Then

                            ' For the field list, the input and output are unpacked again from
                            ' their own slots, because this branch runs independently of the
                            ' earlier iterations.
                            Dim pMs As IGPParameter = paramvalues.Element(0)
                            Dim pMs2 As IGPParameter = paramvalues.Element(1)
                            Dim pgv As IGPValue = m_gpUtilities.UnpackGPValue(pMs)

                            Dim pgv2 As IGPValue = m_gpUtilities.UnpackGPValue(pMs2)

                            cleanstr = pgv2.GetAsText()

                            If cleanstr.Contains(StringTable.GetString(51533)) Then
                                cleanstr = TextNormalizer.FromLayerObjectToStringPath(cleanstr)
                            End If

                            cleanlst = FieldHelper.ValidateOutputFilePaths(cleanstr)

                            DETable = m_gpUtilities.DecodeDETable(pgv)

                            If DETable Is Nothing Then

                                Exit For

                            End If

                            DEFeature = DETable
                            pFieldsEdit = DETable.Fields
                            pClone = pFieldsEdit
                            ' Works on a clone of the input fields, the same as the output branch,
                            ' so lookups never touch the input schema.
                            newFieldsEdit = pClone.Clone()

                            Dim pFCGPValue2 As IGPValueTable = ipTOCLayerParameter


                            ' Removes a row whose field is missing from the input, is a geometry
                            ' field, or is not editable. The Exit For leaves the row loop after
                            ' the first removal because RemoveRecord shifts later rows while the
                            ' loop bound stays fixed. At most one row is removed per pass. Rows
                            ' with an empty field cell are left as they are.
                            For xyjjj = 0 To pFCGPValue2.RecordCount - 1
                                Dim pGPValuez As IGPValue = pFCGPValue2.GetValue(xyjjj, 0)
                                If Not pGPValuez.IsEmpty Then
                                    Dim cfw As String = pGPValuez.GetAsText()

                                    Dim jje As Integer = newFieldsEdit.FindField(cfw)

                                    If jje <> -1 Then

                                        Dim pField As IField = newFieldsEdit.Field(jje)


                                        If pField.Type <> esriFieldType.esriFieldTypeGeometry Then

                                            If Not pField.Editable Then
                                                pFCGPValue2.RemoveRecord(xyjjj)
                                                Exit For
                                            End If

                                        Else

                                            pFCGPValue2.RemoveRecord(xyjjj)

                                            Exit For

                                        End If

                                    Else

                                        pFCGPValue2.RemoveRecord(xyjjj)
                                        Exit For

                                    End If

                                End If

                            Next


                        ElseIf xyj = 3 Then

                            ' The rule table branch repeats the field-list pruning and then checks
                            ' or fills the rule column of each row that remains.
                            Dim pMs As IGPParameter = paramvalues.Element(0)
                            Dim pMs2 As IGPParameter = paramvalues.Element(1)
                            Dim pgv As IGPValue = m_gpUtilities.UnpackGPValue(pMs)
                            Dim pgv2 As IGPValue = m_gpUtilities.UnpackGPValue(pMs2)

                            cleanstr = pgv2.GetAsText()

                            If cleanstr.Contains(StringTable.GetString(51533)) Then
                                cleanstr = TextNormalizer.FromLayerObjectToStringPath(cleanstr)

                            End If

                            cleanlst = FieldHelper.ValidateOutputFilePaths(cleanstr)

                            DETable = m_gpUtilities.DecodeDETable(pgv)

                            If DETable Is Nothing Then

                                Exit For

                            End If

                            DEFeature = DETable
                            pFieldsEdit = DETable.Fields
                            pClone = pFieldsEdit
                            newFieldsEdit = pClone.Clone()

                            Dim pFCGPValue2 As IGPValueTable = ipTOCLayerParameter


                            ' cleanstr4 holds the second field's name and checkcount holds the
                            ' rule text of the current row.
                            Dim cleanstr4 As String = String.Empty
                            Dim checkcount As String = String.Empty


                            For xyjjj = 0 To pFCGPValue2.RecordCount - 1
                                Dim pGPValuez As IGPValue = pFCGPValue2.GetValue(xyjjj, 0)
                                If Not pGPValuez.IsEmpty Then
                                    Dim cfw As String = pGPValuez.GetAsText()

                                    Dim jje As Integer = newFieldsEdit.FindField(cfw)

                                    If jje <> -1 Then

                                        Dim pField As IField = newFieldsEdit.Field(jje)


                                        If pField.Type <> esriFieldType.esriFieldTypeGeometry Then

                                            ' As in the field list, the first row naming a
                                            ' non-editable field is removed and the row loop ends
                                            ' for this pass.
                                            If Not pField.Editable Then
                                                pFCGPValue2.RemoveRecord(xyjjj)
                                                Exit For
                                            End If

                                            Dim pGPValue3 As IGPValue = pFCGPValue2.GetValue(xyjjj, 1)
                                            Dim pGPStringValue As IGPString = New GPString
                                            If pGPValue3.IsEmpty Then


                                                ' Field types up to esriFieldTypeDouble are
                                                ' SmallInteger, Integer, Single and Double, so this
                                                ' branch means numeric. An empty rule becomes string
                                                ' 101179 for a numeric field and string 99286 for
                                                ' any other type, and the parameter's message is
                                                ' cleared.
                                                If pField.Type <= esriFieldType.esriFieldTypeDouble Then

                                                    pGPStringValue.Value = StringTable.GetString(101179)

                                                Else
                                                    pGPStringValue.Value = StringTable.GetString(99286)
                                                End If
                                                pFCGPValue2.SetValue(xyjjj, 1, pGPStringValue)
                                                iMsg.ReplaceMessage(xyj, "")
                                            Else

                                                checkcount = pGPValue3.GetAsText()

                                                If pField.Type <= esriFieldType.esriFieldTypeDouble Then

                                                    ' A numeric field accepts six rule strings. Anything
                                                    ' else is reset to 101179. For example, a Double
                                                    ' field whose rule is 99286 is reset to 101179.
                                                    If checkcount <> StringTable.GetString(101179) And checkcount <> StringTable.GetString(101164) And checkcount <> StringTable.GetString(101149) And checkcount <> StringTable.GetString(102051) And checkcount <> StringTable.GetString(171461) And checkcount <> StringTable.GetString(102070) Then

                                                        pGPStringValue.Value = StringTable.GetString(101179)
                                                        pFCGPValue2.SetValue(xyjjj, 1, pGPStringValue)
                                                        iMsg.ReplaceMessage(xyj, "")
                                                    Else

                                                        ' The two rules 171461 and 102070 also need column 2
                                                        ' to name a field that exists in the input and is
                                                        ' numeric. Otherwise an error is placed on this
                                                        ' parameter and the row loop ends.
                                                        If checkcount = StringTable.GetString(171461) Or checkcount = StringTable.GetString(102070) Then

                                                            Dim pGPValue4 As IGPValue = pFCGPValue2.GetValue(xyjjj, 2)
                                                            cleanstr4 = pGPValue4.GetAsText()

                                                            Dim jje2 As Integer = newFieldsEdit.FindField(cleanstr4)

                                                            If jje2 = -1 Then
                                                                iMsg.ReplaceError(xyj, 2, StringTable.GetString(171519))
                                                                Exit For
                                                            End If

                                                            Dim cfield2 As IField = newFieldsEdit.Field(jje2)
                                                            ' Types greater than esriFieldTypeDouble (string,
                                                            ' date, geometry and the rest) are rejected as the
                                                            ' second field.
                                                            If cfield2.Type > esriFieldType.esriFieldTypeDouble Then
                                                                iMsg.ReplaceError(xyj, 2, StringTable.GetString(171564))
                                                                Exit For
                                                            End If

                                                            iMsg.ReplaceMessage(xyj, "")
                                                        Else

                                                            pGPStringValue.Value = String.Empty

                                                        End If

                                                    End If
                                                Else

                                                    ' A non-numeric field accepts only 99286, 101140 and
                                                    ' 102051. Any other rule, such as 101179 on a string
                                                    ' field, is reset to 99286.
                                                    If checkcount <> StringTable.GetString(99286) And checkcount <> StringTable.GetString(101140) And checkcount <> StringTable.GetString(102051) Then
                                                        pGPStringValue.Value = StringTable.GetString(99286)
                                                        pFCGPValue2.SetValue(xyjjj, 1, pGPStringValue)
                                                        iMsg.ReplaceMessage(xyj, "")
                                                    End If
                                                    pGPStringValue.Value = String.Empty
                                                End If

                                            End If


                                        Else

                                            pFCGPValue2.RemoveRecord(xyjjj)

                                            Exit For

                                        End If
                                    Else

                                        pFCGPValue2.RemoveRecord(xyjjj)
                                        Exit For
                                    End If

                                End If

                            Next



                        End If


                    End If

                Next

                ' Returns the messages after every parameter has been checked or the loop has
                ' ended early.
                Validate = iMsg
            Catch ex As Exception
                ' Any unexpected exception, including the Nothing case of ParameterInfo, is
                ' reported as one error that wraps Err.Description between two string table
                ' entries.
                iMsg.AddError(2, StringTable.GetString(138329) & Err.Description & StringTable.GetString(138336))
                Return iMsg
            End Try
        End Function

        ''' <summary>
        ''' Reads parameters 0 to 3 in order, prepares the field list and rule dictionary, passes
        ''' the license checks, and then calls the builder. Problems are reported through the
        ''' message object. The two license checks report through ErrorReporter instead.
        ''' </summary>
        Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) _
                        Implements IGPFunction.Execute

            Dim pIResultTable As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing


            Dim Outcleanstring As String = String.Empty


            Dim cl2000filter As IQueryFilter

            Dim pGPParameter As IGPParameter

            Try


                ' From here on paramArray holds this run's values, which also changes what later
                ' Validate calls read.
                [paramArray] = paramvalues
                pGPParameter = [paramArray].Element(0)
                ipTOCLayerParameter = pGPParameter.Value
                ' Values that arrive as variables are unpacked to the values they hold. The same
                ' step is repeated for each parameter below.
                If TypeOf ipTOCLayerParameter Is IGPVariable Then ipTOCLayerParameter = m_gpUtilities.UnpackGPValue(ipTOCLayerParameter)

                ' Fills pIResultTable with the input feature class and cl2000filter with a query
                ' filter, both by reference.
                m_gpUtilities.DecodeFeatureLayer(ipTOCLayerParameter, pIResultTable, cl2000filter)

                pGPParameter = [paramArray].Element(1)
                ipTOCLayerParameter = pGPParameter.Value
                If TypeOf ipTOCLayerParameter Is IGPVariable Then ipTOCLayerParameter = m_gpUtilities.UnpackGPValue(ipTOCLayerParameter)

                'Set the Output Table Name
                Dim cleanstr3 As String = ipTOCLayerParameter.GetAsText

                ' The environment manager is cast to IGeoProcessorSettings to read the
                ' OverwriteOutput flag.
                Dim gpSet As IGeoProcessorSettings = envMgr

                ' An existing output is deleted only when the environment allows overwriting.
                ' Otherwise an error is added to the messages and the run ends.
                If m_gpUtilities.Exists(ipTOCLayerParameter) Then
                    If gpSet.OverwriteOutput = True Then
                        message.AddWarning(cleanstr3 & StringTable.GetString(138355))
                        m_gpUtilities.Delete(ipTOCLayerParameter)
                    Else
                        message.AddError(2, cleanstr3 & StringTable.GetString(138418))
                        Exit Sub
                    End If
                End If

                pGPParameter = [paramArray].Element(2)
                ipTOCLayerParameter = pGPParameter.Value
                If TypeOf ipTOCLayerParameter Is IGPVariable Then ipTOCLayerParameter = m_gpUtilities.UnpackGPValue(ipTOCLayerParameter)
                Outcleanstring = ipTOCLayerParameter.GetAsText

                Dim cfields As List(Of String) = New List(Of String)

                ' An empty table leaves cfields empty, and it is still passed to the builder.
                Dim pFCGPValue As IGPValueTable = ipTOCLayerParameter

                If pFCGPValue.RecordCount > 0 Then

                    For xyis As Integer = 0 To pFCGPValue.RecordCount - 1
                        Dim pGPValue As IGPValue = pFCGPValue.GetValue(xyis, 0)


                        If Not pGPValue.IsEmpty Then
                            Dim cfw As String = pGPValue.GetAsText()

                            ' Field names are collected in row order. Empty rows are skipped, and
                            ' repeated names are added again.
                            cfields.Add(cfw)

                        End If


                    Next

                End If

                ' Every editable input field starts with the 99286 rule. Rows from the rule table
                ' then override it per field name; rows naming fields not in cref are ignored,
                ' except in the weighted branch below.
                Dim cref As New Dictionary(Of String, String)

                ' Only editable input fields get an entry. Dictionary.Add throws on a repeated
                ' key, and such an exception would end up in the Catch below.
                Dim cfields2 As IFields = pIResultTable.Fields

                For xyi As Integer = 0 To cfields2.FieldCount - 1

                    Dim ffield As IField = cfields2.Field(xyi)

                    If ffield.Editable Then
                        cref.Add(ffield.Name, StringTable.GetString(99286))
                    End If

                Next

                pGPParameter = [paramArray].Element(3)
                ipTOCLayerParameter = pGPParameter.Value
                If TypeOf ipTOCLayerParameter Is IGPVariable Then ipTOCLayerParameter = m_gpUtilities.UnpackGPValue(ipTOCLayerParameter)

                Dim cl123 As New Dictionary(Of String, String)

                Dim cleanField As String = String.Empty
                Dim pTableGPMultiValue As IGPValueTable = ipTOCLayerParameter

                For xyi As Integer = 0 To pTableGPMultiValue.RecordCount - 1

                    ' A row takes effect only when both its field cell and its rule cell are
                    ' filled. Rows with either cell empty are ignored.
                    Dim fieldGP As IGPValue = pTableGPMultiValue.GetValue(xyi, 0)
                    If Not fieldGP.IsEmpty Then

                        Dim cfielsdName As String = fieldGP.GetAsText() 'Field Name

                        Dim CalGP As IGPValue = pTableGPMultiValue.GetValue(xyi, 1)
                        If Not CalGP.IsEmpty Then

                            Dim clscal As String = CalGP.GetAsText()
                            ' For the two paired rules the stored value becomes the rule text, the
                            ' separator string 52233, and the second field's name as spelled in
                            ' the input class. The second field is then recorded in cl123 and
                            ' dropped from cref. For example, row (A, 171461, B) with both fields
                            ' editable gives cref(A) = 171461 text & separator & B, and removes B
                            ' from cref.
                            If clscal = StringTable.GetString(171461) Or clscal = StringTable.GetString(102070) Then

                                Dim GpField As IGPValue = pTableGPMultiValue.GetValue(xyi, 2)
                                If Not GpField.IsEmpty() Then

                                    cleanField = GpField.GetAsText  'Field Name

                                    Dim clsField As Integer = pIResultTable.FindField(cleanField)
                                    If clsField <> -1 Then
                                        Dim pField As IField = pIResultTable.Fields.Field(clsField)
                                        cleanField = pField.Name
                                        ' cl123 is keyed by second fields, so a field already used
                                        ' as the second field of an earlier row cannot get a
                                        ' paired rule itself. Given rows (A, 171461, B) then (B,
                                        ' 102070, C), the second row is skipped and B stays out of
                                        ' cref.
                                        If Not cl123.ContainsKey(cfielsdName) Then
                                            clscal = clscal & StringTable.GetString(52233) & cleanField
                                            If cref.ContainsKey(cfielsdName) Then
                                                cref(cfielsdName) = clscal
                                                cl123(cleanField) = StringTable.GetString(105176)
                                                If cref.ContainsKey(cleanField) Then
                                                    cref.Remove(cleanField)
                                                End If
                                            End If

                                        End If

                                    Else
                                        ' If the named second field is not in the input, the
                                        ' target's rule becomes 99286. The indexer adds the key
                                        ' even for a field that was not in cref.
                                        cref(cfielsdName) = StringTable.GetString(99286)

                                    End If

                                End If

                            Else
                                If cref.ContainsKey(cfielsdName) Then
                                    ' Other rules replace the default only for fields already in
                                    ' cref, so rows naming non-editable or unknown fields change
                                    ' nothing.
                                    cref(cfielsdName) = clscal
                                End If

                            End If
                        End If

                    End If


                Next


                ' If this sum of ToolConfig.ShapeCodes entries is not 10, an error is shown
                ' through ErrorReporter and the run ends without adding a geoprocessing message.
                If 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) <> 10 Then
                    Dim cShown As Boolean = ErrorReporter.ShowError(StringTable.GetString(148))
                    Return
                End If

                ' The same early return happens when the stored license key fails validation.
                If Not LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) Then
                    ErrorReporter.ShowError(StringTable.GetString(148))
                    Return
                End If

                Dim c2000sdescrip As String = StringTable.GetString(139729)
                Dim cName As String = DisplayName

                ' The start of the run is logged with the tool's display name. Both outcomes below
                ' log a matching result entry.
                MessageHelper.LogAction(StringTable.GetString(139784), cName, True)

                ' The builder receives the input class, the output path, the field list and the
                ' rule dictionary. A Nothing result is treated as failure.
                Dim pIResultFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = FeatureClassBuilder.CleanToolStr(pIResultTable, cleanstr3, cfields, cref)


                If pIResultFeatureClass Is Nothing Then
                    ' On failure an error naming the tool is added, and two log entries record the
                    ' failure and close the run.
                    message.AddError(2, StringTable.GetString(138649) & cName & c2000sdescrip)

                    MessageHelper.LogAction(StringTable.GetString(138684), cName, True)

                    MessageHelper.LogAction(StringTable.GetString(138699), String.Empty, False)

                    Exit Sub
                End If

                ' On success the completion entry and the same closing entry are logged. Nothing
                ' else is written to the message object.
                MessageHelper.LogAction(StringTable.GetString(138790), cName, True)

                MessageHelper.LogAction(StringTable.GetString(138699), String.Empty, False)

            Catch ex As Exception

                ' Any exception ends the run with an error carrying Err.Description. If the output
                ' existed and overwriting was allowed, it has already been deleted by this point.
                message.AddError(2, StringTable.GetString(151733) & Err.Description)
                Exit Sub

            End Try

        End Sub


    End Class


End Namespace
