' Splits the polyline features of an input layer into a new output feature class at points along
' each line, and exposes this to the ArcGIS geoprocessing framework through IGPFunction.
' ParameterInfo defines five parameters: input layer, output feature class, point source choice,
' numeric value and attribute value table. Validate and Execute both address these parameters by
' position 0 to 4, so that order must stay fixed. Validate fills m_parameters from ParameterInfo
' on its first call, runs the shared GPUtilities validation and then rewrites the output schema
' and the attribute table in place. Execute turns the attribute table into two dictionaries of
' per-field rules, runs configuration and license checks and hands everything to
' FeatureClassBuilder.ET_SplitPolyline.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports App

Namespace QuavaTec
  Public Class LORBEVANSplitPolylines
    Implements IGPFunction

#Region "Private vars"
    ''' <summary>
    ''' Scratch holder for the unpacked value of whichever parameter Validate or Execute is handling
    ''' at the moment; each step overwrites it, so its content is only meaningful for the current
    ''' parameter.
    ''' </summary>
    Private m_value As IGPValue
    ''' <summary>
    ''' In Validate this holds the parameter definitions, filled once from ParameterInfo. Execute
    ''' overwrites it with the incoming runtime values, so its meaning depends on which method ran
    ''' last.
    ''' </summary>
    Private m_parameters As IArray
    Private m_GPUtilities As GPUtilities = New GPUtilities
#End Region

