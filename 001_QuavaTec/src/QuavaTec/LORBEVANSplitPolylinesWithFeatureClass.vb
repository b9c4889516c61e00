' Wraps a polyline split routine as an ArcGIS geoprocessing function: it takes a polyline layer, a
' layer whose features split it, an output feature class, an optional distance and a table of
' per-field rules, and hands them to FeatureClassBuilder.SplitPolylinesWithFeatureClass.
' ParameterInfo defines the five parameters in a fixed order, and Validate and Execute both read
' the runtime array by index 0 to 4, so that order must stay in step across all three. Validate
' runs the framework's internal validation through m_GPUtil, then walks each parameter to compare
' spatial references, pack an output schema into parameter 2, check the distance and clean up the
' field-rule table. Execute unpacks the same parameters, handles an existing output according to
' the overwrite setting, turns the rule table into two dictionaries, runs two gating checks and
' calls the split routine. The fields m_paramvalues and m_inputValue are shared by both methods
' and overwritten as each parameter is processed.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports App

Namespace QuavaTec
    Public Class LORBEVANSplitPolylinesWithFeatureClass
        Implements IGPFunction
        ''' <summary>
        ''' Scratch slot for the unpacked value of whichever parameter is being handled; Validate
        ''' and Execute both overwrite it once per parameter, so it only holds meaningful data right
        ''' after each assignment.
        ''' </summary>
        Private m_inputValue As IGPValue
        ''' <summary>
        ''' Validate fills this lazily from ParameterInfo and reads display names from it, while
        ''' Execute replaces it with the live runtime array, so any Validate that follows an Execute
        ''' works from that array.
        ''' </summary>
        Private m_paramvalues As IArray 'Array of parameters
        ''' <summary>
        ''' A single GPUtilities instance serves every unpack, existence check, decode, pack and
        ''' delete call in this class.
        ''' </summary>
        Private m_GPUtil As GPUtilities = New GPUtilitiesClass

        ''' <summary>
        ''' The display name, name, metadata file and help file are all StringTable lookups by
        ''' integer key; changing a key changes the text the framework shows for this tool.
        ''' </summary>
        Private ReadOnly Property DisplayName As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
            Get
                Return StringTable.GetString(19233)
            End Get
        End Property

        Private ReadOnly Property FullName As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
            Get
                ' The tool's full name comes from NameFactory with key 45, which has to match how
                ' the tool is registered there.
                Return NameFactory.CreateFunctionName(45)
            End Get
        End Property

        Private ReadOnly Property HelpContext As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
            Get
                Return 1126
            End Get
        End Property

        Private ReadOnly Property HelpFile As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
            Get
                ' The help path is the application's install directory with a StringTable entry
                ' appended directly, so no separator is added here.
                Return My.Application.Info.DirectoryPath & StringTable.GetString(112642)
            End Get
        End Property

        Private ReadOnly Property MetadataFile As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
            Get
                Return StringTable.GetString(173175)
            End Get
        End Property

        Private ReadOnly Property Name As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
            Get
                Return StringTable.GetString(3467)
            End Get
        End Property

        Private ReadOnly Property DialogCLSID As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
            Get
                ' Returning Nothing sets no custom dialog class for this tool.
                DialogCLSID = Nothing
            End Get
        End Property

        Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
            ' No custom renderer is supplied for any parameter.
            GetRenderer = Nothing
        End Function

        Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
            ' This check goes through LicenseChecker.IsLicensed; Execute also runs its own
            ' separate check with IsLicenseValid before it splits anything.
            IsLicensed = LicenseChecker.IsLicensed()
        End Function

        Private ReadOnly Property ParameterInfo As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
            Get
                ' The array is rebuilt with new objects on every read. Any exception while
                ' building it makes the property return Nothing, and Validate would then fail on
                ' m_paramvalues.Count and end in its Catch.
                Try
                    ' Control class for the field-rule table parameter (index 4), assigned to its
                    ' ControlCLSID further down.
                    Dim uid As UID = New UIDClass With {.Value = StringTable.GetString(142939)}


                    Dim parameterArray As IArray = New ArrayClass
                    Dim parameter As IGPParameterEdit3


                    '0 Input Parameter
                    parameter = New GPParameterClass
                    Dim fcDomain As IGPFeatureClassDomain = New GPFeatureClassDomainClass
                    ' Only polyline layers pass this domain. The split layer (index 1) gets no
                    ' domain, so it accepts any geometry type, and the point checks in Validate
                    ' and Execute depend on that.
                    fcDomain.AddType(esriGeometryType.esriGeometryPolyline)

                    parameter.DataType = New GPFeatureLayerTypeClass
                    parameter.Domain = fcDomain
                    parameter.Value = New GPFeatureLayerClass

                    parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    parameter.DisplayName = StringTable.GetString(138887)
                    ' This name is also passed to AddDependency on parameter 4, so both places
                    ' must use the same StringTable key (138914) for the field list to follow the
                    ' input layer.
                    parameter.Name = StringTable.GetString(138914)
                    parameter.Enabled = True
                    parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    parameterArray.Add(parameter)

                    '1 Split Feature Class
                    parameter = New GPParameterClass
                    parameter.DataType = New GPFeatureLayerTypeClass
                    parameter.Value = New GPFeatureLayerClass
                    parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    parameter.DisplayName = StringTable.GetString(173254)
                    parameter.Enabled = True
                    parameter.Name = StringTable.GetString(173281)
                    parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    parameterArray.Add(parameter)

                    '2 Output Feature Class
                    parameter = New GPParameterClass
                    ' The output is a DEFeatureClass value; Validate clones it, gives it a shape
                    ' type and fields taken from the input, and packs it back as the output
                    ' schema.
                    parameter.DataType = New DEFeatureClassTypeClass
                    parameter.Value = New DEFeatureClassClass
                    parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    parameter.DisplayName = StringTable.GetString(138941)
                    parameter.Name = StringTable.GetString(138982)
                    parameter.Enabled = True
                    parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    parameterArray.Add(parameter)

                    '3 Distance Value 
                    parameter = New GPParameterClass
                    ' The distance is optional. When it is empty, Execute uses 0, unless the split
                    ' layer holds points, in which case both Validate and Execute report an error.
                    parameter.DataType = New GPDoubleTypeClass
                    parameter.Value = New GPDoubleClass
                    parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    parameter.DisplayName = StringTable.GetString(163473)
                    parameter.Enabled = True
                    parameter.Name = StringTable.GetString(140436)
                    parameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    parameterArray.Add(parameter)

                    '4 field mapping Parameters
                    parameter = New GPParameterClass

                    Dim uid3 As UID = New UIDClass()
                    ' uid3 is passed as the control for each of the three value-table columns
                    ' below.
                    uid3.Value = StringTable.GetString(137257)
                    'set up the field rules
                    Dim pDomainConstsTable As IGPCodedValueDomain = New GPCodedValueDomainClass
                    With pDomainConstsTable
                        ' Each code uses the same string as both name and value, so the text
                        ' stored in a table cell is exactly the text that Validate and Execute
                        ' compare against these keys.
                        .AddStringCode(StringTable.GetString(86257), StringTable.GetString(86257))
                        .AddStringCode(StringTable.GetString(55447), StringTable.GetString(55447))
                        .AddStringCode(StringTable.GetString(55426), StringTable.GetString(55426))
                        .AddStringCode(StringTable.GetString(171461), StringTable.GetString(171461))
                        .AddStringCode(StringTable.GetString(102070), StringTable.GetString(102070))
                    End With
                    Dim pDomainFields As IGPFieldDomain = New GPFieldDomainClass
                    With pDomainFields
                        ' Field-type filters that restrict which fields the table's field columns
                        ' offer.
                        .AddType(esriFieldType.esriFieldTypeDouble)
                        .AddType(esriFieldType.esriFieldTypeInteger)
                        .AddType(esriFieldType.esriFieldTypeSingle)
                        .AddType(esriFieldType.esriFieldTypeString)
                        .AddType(esriFieldType.esriFieldTypeSmallInteger)
                        .AddType(esriFieldType.esriFieldTypeString)
                    End With

                    Dim pDomainModFields As IGPFieldDomain = New GPFieldDomainClass
                    With pDomainModFields
                        .AddType(esriFieldType.esriFieldTypeDouble)
                        .AddType(esriFieldType.esriFieldTypeInteger)
                        .AddType(esriFieldType.esriFieldTypeSingle)
                        .AddType(esriFieldType.esriFieldTypeString)
                        .AddType(esriFieldType.esriFieldTypeSmallInteger)
                    End With
                    'the parameter domains
                    Dim pCompDomain As IGPCompositeDomain = New GPCompositeDomainClass
                    ' The three domains are added in the same order as the three value-table
                    ' columns defined below.
                    pCompDomain.AddDomain(pDomainFields)
                    pCompDomain.AddDomain(pDomainConstsTable)
                    pCompDomain.AddDomain(pDomainModFields)

                    ' The table has three columns: a source field (column 0), a rule chosen from
                    ' the coded values (column 1) and a second field (column 2). Validate and
                    ' Execute both read them by these indices.
                    Dim pExcludeDetails As IGPValueTableType = New GPValueTableTypeClass

                    Dim pETypeCol As IGPDataType = New FieldTypeClass
                    Dim pEIdCol As IGPDataType = New GPStringTypeClass
                    Dim pCETypeCol As IGPDataType = New FieldTypeClass
                    pExcludeDetails.AddDataType(pETypeCol, StringTable.GetString(63496), 10, uid3)
                    pExcludeDetails.AddDataType(pEIdCol, StringTable.GetString(143016), 10, uid3)
                    pExcludeDetails.AddDataType(pCETypeCol, StringTable.GetString(171494), 10, uid3)

                    ' The value's column types are added in the same order as the type's columns,
                    ' so that cell (row, n) matches column n.
                    Dim pgpValTable As IGPValueTable = New GPValueTableClass

                    pgpValTable.AddDataType(pETypeCol)
                    pgpValTable.AddDataType(pEIdCol)
                    pgpValTable.AddDataType(pCETypeCol)
                    parameter.DataType = pExcludeDetails
                    parameter.Value = pgpValTable
                    parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    parameter.DisplayName = StringTable.GetString(143039)
                    parameter.Enabled = True
                    ' Makes the table depend on the input layer (parameter 0), so its field
                    ' choices come from that layer.
                    parameter.AddDependency(StringTable.GetString(138914))
                    parameter.Name = StringTable.GetString(143084)
                    parameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional

                    parameter.ControlCLSID = uid

                    parameter.Domain = pCompDomain
                    parameterArray.Add(parameter)
                    Return parameterArray

                Catch
                    Return Nothing

                End Try

            End Get
        End Property

        'Purpose: The validate function can be used to internally validate parameter values.
        Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

            ' Despite its name, this is the parameter index that drives the main loop and selects
            ' the Case branch below.
            Dim pIdxSplitFields As Integer
            Dim pFieldIdx As Integer
            Dim pFCName As String
            Dim pInputFclass As IFeatureClass = Nothing
            Dim pTargLayerInputFC As IFeatureClass = Nothing
            Dim pTV1 As IGPValueTable
            ' Set while handling parameter 1 and read when parameter 3 is empty. The loop runs in
            ' index order, so index 1 is always handled before index 3 in the same call.
            Dim pSplit As Boolean
            Dim pFieldMod As String
            Dim pQueryFilter As IQueryFilter

            'set up the message array
            Dim pGPMessages As IGPMessages = New GPMessagesClass()

            Try
                ErrorReporter.ClearErrors()
                Dim pFieldVal As IGPValue
                ' ParameterInfo is only read when no array is held yet; after an Execute, the
                ' runtime array is used instead.
                If m_paramvalues Is Nothing Then
                    m_paramvalues = ParameterInfo
                End If
                'Get the messages back from the open tool on internal validation
                pGPMessages = m_GPUtil.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

                'Sync the parameters from the tool so that the messages correspond correctly.
                Dim pParam As IGPParameter
                Dim pGPParameter As IGPParameter

                ' The count comes from m_paramvalues, but values are read from paramvalues at the
                ' same index, so both arrays must have the same length and order.
                For pIdxSplitFields = 0 To m_paramvalues.Count - 1
                    pParam = m_paramvalues.Element(pIdxSplitFields)
                    pGPParameter = paramvalues.Element(pIdxSplitFields)
                    m_inputValue = m_GPUtil.UnpackGPValue(pGPParameter)

                    Dim pGPMessage As IGPMessage = pGPMessages.GetMessage(pIdxSplitFields)
                    ' Empty values skip every check except the distance rule in the Else branch at
                    ' the bottom.
                    If m_inputValue.IsEmpty() = False Then
                        Select Case pIdxSplitFields

                            Case 0
                                ' Parameter 0 only decodes the input feature class into
                                ' pInputFclass, which parameter 1 needs for its spatial reference
                                ' comparison.
                                If m_GPUtil.Exists(m_inputValue) = True Then
                                    pFCName = m_inputValue.GetAsText()
                                    If (pFCName.Contains(StringTable.GetString(51533))) Then
                                        pFCName = TextNormalizer.FromLayerObjectToStringPath(pFCName)
                                    End If
                                    pQueryFilter = Nothing
                                    Call m_GPUtil.DecodeFeatureLayer(m_inputValue, pInputFclass, pQueryFilter)
                                End If


                            Case 1
                                If m_GPUtil.Exists(m_inputValue) = True Then
                                    pFCName = m_inputValue.GetAsText()
                                    If (pFCName.Contains(StringTable.GetString(51533))) Then
                                        pFCName = TextNormalizer.FromLayerObjectToStringPath(pFCName)
                                    End If

                                    pQueryFilter = Nothing
                                    Call m_GPUtil.DecodeFeatureLayer(m_inputValue, pTargLayerInputFC, pQueryFilter)

                                    ' If the input layer was empty or could not be decoded, the
                                    ' spatial reference and point checks are skipped and the loop
                                    ' moves on to parameter 2.
                                    If pInputFclass Is Nothing Then Continue For

                                    Dim pFLDataset As IGeoDataset
                                    pFLDataset = pInputFclass
                                    Dim pfcSpatRef As ISpatialReference
                                    pfcSpatRef = pFLDataset.SpatialReference

                                    pFLDataset = pTargLayerInputFC
                                    Dim pTLSpatRef As ISpatialReference
                                    pTLSpatRef = pFLDataset.SpatialReference

                                    If ErrorReporter.AreSpatialReferencesEqual(pfcSpatRef, pTLSpatRef) = False Then
                                        ' Severity 2 replaces the framework's message for
                                        ' parameter 1 with this error.
                                        pGPMessages.ReplaceError(pIdxSplitFields, 2, StringTable.GetString(138090))
                                    End If

                                    ' Only esriGeometryPoint sets pSplit, so multipoint or any
                                    ' other split geometry leaves the distance optional.
                                    If pTargLayerInputFC.ShapeType = esriGeometryType.esriGeometryPoint Then
                                        pSplit = True
                                    Else
                                        pSplit = False
                                    End If
                                End If

                            Case 2
                                ' The output does not need to exist; this branch builds the schema
                                ' it will have.
                                pFCName = m_inputValue.GetAsText()
                                If (pFCName.Contains(StringTable.GetString(51533))) Then pFCName = TextNormalizer.FromLayerObjectToStringPath(pFCName)

                                ' An empty result from ValidateOutputFilePaths skips schema
                                ' building altogether, and the output parameter is left as the
                                ' framework set it.
                                pFieldMod = FieldHelper.ValidateOutputFilePaths(pFCName)
                                If pFieldMod <> String.Empty Then
                                    Dim pGPVal As IGPParameter
                                    ' The schema is taken from the input layer (parameter 0), not
                                    ' from this parameter's own value.
                                    pGPVal = paramvalues.Element(0)
                                    Dim pVal As IGPValue
                                    pVal = m_GPUtil.UnpackGPValue(pGPVal)
                                    Dim pTable As IDETable = m_GPUtil.DecodeDETable(pVal)

                                    ' Exit For ends the whole parameter loop, so parameters 3 and
                                    ' 4 are not checked in this pass.
                                    If pTable Is Nothing Then Exit For

                                    Dim pFeatureClass As IDEFeatureClass = pTable
                                    Dim pFields As IFieldsEdit = pTable.Fields
                                    Dim pClone As IClone = pFields
                                    ' The fields are cloned so that the edits below change a copy
                                    ' and not the input table's field set.
                                    Dim pOutputFields As IFieldsEdit = pClone.Clone()

                                    Dim pNewFields As IFields = Nothing
                                    ' The value returned by ValidateOutputFilePaths for the output
                                    ' path picks how the output schema is built. Only the codes
                                    ' 53541, 53651 and 53743 are accepted; any other value is an
                                    ' error on this parameter.
                                    If pFieldMod = StringTable.GetString(53541) Then
                                        pNewFields = FieldHelper.GetFeatureClassFields(pOutputFields, Nothing)
                                    ElseIf pFieldMod = StringTable.GetString(53651) Or pFieldMod = StringTable.GetString(53743) Then
                                        Dim pFieldExists As Boolean = True
                                        ' For 53651 and 53743 the field check runs first. If
                                        ' IsFileGeodatabaseFeatureClass succeeds and reports that the field is
                                        ' missing, the parameter gets an error and no schema is
                                        ' packed.
                                        If FieldHelper.IsFileGeodatabaseFeatureClass(pFCName, pFieldExists) = True Then
                                            If pFieldExists = False Then
                                                pGPMessages.ReplaceError(pIdxSplitFields, 2, pParam.DisplayName & StringTable.GetString(139518))
                                                Exit For
                                            End If
                                        End If
                                        pNewFields = FieldHelper.PrepareFields(pOutputFields)
                                    Else
                                        pGPMessages.ReplaceError(pIdxSplitFields, 2, pParam.DisplayName & StringTable.GetString(139670))
                                        Exit For
                                    End If

                                    ' When the helper returns Nothing, the cloned input fields are
                                    ' kept unchanged.
                                    If pNewFields IsNot Nothing Then
                                        pOutputFields = pNewFields
                                    End If

                                    ' The field named by key 54859 is added as an integer field
                                    ' when it is missing, so the packed schema always contains it.
                                    Dim pFound = pOutputFields.FindField(StringTable.GetString(54859))
                                    If pFound = -1 Then
                                        Dim pNewField As IFieldEdit = New FieldClass With {.Name = StringTable.GetString(54859), .Type = esriFieldType.esriFieldTypeInteger}
                                        pOutputFields.AddField(pNewField)
                                    End If

                                    ' The output value is cloned before it is edited, so the
                                    ' parameter's original value is only replaced through
                                    ' PackGPValue.
                                    Dim pNewOID As IClone = m_inputValue
                                    Dim pOutputTable As IGPValue = pNewOID.Clone()

                                    Dim pEFC As IDEFeatureClass = pOutputTable
                                    pEFC.ShapeType = pFeatureClass.ShapeType
                                    pTable = pEFC
                                    pTable.Fields = pOutputFields
                                    pOutputTable = pTable
                                    m_GPUtil.PackGPValue(pOutputTable, pGPParameter)

                                End If

                            Case 3
                                ' The text is converted to a number for the comparison: "-5" gets
                                ' an error, while "0" and "12.5" pass. Text that cannot be
                                ' converted throws into the Catch below.
                                If m_inputValue.GetAsText < 0 Then
                                    pGPMessages.ReplaceError(pIdxSplitFields, 2, pParam.DisplayName & StringTable.GetString(138258))
                                End If

                            Case 4
                                Dim pGPSourceValuesParam As IGPParameter
                                ' The rules are checked against fields of the input layer
                                ' (parameter 0), which is read directly here, and not against
                                ' values kept from earlier iterations.
                                pGPSourceValuesParam = paramvalues.Element(0)

                                Dim pGPTargetValuesParam As IGPParameter
                                pGPTargetValuesParam = paramvalues.Element(1)

                                Dim pSourceValue As IGPValue
                                pSourceValue = m_GPUtil.UnpackGPValue(pGPSourceValuesParam)

                                Dim pTargetValue As IGPValue
                                pTargetValue = m_GPUtil.UnpackGPValue(pGPTargetValuesParam)
                                pFCName = pTargetValue.GetAsText()
                                If (pFCName.Contains(StringTable.GetString(51533))) Then pFCName = TextNormalizer.FromLayerObjectToStringPath(pFCName)

                                pFieldMod = FieldHelper.ValidateOutputFilePaths(pFCName)

                                Dim pTable As IDETable = m_GPUtil.DecodeDETable(pSourceValue)

                                If pTable Is Nothing Then Exit For

                                Dim pFeatureClass As IDEFeatureClass = pTable
                                Dim pfields As IFieldsEdit = pTable.Fields

                                Dim pCloneOID As IClone = pfields
                                Dim pOutputFields As IFieldsEdit = pCloneOID.Clone()

                                pTV1 = m_inputValue
                                Dim pFieldsPath As String = String.Empty
                                Dim pFieldName As String = String.Empty

                                ' Each RemoveRecord is followed by Exit For, so at most one row is
                                ' removed per validation pass and the remaining row indices are
                                ' never shifted mid-loop.
                                For pRecs = 0 To pTV1.RecordCount - 1

                                    pFieldVal = pTV1.GetValue(pRecs, 0)
                                    If pFieldVal.IsEmpty() = False Then

                                        pFieldName = pFieldVal.GetAsText()
                                        pFieldIdx = pOutputFields.FindField(pFieldName)

                                        If pFieldIdx <> -1 Then
                                            Dim pField As IField
                                            pField = pOutputFields.Field(pFieldIdx)

                                            ' Geometry fields and non-editable fields cannot carry
                                            ' a rule, so their rows are dropped.
                                            If pField.Type = esriFieldType.esriFieldTypeGeometry Then
                                                pTV1.RemoveRecord(pRecs)
                                                Exit For
                                            Else
                                                If Not pField.Editable Then
                                                    pTV1.RemoveRecord(pRecs)
                                                    Exit For
                                                End If

                                                Dim pGPVal As IGPValue
                                                pGPVal = pTV1.GetValue(pRecs, 1)

                                                Dim pGPString As IGPString = New GPStringClass
                                                ' An empty rule cell is filled with the first coded
                                                ' value (key 86257), and the parameter's message is
                                                ' cleared.
                                                If pGPVal.IsEmpty() = True Then

                                                    pGPString.Value = StringTable.GetString(86257)
                                                    pTV1.SetValue(pRecs, 1, pGPString)
                                                    pGPMessages.ReplaceMessage(pIdxSplitFields, "")

                                                Else
                                                    pFieldsPath = pGPVal.GetAsText()

                                                    Select Case pField.Type
                                                        ' Numeric fields accept keys 86257, 55426, 171461
                                                        ' and 102070, while the Case Else branch for other
                                                        ' types accepts 86257, 55447, 171461 and 102070. Any
                                                        ' other text is reset to 86257.
                                                        Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble
                                                            If pFieldsPath <> StringTable.GetString(86257) And
                                                               pFieldsPath <> StringTable.GetString(55426) And
                                                               pFieldsPath <> StringTable.GetString(171461) And
                                                               pFieldsPath <> StringTable.GetString(102070) Then

                                                                pGPString.Value = StringTable.GetString(86257)
                                                                pTV1.SetValue(pRecs, 1, pGPString)
                                                                pGPMessages.ReplaceMessage(pIdxSplitFields, "")
                                                            ElseIf pFieldsPath = StringTable.GetString(171461) Or pFieldsPath = StringTable.GetString(102070) Then

                                                                ' Rules 171461 and 102070 need column 2 to name an
                                                                ' existing field. Types above esriFieldTypeDouble
                                                                ' are rejected, which leaves SmallInteger, Integer,
                                                                ' Single and Double.
                                                                Dim pValueT2 As IGPValue
                                                                pValueT2 = pTV1.GetValue(pRecs, 2)
                                                                pFieldMod = pValueT2.GetAsText()

                                                                Dim pFieldFoundLoc1 As Integer
                                                                pFieldFoundLoc1 = pOutputFields.FindField(pFieldMod)
                                                                If pFieldFoundLoc1 = -1 Then
                                                                    pGPMessages.ReplaceError(pIdxSplitFields, 2, StringTable.GetString(171519))
                                                                    Exit For
                                                                End If


                                                                Dim pFieldsetLoc1 As IField
                                                                pFieldsetLoc1 = pOutputFields.Field(pFieldFoundLoc1)
                                                                If pFieldsetLoc1.Type > esriFieldType.esriFieldTypeDouble Then
                                                                    pGPMessages.ReplaceError(pIdxSplitFields, 2, StringTable.GetString(171564))
                                                                    Exit For
                                                                End If
                                                                pGPMessages.ReplaceMessage(pIdxSplitFields, "")

                                                            Else
                                                                ' For the other accepted rules the second-field cell
                                                                ' is cleared, so only 171461 and 102070 rows keep a
                                                                ' value in column 2.
                                                                pGPString.Value = ""
                                                                pTV1.SetValue(pRecs, 2, pGPString)
                                                            End If
                                                        Case Else
                                                            If pFieldsPath <> StringTable.GetString(86257) And
                                                                pFieldsPath <> StringTable.GetString(55447) And
                                                                pFieldsPath <> StringTable.GetString(171461) And
                                                                pFieldsPath <> StringTable.GetString(102070) Then

                                                                pGPString.Value = StringTable.GetString(86257)
                                                                pTV1.SetValue(pRecs, 1, pGPString)
                                                                pGPMessages.ReplaceMessage(pIdxSplitFields, "")
                                                            ElseIf pFieldsPath = StringTable.GetString(171461) Or
                                                                    pFieldsPath = StringTable.GetString(102070) Then

                                                                ' The same second-field check as in the numeric
                                                                ' branch, applied to non-numeric source fields.
                                                                Dim pValueT2 As IGPValue
                                                                pValueT2 = pTV1.GetValue(pRecs, 2)
                                                                pFieldMod = pValueT2.GetAsText()

                                                                Dim pFieldFoundLoc1 As Integer
                                                                pFieldFoundLoc1 = pOutputFields.FindField(pFieldMod)
                                                                If pFieldFoundLoc1 = -1 Then
                                                                    pGPMessages.ReplaceError(pIdxSplitFields, 2, StringTable.GetString(171519))
                                                                    Exit For
                                                                End If

                                                                Dim pFieldsetLoc1 As IField
                                                                pFieldsetLoc1 = pOutputFields.Field(pFieldFoundLoc1)
                                                                If pFieldsetLoc1.Type > esriFieldType.esriFieldTypeDouble Then
                                                                    pGPMessages.ReplaceError(pIdxSplitFields, 2, StringTable.GetString(171564))
                                                                    Exit For
                                                                End If
                                                                pGPMessages.ReplaceMessage(pIdxSplitFields, "")
                                                            Else
                                                                pGPString.Value = ""
                                                                pTV1.SetValue(pRecs, 2, pGPString)
                                                            End If
                                                    End Select
                                                End If
                                            End If
                                        Else
                                            ' A row whose field name is not in the input layer is
                                            ' removed, one row per pass.
                                            pTV1.RemoveRecord(pRecs)
                                            Exit For
                                        End If
                                    End If
                                Next
                        End Select
                    Else
                        ' Only an empty distance reaches this check, and it is an error only when
                        ' parameter 1 marked the split layer as points.
                        If pIdxSplitFields = 3 Then
                            If pSplit = True Then
                                pGPMessages.ReplaceError(pIdxSplitFields, 2, pParam.DisplayName & StringTable.GetString(173308))
                            End If
                        End If
                    End If
                Next
                Return pGPMessages

            Catch ex As Exception
                ' Any exception becomes a single error that includes Err.Description, and the
                ' messages gathered so far are returned with it.
                pGPMessages.AddError(2, StringTable.GetString(138329) & Err.Description & StringTable.GetString(138336))
                Return pGPMessages
            End Try

        End Function

        Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

            Dim pDistValue As Double
            'main function execution in this area
            Dim pInputFclass As IFeatureClass = Nothing
            Dim pOutFClass As IFeatureClass
            Dim pSplitFClass As IFeatureClass = Nothing
            Dim pQueryFilter As IQueryFilter

            Dim pGPParam As IGPParameter
            Try
                ' Replaces the cached array, so later Validate calls read this runtime array
                ' instead of the definitions.
                m_paramvalues = paramvalues
                'get the input feature class key

                pGPParam = m_paramvalues.Element(0)
                m_inputValue = pGPParam.Value
                ' Values that arrive as variables are unpacked to their underlying value before
                ' they are decoded; the same step is repeated for each parameter.
                If (TypeOf m_inputValue Is IGPVariable) Then
                    m_inputValue = m_GPUtil.UnpackGPValue(m_inputValue)
                End If

                pQueryFilter = Nothing
                ' If decoding fails, pInputFclass stays Nothing, and the later read of its Fields
                ' throws into the Catch.
                Call m_GPUtil.DecodeFeatureLayer(m_inputValue, pInputFclass, pQueryFilter)

                pGPParam = m_paramvalues.Element(1)
                m_inputValue = pGPParam.Value
                If (TypeOf m_inputValue Is IGPVariable) Then
                    m_inputValue = m_GPUtil.UnpackGPValue(m_inputValue)
                End If
                pQueryFilter = Nothing
                Call m_GPUtil.DecodeFeatureLayer(m_inputValue, pSplitFClass, pQueryFilter)
                'Target output feature class name
                pGPParam = m_paramvalues.Element(2)
                m_inputValue = pGPParam.Value
                If (TypeOf m_inputValue Is IGPVariable) Then
                    m_inputValue = m_GPUtil.UnpackGPValue(m_inputValue)
                End If
                Dim pOutFCName As String = m_inputValue.GetAsText

                ' The environment manager is cast to IGeoProcessorSettings to read the overwrite
                ' flag.
                Dim pGPSettings As IGeoProcessorSettings = envMgr
                ' If the output already exists, it is deleted when overwrite output is on.
                ' Otherwise an error is added to the messages and the run ends.
                If m_GPUtil.Exists(m_inputValue) Then
                    If pGPSettings.OverwriteOutput = True Then
                        message.AddWarning(pOutFCName & StringTable.GetString(138355))
                        m_GPUtil.Delete(m_inputValue)
                    Else
                        message.AddError(2, pOutFCName & StringTable.GetString(138418))
                        ' Exit Try skips every later step, including the gating checks, logging
                        ' and the split itself.
                        Exit Try
                    End If
                End If

                pGPParam = m_paramvalues.Element(3)
                m_inputValue = pGPParam.Value
                If (TypeOf m_inputValue Is IGPVariable) Then
                    m_inputValue = m_GPUtil.UnpackGPValue(m_inputValue)
                End If
                ' An empty distance becomes 0, except with a point split layer, where it is an
                ' error. Non-empty text is converted implicitly to Double, so non-numeric text
                ' throws into the Catch.
                If Len(m_inputValue.GetAsText()) = 0 Then
                    If pSplitFClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                        message.AddError(2, StringTable.GetString(173450))
                        Exit Try
                    Else
                        pDistValue = 0
                    End If
                Else
                    pDistValue = m_inputValue.GetAsText()
                End If
                'Get all of the fields to set as nulls
                Dim pInFields As IFields
                Dim ifield As IField
                ' Every editable input field starts mapped to the default rule (key 86257); rows
                ' in the rule table then override these entries.
                Dim pDictSNCopyCollection As New Dictionary(Of String, String)

                pInFields = pInputFclass.Fields

                For i As Integer = 0 To pInFields.FieldCount - 1
                    ifield = pInFields.Field(i)
                    If ifield.Editable Then
                        pDictSNCopyCollection.Add(ifield.Name, StringTable.GetString(86257))
                    End If
                Next

                pGPParam = m_paramvalues.Element(4)
                m_inputValue = pGPParam.Value
                If (TypeOf m_inputValue Is IGPVariable) Then
                    m_inputValue = m_GPUtil.UnpackGPValue(m_inputValue)
                End If
                'here we are getting the fields
                Dim pDictSNCopyPath As New Dictionary(Of String, String)
                Dim pGPParamX As IGPValueTable
                Dim pGPValue As IGPValue

                Dim pfieldName As String = String.Empty

                pGPParamX = m_inputValue
                Dim pFieldVals As String = String.Empty
                Dim pFieldVal As String = String.Empty

                ' Example: a row ("A", rule 171461, "B"), with both fields editable and found,
                ' sets A's entry to the rule text joined to "B" by the key 52233 separator, marks
                ' "B" in pDictSNCopyPath with key 105176, and removes "B" from the rule map.
                For recs = 0 To pGPParamX.RecordCount - 1
                    pGPValue = pGPParamX.GetValue(recs, 0)
                    If pGPValue.IsEmpty = False Then
                        pfieldName = pGPValue.GetAsText()
                        Dim pGPDirVal As IGPValue
                        pGPDirVal = pGPParamX.GetValue(recs, 1)
                        If pGPDirVal.IsEmpty = False Then
                            pFieldVals = pGPDirVal.GetAsText()
                            If pFieldVals = StringTable.GetString(171461) Or pFieldVals = StringTable.GetString(102070) Then
                                pGPValue = pGPParamX.GetValue(recs, 2)
                                If pGPValue.IsEmpty = False Then
                                    pFieldVal = pGPValue.GetAsText()
                                    Dim pfieldFoundLoc As Integer
                                    ' The name is looked up again through Fields so that the
                                    ' stored spelling of the field is used.
                                    pfieldFoundLoc = pInputFclass.FindField(pFieldVal)
                                    If pfieldFoundLoc <> -1 Then
                                        Dim ipFieldset As IField
                                        ipFieldset = pInputFclass.Fields.Field(pfieldFoundLoc)
                                        pFieldVal = ipFieldset.Name
                                        ' The check is on the source field, so a field that an
                                        ' earlier row already marked as a second field gets no
                                        ' paired rule.
                                        If pDictSNCopyPath.ContainsKey(pfieldName) = False Then
                                            pFieldVals = pFieldVals & StringTable.GetString(52233) & pFieldVal
                                            If pDictSNCopyCollection.ContainsKey(pfieldName) Then
                                                pDictSNCopyCollection(pfieldName) = pFieldVals
                                                pDictSNCopyPath(pFieldVal) = StringTable.GetString(105176)
                                                If pDictSNCopyCollection.ContainsKey(pFieldVal) Then pDictSNCopyCollection.Remove(pFieldVal)
                                            End If
                                        End If
                                    Else
                                        ' When the second field is missing, the source field is
                                        ' mapped to key 99286; assignment by indexer adds the
                                        ' entry even if the field was not editable.
                                        pDictSNCopyCollection(pfieldName) = StringTable.GetString(99286)
                                    End If
                                End If
                            Else
                                ' Other rules only overwrite fields already in the map, so names
                                ' that are not editable or not in the input are ignored.
                                If pDictSNCopyCollection.ContainsKey(pfieldName) Then
                                    pDictSNCopyCollection(pfieldName) = pFieldVals
                                End If
                            End If
                        End If
                    End If
                Next

                ' When the weighted sum of three ToolConfig.ShapeCodes entries is not 10,
                ' ErrorReporter.ShowError is called and the sub returns before any logging or
                ' splitting, without adding an error to message.
                If 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) <> 10 Then
                    Dim pResult As Boolean
                    pResult = ErrorReporter.ShowError(StringTable.GetString(148))
                    Exit Sub
                End If
                'checking for license
                If LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) = False Then
                    Dim pResult As Boolean
                    pResult = ErrorReporter.ShowError(StringTable.GetString(148))
                    Exit Sub
                End If
                Dim pMsgTail As String = StringTable.GetString(139729)
                Dim toolDispName As String = Me.DisplayName
                Dim IsSucess As Boolean
                ' Logs the start of the run under the tool's display name before the split runs.
                IsSucess = MessageHelper.LogAction(StringTable.GetString(139784), toolDispName, True)

                'Call the split function
                pOutFClass = FeatureClassBuilder.SplitPolylinesWithFeatureClass(pInputFclass, pSplitFClass, pOutFCName, pDistValue, pDictSNCopyCollection, pDictSNCopyPath)

                ' A Nothing result counts as failure: an error is added and two log entries are
                ' written. On success one entry is logged, followed by the same closing entry (key
                ' 138699).
                If pOutFClass Is Nothing Then
                    message.AddError(2, StringTable.GetString(138649) & toolDispName & pMsgTail)
                    IsSucess = MessageHelper.LogAction(StringTable.GetString(138684), toolDispName, True)
                    IsSucess = MessageHelper.LogAction(StringTable.GetString(138699), "", False)
                    Exit Try
                Else
                    MessageHelper.LogAction(StringTable.GetString(138790), toolDispName, True)
                    IsSucess = MessageHelper.LogAction(StringTable.GetString(138699), "", False)
                End If

            Catch ex As Exception
                ' Any exception, such as a failed decode or a bad distance conversion, is reported
                ' as one error with Err.Description.
                message.AddError(2, StringTable.GetString(142843) & Err.Description)
            End Try

        End Sub

    End Class
End Namespace