#Region "IGPFunction Members"
    ''' <summary>
    ''' Execute reads this text back as sDisplayName for its log entries and its failure message, so
    ''' changing it also changes those outputs.
    ''' </summary>
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
      Get
        Return "Split Polylines at Point along Line..."
      End Get
    End Property
    Private ReadOnly Property IGPFunction_FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
      Get
        Return NameFactory.CreateFunctionName(94)
      End Get
    End Property
    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
      Get
        Return 1125
      End Get
    End Property


    ''' <summary>
    ''' Resolved against the folder of the running assembly, so the help file has to be deployed
    ''' next to it.
    ''' </summary>
    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
      Get
        Return My.Application.Info.DirectoryPath & "\VelriVan_README.chm"
      End Get
    End Property


    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
      Get
        Return "LorbeVan_split_polylines.xml"
      End Get
    End Property
    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
      Get
        Return "ET_GeoWizards_SplitPolylines"
      End Get
    End Property
    ''' <summary>
    ''' Returning Nothing supplies no custom dialog, so the framework uses its default tool dialog.
    ''' </summary>
    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
      Get
        IGPFunction_DialogCLSID = Nothing
      End Get
    End Property
    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
      IGPFunction_GetRenderer = Nothing
    End Function

    ''' <summary>
    ''' Only gates whether the tool may run; Execute separately validates the license key before
    ''' doing any work.
    ''' </summary>
    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
      Return LicenseChecker.IsLicensed()
    End Function

    ''' <summary>
    ''' Builds a fresh parameter array on every read. The index of each Add call (0 to 4) is the
    ''' index Validate and Execute use, so reordering parameters here breaks both.
    ''' </summary>
    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
      Get
        Try
          Dim [paramArray] As IArray
          Dim param As IGPParameterEdit
          Dim paramValueTable As IGPValueTable
          Dim valueTableType As IGPValueTableType
          Dim dataType As IGPDataType
          Dim dataType2 As IGPDataType
          Dim dataType3 As IGPDataType
          Dim valueDomain1 As IGPFieldDomain
          Dim valueDomain2 As IGPFieldDomain
          Dim codedValueDomain As IGPCodedValueDomain
          Dim compositeDomain As IGPCompositeDomain
          ' Control class for the multi-value field editor, assigned to the attributes parameter
          ' at the end so the value table gets that editor.
          Dim clsid As ESRI.ArcGIS.esriSystem.UID = New UIDClass
          clsid.Value = "esriGeoprocessing.GPMultiValueFieldEditor"

          [paramArray] = New ESRI.ArcGIS.esriSystem.Array

          param = New GPParameter

          'In Feature Class
          ' Make a poly feature layer type.
          Dim polyFeatDomain As IGPFeatureClassDomain = New GPFeatureClassDomain
          ' Restricts the input to polyline feature classes; layers of any other geometry type
          ' fail the domain check.
          polyFeatDomain.AddType(esriGeometryType.esriGeometryPolyline)
          param.DataType = New GPFeatureLayerType
          param.Domain = polyFeatDomain
          param.Value = New GPFeatureLayer
          param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
          param.DisplayName = "Input Feature Class"
          param.Name = "in_features"
          param.Enabled = True
          param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
          [paramArray].Add(param)

          'Out feature class
          param = New GPParameter
          ' Make a derived output feature class data type.
          param.DataType = New DEFeatureClassType
          ' Starts as an empty DEFeatureClass; Validate case 1 later replaces it with a clone that
          ' carries the computed fields and the input's shape type.
          param.Value = New DEFeatureClass
          param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
          param.DisplayName = "Output Feature Class"
          param.Name = "out_feature_class"
          param.Enabled = True
          param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
          [paramArray].Add(param)

          param = New GPParameter
          param.DataType = New GPStringType
          param.Value = New GPString
          param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
          param.DisplayName = "Point Geometry Source"
          param.Enabled = True
          param.Name = "point_source"
          param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
          ' Each coded value uses the same string as code and label. Validate and Execute compare
          ' the chosen text against entry 71596 to decide whether the numeric value is required.
          Dim point_sourceDomain As IGPCodedValueDomain = New GPCodedValueDomain
          point_sourceDomain.AddStringCode(StringTable.GetString(71596), StringTable.GetString(71596))
          point_sourceDomain.AddStringCode(StringTable.GetString(104976), StringTable.GetString(104976))
          point_sourceDomain.AddStringCode(StringTable.GetString(105007), StringTable.GetString(105007))
          point_sourceDomain.AddStringCode(StringTable.GetString(105034), StringTable.GetString(105034))
          point_sourceDomain.AddStringCode(StringTable.GetString(104930), StringTable.GetString(104930))
          param.Domain = point_sourceDomain
          [paramArray].Add(param)

          param = New GPParameter
          param.DataType = New GPDoubleType
          param.Value = New GPDouble
          param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
          param.DisplayName = "Rest of Value"
          param.Enabled = True
          param.Name = "point_position_value"
          ' Marked optional, yet Validate and Execute both reject an empty or non-numeric value
          ' unless the point source is the 71596 option.
          param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
          [paramArray].Add(param)

          param = New GPParameter
          Dim columnClsid As ESRI.ArcGIS.esriSystem.UID = New UIDClass
          ' One control CLSID, read from StringTable, is shared by all three value table columns.
          columnClsid.Value = StringTable.GetString(137257)

          ' The five choices for what to write into a field. Validate's value-column checks and
          ' Execute's dictionary building compare against these same StringTable entries.
          codedValueDomain = New GPCodedValueDomain
          codedValueDomain.AddStringCode(StringTable.GetString(86257), StringTable.GetString(86257))
          codedValueDomain.AddStringCode(StringTable.GetString(55447), StringTable.GetString(55447))
          codedValueDomain.AddStringCode(StringTable.GetString(55426), StringTable.GetString(55426))
          codedValueDomain.AddStringCode(StringTable.GetString(171461), StringTable.GetString(171461))
          codedValueDomain.AddStringCode(StringTable.GetString(102070), StringTable.GetString(102070))

          ' Field-type filter combined into the composite domain below; a second, similar filter
          ' follows for the composite's third member.
          valueDomain1 = New GPFieldDomain
          valueDomain1.AddType(esriFieldType.esriFieldTypeDouble)
          valueDomain1.AddType(esriFieldType.esriFieldTypeInteger)
          valueDomain1.AddType(esriFieldType.esriFieldTypeSingle)
          valueDomain1.AddType(esriFieldType.esriFieldTypeString)
          valueDomain1.AddType(esriFieldType.esriFieldTypeSmallInteger)
          valueDomain1.AddType(esriFieldType.esriFieldTypeString)

          valueDomain2 = New GPFieldDomain
          valueDomain2.AddType(esriFieldType.esriFieldTypeDouble)
          valueDomain2.AddType(esriFieldType.esriFieldTypeInteger)
          valueDomain2.AddType(esriFieldType.esriFieldTypeSingle)
          valueDomain2.AddType(esriFieldType.esriFieldTypeString)
          valueDomain2.AddType(esriFieldType.esriFieldTypeSmallInteger)

          ' Combines the two field-type filters and the coded choices into the single Domain
          ' assigned to the attributes parameter.
          compositeDomain = New GPCompositeDomain
          compositeDomain.AddDomain(valueDomain1)
          compositeDomain.AddDomain(codedValueDomain)
          compositeDomain.AddDomain(valueDomain2)

          ' Make a value table
          valueTableType = New GPValueTableType

          ' Columns are field name (0), value (1) and related field (2). Validate and Execute read
          ' cells by these column indices.
          dataType = New FieldType
          valueTableType.AddDataType(dataType, "Field Name", 10, columnClsid)

          dataType2 = New GPStringType
          valueTableType.AddDataType(dataType2, "Value", 10, columnClsid)

          dataType3 = New FieldType
          valueTableType.AddDataType(dataType3, StringTable.GetString(171494), 10, columnClsid)
          param.DataType = valueTableType

          ' Initialize the value table
          paramValueTable = New GPValueTable
          ' The value table declares the same data types in the same order as the table type, so
          ' each record lines up with the column definitions.
          paramValueTable.AddDataType(dataType)
          paramValueTable.AddDataType(dataType2)
          paramValueTable.AddDataType(dataType3)
          param.Value = paramValueTable

          param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
          param.DisplayName = "Attribute"
          param.Enabled = True
          ' Ties the field columns to in_features, so the field pickers list the fields of the
          ' chosen input layer.
          param.AddDependency("in_features")
          param.Name = "attributes"
          param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
          ' Want to use GPMultiValueFieldEditor to render
          param.ControlCLSID = clsid
          ' Domain property holds the GPCompositeDomain.
          param.Domain = compositeDomain
          [paramArray].Add(param)
          IGPFunction_ParameterInfo = [paramArray]
        Catch
          ' Any failure while building parameters yields Nothing instead of a partial array.
          Return Nothing
        End Try
      End Get
    End Property

    ''' <summary>
    ''' Runs the framework validation and then applies tool-specific checks per parameter index. It
    ''' may rewrite parameter values: the output schema and the attribute table rows are changed in
    ''' place through paramvalues.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
      IGPFunction_Validate = Nothing
      Dim pOutMsgs As IGPMessages = New GPMessages
      Dim PinFC As IFeatureClass = Nothing
      Try
        ErrorReporter.ClearErrors()
        'set the initial value during the first execution of validate
        If m_parameters Is Nothing Then m_parameters = IGPFunction_ParameterInfo
        ' InternalValidate returns one message per parameter. The loop below replaces message i
        ' for parameter i, so both arrays must follow ParameterInfo's order.
        pOutMsgs = m_GPUtilities.InternalValidate(m_parameters, paramvalues, updateValues, True, envMgr)

        Dim pParam As IGPParameter
        Dim pParam2 As IGPParameter
        Dim pMessage As IGPMessage
        For i As Integer = 0 To m_parameters.Count - 1
          pParam = m_parameters.Element(i)
          pParam2 = paramvalues.Element(i)
          m_value = m_GPUtilities.UnpackGPValue(pParam2)
          pMessage = pOutMsgs.GetMessage(i)
          ' Empty values skip the Select; only parameter 3 gets a check when empty, in the Else
          ' branch at the end.
          If Not m_value.IsEmpty Then
            Select Case i
              Case 0
                'in_features
                If m_GPUtilities.Exists(m_value) Then
                  Dim sInValue As String
                  sInValue = m_value.GetAsText
                  If sInValue.Contains(StringTable.GetString(51533)) Then sInValue = TextNormalizer.FromLayerObjectToStringPath(sInValue)
                End If

              ' Derives the output schema from the input's fields, so the output value already
              ' carries the expected fields and shape type before the tool runs.
              Case 1
                Dim pDEFeatClass As IDEFeatureClass, pDETable As IDETable
                Dim pfields As IFieldsEdit
                Dim pClone As IClone, pCloneFields As IFieldsEdit
                Dim sOutline As String
                sOutline = m_value.GetAsText
                If sOutline.Contains(StringTable.GetString(51533)) Then sOutline = TextNormalizer.FromLayerObjectToStringPath(sOutline)
                ' The returned string is compared below against three StringTable entries; an
                ' empty result leaves the output value untouched.
                Dim sPath As String = FieldHelper.ValidateOutputFilePaths(sOutline)
                If sPath <> String.Empty Then
                  Dim pValueIn As IGPValue, GPvaluein As IGPParameter
                  GPvaluein = paramvalues.Element(0)
                  pValueIn = m_GPUtilities.UnpackGPValue(GPvaluein)
                  pDETable = m_GPUtilities.DecodeDETable(pValueIn)
                  ' Exit For here ends the whole parameter loop, so the checks for parameters 2 to
                  ' 4 are skipped on this pass.
                  If pDETable Is Nothing Then Exit For
                  pDEFeatClass = pDETable
                  pfields = pDETable.Fields
                  pClone = pfields
                  ' Works on a clone so that adding fields never alters the field set of the input
                  ' value.
                  pCloneFields = pClone.Clone

                  Dim pResultFields As IFields = Nothing

                  ' Three outcomes are accepted: 53541 builds feature-class fields, 53651 or 53743
                  ' go through PrepareFields, and any other non-empty result raises an error and
                  ' stops the loop.
                  If sPath = StringTable.GetString(53541) Then
                    pResultFields = FieldHelper.GetFeatureClassFields(pCloneFields, Nothing)
                  ElseIf sPath = StringTable.GetString(53651) Or sPath = StringTable.GetString(53743) Then
                    Dim bIsValid As Boolean = True
                    ' IsFileGeodatabaseFeatureClass also sets bIsValid by reference; an error is
                    ' raised only when it returns True and bIsValid comes back False.
                    If FieldHelper.IsFileGeodatabaseFeatureClass(sOutline, bIsValid) Then
                      If bIsValid = False Then
                        pOutMsgs.ReplaceError(i, 2, pParam.DisplayName & StringTable.GetString(139518))
                        Exit For
                      End If
                    End If
                    pResultFields = FieldHelper.PrepareFields(pCloneFields)
                  Else
                    pOutMsgs.ReplaceError(i, 2, pParam.DisplayName & StringTable.GetString(139670))
                    Exit For
                  End If

                  ' If the helper returns Nothing, the unmodified clone is used as the output
                  ' schema.
                  If pResultFields Is Nothing = False Then
                    pCloneFields = pResultFields
                  End If

                  ' FindField returns -1 when the field is missing, so the integer FID_flannel
                  ' field is added at most once, even across repeated validations.
                  Dim lFINumber As Integer = pCloneFields.FindField("FID_flannel")
                  If lFINumber = -1 Then
                    Dim pNewField As IFieldEdit = New Field
                    pNewField.Name = "FID_flannel"
                    pNewField.Type = esriFieldType.esriFieldTypeInteger
                    pCloneFields.AddField(pNewField)
                  End If

                  Dim pCloneFeatClass As IClone, pAddFeatClass As IDEFeatureClass
                  Dim pGPValue As IGPValue

                  ' Clones the current output value so the new shape type and fields are set on a
                  ' copy, which PackGPValue then writes back into pParam2 and thus into
                  ' paramvalues.
                  pCloneFeatClass = m_value
                  pGPValue = pCloneFeatClass.Clone
                  pAddFeatClass = pGPValue

                  pAddFeatClass.ShapeType = pDEFeatClass.ShapeType

                  pDETable = pAddFeatClass

                  pDETable.Fields = pCloneFields

                  pGPValue = pDETable
                  m_GPUtilities.PackGPValue(pGPValue, pParam2)
                End If

              Case 2
              Case 3
                ' Rejects negative numbers. Text that CDbl cannot convert throws, and the outer
                ' Catch turns that into the general validation error.
                If CDbl(m_value.GetAsText) < 0 Then
                  pOutMsgs.ReplaceError(i, 2, pParam.DisplayName & StringTable.GetString(138258))
                End If
              ' Checks each attribute row against the input's fields and normalizes its value and
              ' related-field cells. Rows that fail are removed from the table the user edits.
              Case 4
                'attributes change
                Dim pInFeatLayer As IGPParameter
                Dim pOutFeatLayer As IGPParameter
                Dim inGPValue As IGPValue
                Dim outGPValue As IGPValue
                Dim outName As String

                pInFeatLayer = paramvalues.Element(0)

                pOutFeatLayer = paramvalues.Element(1)

                inGPValue = m_GPUtilities.UnpackGPValue(pInFeatLayer)
                outGPValue = m_GPUtilities.UnpackGPValue(pOutFeatLayer)
                ' The path is taken from the output parameter (index 1).
                outName = outGPValue.GetAsText
                If outName.Contains(StringTable.GetString(51533)) Then outName = TextNormalizer.FromLayerObjectToStringPath(outName)
                Dim sPath As String = FieldHelper.ValidateOutputFilePaths(outName)

                Dim pDETable As IDETable, pDEInFeatClass As IDEFeatureClass = Nothing
                Dim pInFields As IFieldsEdit, pInClone As IClone, pCopyInFields As IFieldsEdit

                ' Without a decodable input table the field checks cannot run, so the parameter
                ' loop ends.
                pDETable = m_GPUtilities.DecodeDETable(inGPValue)
                If pDETable Is Nothing Then Exit For
                pDEInFeatClass = pDETable
                ' Create copies of the fields
                pInFields = pDETable.Fields
                pInClone = pInFields
                pCopyInFields = pInClone.Clone

                Dim pValueTable As IGPValueTable = m_value
                Dim sFieldValue As String = String.Empty
                Dim sRelField As String = String.Empty
                ' Each record holds a field name in column 0, a rule choice in column 1 and an
                ' optional related field in column 2.
                For t As Integer = 0 To pValueTable.RecordCount - 1
                  Dim fieldCell As IGPValue = pValueTable.GetValue(t, 0)
                  If Not fieldCell.IsEmpty Then
                    Dim sFieldName As String = fieldCell.GetAsText
                    Dim lIndex As Integer = pCopyInFields.FindField(sFieldName)
                    ' The named field must exist, must not be geometry and must be editable;
                    ' otherwise the record is removed. Exit For then leaves only this record loop,
                    ' so later records wait for the next validation pass.
                    If lIndex <> -1 Then
                      Dim pField As IField = pCopyInFields.Field(lIndex)
                      If pField.Type <> esriFieldType.esriFieldTypeGeometry Then
                        If Not pField.Editable Then
                          pValueTable.RemoveRecord(t)
                          Exit For
                        End If
                        Dim valueCell As IGPValue = pValueTable.GetValue(t, 1)
                        Dim pGPString As IGPString = New GPString
                        ' An empty choice defaults to entry 86257, the same default Execute
                        ' assigns to every editable field.
                        If valueCell.IsEmpty Then
                          pGPString.Value = StringTable.GetString(86257)
                          pValueTable.SetValue(t, 1, pGPString)
                          pOutMsgs.ReplaceMessage(i, "")
                        Else
                          sFieldValue = valueCell.GetAsText
                          ' esriFieldType orders SmallInteger 0, Integer 1, Single 2, Double 3, so
                          ' this test selects numeric fields. A Long Integer field (1) takes this
                          ' branch, while a String field (4) goes to the Else branch.
                          If pField.Type <= esriFieldType.esriFieldTypeDouble Then
                            ' Numeric fields accept 86257, 55426, 171461 or 102070; any other
                            ' choice is reset to the default.
                            If sFieldValue <> StringTable.GetString(86257) And sFieldValue <> StringTable.GetString(55426) And sFieldValue <> StringTable.GetString(171461) And sFieldValue <> StringTable.GetString(102070) Then
                              pGPString.Value = StringTable.GetString(86257)
                              pValueTable.SetValue(t, 1, pGPString)
                              pOutMsgs.ReplaceMessage(i, "")
                            ElseIf sFieldValue = StringTable.GetString(171461) Or sFieldValue = StringTable.GetString(102070) Then
                              Dim relCell As IGPValue = pValueTable.GetValue(t, 2)
                              sRelField = relCell.GetAsText
                              Dim lRelIndex As Integer = pCopyInFields.FindField(sRelField)
                              If lRelIndex = -1 Then
                                pOutMsgs.ReplaceError(i, 2, StringTable.GetString(171519))
                                Exit For
                              End If
                              Dim pRelField As IField = pCopyInFields.Field(lRelIndex)
                              If pRelField.Type > esriFieldType.esriFieldTypeDouble Then
                                pOutMsgs.ReplaceError(i, 2, StringTable.GetString(171564))
                                Exit For
                              End If
                              pOutMsgs.ReplaceMessage(i, "")
                            Else
                              ' For the remaining accepted choices the related-field cell is
                              ' cleared, so a stale column 2 never reaches Execute.
                              pGPString.Value = ""
                              pValueTable.SetValue(t, 2, pGPString)
                            End If
                          Else
                            ' Non-numeric fields accept 55447 in place of 55426; otherwise the
                            ' rules match the numeric branch.
                            If sFieldValue <> StringTable.GetString(86257) And sFieldValue <> StringTable.GetString(55447) And sFieldValue <> StringTable.GetString(171461) And sFieldValue <> StringTable.GetString(102070) Then
                              pGPString.Value = StringTable.GetString(86257)
                              pValueTable.SetValue(t, 1, pGPString)
                              pOutMsgs.ReplaceMessage(i, "")
                            ElseIf sFieldValue = StringTable.GetString(171461) Or sFieldValue = StringTable.GetString(102070) Then
                              Dim relCell As IGPValue = pValueTable.GetValue(t, 2)
                              sRelField = relCell.GetAsText
                              Dim lRelIndex As Integer = pCopyInFields.FindField(sRelField)
                              If lRelIndex = -1 Then
                                pOutMsgs.ReplaceError(i, 2, StringTable.GetString(171519))
                                Exit For
                              End If
                              Dim pRelField As IField = pCopyInFields.Field(lRelIndex)
                              If pRelField.Type > esriFieldType.esriFieldTypeDouble Then
                                pOutMsgs.ReplaceError(i, 2, StringTable.GetString(171564))
                                Exit For
                              End If
                              pOutMsgs.ReplaceMessage(i, "")
                            Else
                              pGPString.Value = ""
                              pValueTable.SetValue(t, 2, pGPString)
                            End If
                          End If
                        End If
                      Else
                        pValueTable.RemoveRecord(t)
                        Exit For
                      End If
                    Else
                      pValueTable.RemoveRecord(t)
                      Exit For
                    End If
                  End If
                Next
            End Select
          Else
            ' An empty numeric value is an error only when a point source is chosen and it is not
            ' the 71596 option, which matches the rule Execute enforces.
            If i = 3 Then
              Dim pSourceParam As IGPParameter = paramvalues.Element(2)
              Dim pSourceValue As IGPValue = m_GPUtilities.UnpackGPValue(pSourceParam)
              Dim sPointSource As String = pSourceValue.GetAsText
              If sPointSource <> String.Empty And sPointSource <> StringTable.GetString(71596) Then
                pOutMsgs.ReplaceError(i, 2, pParam.DisplayName & StringTable.GetString(172993))
              End If
            End If
          End If
        Next

      Catch e As Exception
        ' Err.Description carries the text of the caught exception, and the messages built so far
        ' are returned with this error added.
        pOutMsgs.AddError(2, "Error in Validating SplitPolylines -> " & Err.Description & vbNewLine)
        IGPFunction_Validate = pOutMsgs
      End Try

      Return pOutMsgs
    End Function

    ''' <summary>
    ''' Reads the five runtime parameters in order, prepares the output location and the field-rule
    ''' dictionaries, runs the configuration and license checks and then builds the split output.
    ''' Each failure path reports an error through message and returns.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

      Dim pOutFeatClass As IFeatureClass
      Dim pFeatClassOriginal As IFeatureClass = Nothing
      Try
        ' From here on m_parameters holds runtime values rather than definitions, and each
        ' Element(n) matches the ParameterInfo index.
        m_parameters = paramvalues

        Dim paramOUT As IGPParameter

        paramOUT = m_parameters.Element(0)
        m_value = paramOUT.Value


        ' Model-builder variables wrap the real value, so each parameter is unpacked before use.
        If TypeOf m_value Is IGPVariable Then m_value = m_GPUtilities.UnpackGPValue(m_value)

        'Open feature class
        Dim pFields As IFields
        Dim pField As IField
        Dim outworkspace As String

        Dim pQF As IQueryFilter = Nothing
        ' DecodeFeatureLayer fills pFeatClassOriginal by reference; the dictionaries below read
        ' its fields.
        m_GPUtilities.DecodeFeatureLayer(m_value, pFeatClassOriginal, pQF)

        ' Open output workspace
        paramOUT = m_parameters.Element(1)
        m_value = paramOUT.Value
        If TypeOf m_value Is IGPVariable Then m_value = m_GPUtilities.UnpackGPValue(m_value)
        outworkspace = m_value.GetAsText

        Dim pGPProcessorSettings As IGeoProcessorSettings
        pGPProcessorSettings = envMgr
        ' An existing output is deleted with a warning when overwriting is enabled; otherwise the
        ' tool stops before any work is done.
        If m_GPUtilities.Exists(m_value) Then
          If pGPProcessorSettings.OverwriteOutput = True Then
            message.AddWarning(outworkspace & StringTable.GetString(138355))
            m_GPUtilities.Delete(m_value)
          Else
            message.AddError(2, outworkspace & StringTable.GetString(138418))
            Exit Sub
          End If
        End If

        paramOUT = m_parameters.Element(2)
        m_value = paramOUT.Value
        If TypeOf m_value Is IGPVariable Then m_value = m_GPUtilities.UnpackGPValue(m_value)
        Dim point_sourceValue As String = m_value.GetAsText
        Dim rest_of_value As Double
        paramOUT = m_parameters.Element(3)
        m_value = paramOUT.Value
        If TypeOf m_value Is IGPVariable Then m_value = m_GPUtilities.UnpackGPValue(m_value)
        ' Worked cases: with point source 71596 and an empty or non-numeric value, rest_of_value
        ' is 0. With any other source, the same input is an error. A value of "12.5" gives 12.5
        ' whatever the source.
        If m_value.IsEmpty Then
          If point_sourceValue <> StringTable.GetString(71596) Then
            message.AddError(2, StringTable.GetString(173082))
            Exit Sub
          Else
            rest_of_value = 0
          End If
        Else
          If IsNumeric(m_value.GetAsText) Then
            rest_of_value = CDbl(m_value.GetAsText)
          ElseIf point_sourceValue <> StringTable.GetString(71596) Then
            message.AddError(2, StringTable.GetString(173082))
            Exit Sub
          Else
            rest_of_value = 0
          End If
        End If


        ' Starts with every editable input field mapped to default 86257; non-editable fields
        ' never get an entry here.
        Dim sFieldsDic As New Dictionary(Of String, String)
        pFields = pFeatClassOriginal.Fields
        For i = 0 To pFields.FieldCount - 1
          pField = pFields.Field(i)
          If pField.Editable = True Then
            sFieldsDic.Add(pField.Name, StringTable.GetString(86257))
          End If
        Next

        paramOUT = m_parameters.Element(4)
        m_value = paramOUT.Value
        If TypeOf m_value Is IGPVariable Then m_value = m_GPUtilities.UnpackGPValue(m_value)
        Dim fieldsDic As New Dictionary(Of String, String)
        Dim destField As String = String.Empty
        Dim fieldValue As IGPValue, fieldSValue As IGPValue, fieldTValue As IGPValue
        Dim fieldsStr As String, sfieldName As String
        Dim index As Integer
        Dim pDestField As IField
        Dim valueTable As IGPValueTable = m_value
        ' Applies the attribute table on top of the defaults. Rows with an empty field name or
        ' empty choice are ignored.
        For i = 0 To valueTable.RecordCount - 1
          fieldValue = valueTable.GetValue(i, 0)
          If Not fieldValue.IsEmpty Then
            sfieldName = fieldValue.GetAsText
            fieldSValue = valueTable.GetValue(i, 1)
            If Not fieldSValue.IsEmpty Then
              fieldsStr = fieldSValue.GetAsText
              ' Example: row (A, 171461, B) with B in the input stores 171461 + separator 52233 +
              ' "B" for A, marks B as 105176 in fieldsDic and drops B from sFieldsDic.
              If fieldsStr = StringTable.GetString(171461) Or fieldsStr = StringTable.GetString(102070) Then
                fieldTValue = valueTable.GetValue(i, 2)
                If Not fieldTValue.IsEmpty Then
                  destField = fieldTValue.GetAsText
                  index = pFeatClassOriginal.FindField(destField)
                  If index <> -1 Then
                    pDestField = pFeatClassOriginal.Fields.Field(index)
                    ' Takes the name from the field object, so the dictionary keys use the stored
                    ' spelling rather than the typed text.
                    destField = pDestField.Name
                    ' A source field already used as a destination by an earlier row keeps that
                    ' role, and this row is ignored.
                    If Not fieldsDic.ContainsKey(sfieldName) Then
                      fieldsStr = fieldsStr & StringTable.GetString(52233) & destField
                      If sFieldsDic.ContainsKey(sfieldName) Then
                        sFieldsDic(sfieldName) = fieldsStr
                        fieldsDic(destField) = StringTable.GetString(105176)
                        If sFieldsDic.ContainsKey(destField) Then
                          sFieldsDic.Remove(destField)
                        End If
                      End If
                    End If
                  Else
                    ' When the related field is missing, the source field gets entry 99286; the
                    ' indexer assignment adds the key if it is absent.
                    sFieldsDic(sfieldName) = StringTable.GetString(99286)
                  End If
                End If
              Else
                ' Plain choices apply only to fields already present, that is, editable fields
                ' that were not taken as a related destination.
                If sFieldsDic.ContainsKey(sfieldName) Then
                  sFieldsDic(sfieldName) = fieldsStr
                End If
              End If
            End If
          End If
        Next

        Dim confirmAction As Boolean

        ' Unless this sum of ToolConfig.ShapeCodes entries equals 10, the tool reports through
        ' ErrorReporter and ends without creating output.
        If (2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9)) <> 10 Then
          confirmAction = ErrorReporter.ShowError("LORBEVANSplitPolylines")
          Exit Sub
        End If

        ' A key that fails validation also ends the tool before any output is created.
        If LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) = False Then
          confirmAction = ErrorReporter.ShowError("LORBEVANSplitPolylines")
          Exit Sub
        End If

        Dim sUsageLog As String = StringTable.GetString(139729)
        Dim sDisplayName As String = IGPFunction_DisplayName
        MessageHelper.LogAction(StringTable.GetString(139784), sDisplayName, True)

        ' Nothing from the builder means no output was created; both outcomes are logged, and the
        ' failure also adds an error message.
        pOutFeatClass = FeatureClassBuilder.ET_SplitPolyline(pFeatClassOriginal, outworkspace, point_sourceValue, rest_of_value, sFieldsDic, fieldsDic)
        If pOutFeatClass Is Nothing Then

          message.AddError(2, "Error: failed in creating the output feature class." & sDisplayName & sUsageLog)
          MessageHelper.LogAction(StringTable.GetString(138684), sDisplayName, True)
          MessageHelper.LogAction(StringTable.GetString(138699), "", False)
        Else
          MessageHelper.LogAction(StringTable.GetString(138790), sDisplayName, True)
          MessageHelper.LogAction(StringTable.GetString(138699), "", False)
        End If


      Catch e As Exception
        ' Any exception during execution is reported as a single error using the text of the
        ' caught exception.
        message.AddError(2, "Error in merging selected lines: " & Err.Description)
      End Try
    End Sub

#End Region

  End Class
End Namespace
