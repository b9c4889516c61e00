' Builds a geoprocessing tool that turns a point feature layer into a polyline feature class. The
' framework asks ParameterInfo for seven parameters, calls Validate as values change, then calls
' Execute. Validate builds the parameter descriptions once and caches them, and for the output
' parameter it clones the input's field set into a polyline schema whose Z and M flags follow the
' chosen fields. Execute unpacks each parameter by position, handles an existing output, runs two
' checks, and hands everything to TableBuilder.PointToPolyline, reporting through the message
' object and MessageHelper. Validate and Execute both index parameters by the order set in
' ParameterInfo, so that order must stay in step across all three.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports App

Namespace QuavaTec
''' <summary>
''' Implements IGPFunction so the geoprocessing framework can list, validate and run the tool. Every
''' member is a Private interface implementation, so it is reached only through an IGPFunction
''' reference.
''' </summary>
Public Class LORBEVANPointToPolyline
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction

    ''' <summary>
    ''' Set by Execute to the array it receives and read back only within that same call.
    ''' </summary>
    Private paramvalues As ESRI.ArcGIS.esriSystem.IArray
    ''' <summary>
    ''' Filled lazily by Validate on its first call and reused after that. Its element order matches
    ''' the order of the values array that Validate and Execute index.
    ''' </summary>
    Private parameterInfoArray As ESRI.ArcGIS.esriSystem.IArray
    ''' <summary>
    ''' Scratch value shared by the Validate loop and by Execute. It is overwritten for each
    ''' parameter in turn, so its content always reflects the most recent step.
    ''' </summary>
    Private gpValue As ESRI.ArcGIS.Geodatabase.IGPValue
    ''' <summary>
    ''' Created in the constructor and used for validation, unpacking and packing values, existence
    ''' checks and deleting the output.
    ''' </summary>
    Private gpUtils As ESRI.ArcGIS.Geoprocessing.GPUtilities

    Public Sub New()
        gpUtils = New ESRI.ArcGIS.Geoprocessing.GPUtilities
    End Sub

#Region "IGPFunction Members"

    ''' <summary>
    ''' Also read by Execute as the title in its log and error messages.
    ''' </summary>
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return StringTable.GetString(9280)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName(3)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1032
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The string table entry is appended to the application directory with no separator
            ' added, so that entry must supply any leading separator itself.
            Return My.Application.Info.DirectoryPath & StringTable.GetString(112642)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return StringTable.GetString(146777)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return StringTable.GetString(2138)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing lets the framework use its default tool dialog.
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No custom renderer is supplied for any parameter.
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Only reports the license state. Execute separately validates the license key before
        ' doing any work.
        Return LicenseChecker.IsLicensed()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' One UID instance is shared as the ControlCLSID of all five field parameters.
            Dim uid_field As New UIDClass
            ' Any failure while building the parameters returns Nothing instead of a partial
            ' array.
            Try
                Dim gpFC As ESRI.ArcGIS.Geoprocessing.IGPFeatureClassDomain

                uid_field.Value = StringTable.GetString(137257)
                Dim oGPFieldDomain As IGPFieldDomain
                Dim Params As IArray = New ESRI.ArcGIS.esriSystem.Array

                Dim Param As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameter
                gpFC = New ESRI.ArcGIS.Geoprocessing.GPFeatureClassDomain
                ' Parameter 0 is the required input feature layer. Its domain accepts only point
                ' geometry.
                gpFC.AddType(esriGeometryType.esriGeometryPoint)

                Param.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerTypeClass
                Param.Domain = gpFC
                Param.Value = New GPFeatureLayerClass
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Param.DisplayName = StringTable.GetString(138887)
                Param.Name = StringTable.GetString(138914)
                Param.Enabled = True
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                Params.Add(Param)

                ' Parameter 1 is the required output feature class. Validate replaces its value
                ' with a polyline schema derived from the input.
                Param = New ESRI.ArcGIS.Geoprocessing.GPParameter
                Param.DataType = New ESRI.ArcGIS.Geodatabase.DEFeatureClassType
                Param.Value = New ESRI.ArcGIS.Geodatabase.DEFeatureClassClass
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                Param.DisplayName = StringTable.GetString(138941)
                Param.Enabled = True
                Param.Name = StringTable.GetString(138982)
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                Params.Add(Param)

                ' Parameter 2 is a required input field, either numeric or text. Execute passes
                ' its name as the sort field argument.
                Param = New ESRI.ArcGIS.Geoprocessing.GPParameter
                Param.DataType = New ESRI.ArcGIS.Geodatabase.FieldType
                oGPFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomain
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeString)
                Param.Domain = oGPFieldDomain
                Param.Value = New ESRI.ArcGIS.Geodatabase.FieldClass
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Param.DisplayName = StringTable.GetString(146826)
                Param.Enabled = True
                ' The dependency on the input parameter's name makes the field choices come from
                ' the selected layer. All five field parameters use this same name, so renaming
                ' parameter 0 means changing every one of them.
                Param.AddDependency(StringTable.GetString(138914))
                Param.Name = StringTable.GetString(146861)
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                Param.ControlCLSID = uid_field
                Params.Add(Param)

                ' Parameter 3 is optional and also allows the geometry type, so the shape field
                ' itself can be picked. Execute then swaps that name for a fixed string table
                ' token.
                Param = New ESRI.ArcGIS.Geoprocessing.GPParameter
                Param.DataType = New ESRI.ArcGIS.Geodatabase.FieldType
                oGPFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomain
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeGeometry)
                Param.Domain = oGPFieldDomain
                Param.Value = New ESRI.ArcGIS.Geodatabase.FieldClass
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Param.DisplayName = StringTable.GetString(145984)
                Param.Enabled = True
                Param.AddDependency(StringTable.GetString(138914))
                Param.Name = StringTable.GetString(146116)
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Param.ControlCLSID = uid_field
                Params.Add(Param)

                ' Parameter 4 has the same domain as parameter 3 and supplies the M source.
                Param = New ESRI.ArcGIS.Geoprocessing.GPParameter
                Param.DataType = New ESRI.ArcGIS.Geodatabase.FieldType
                oGPFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomain
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeGeometry)
                Param.Domain = oGPFieldDomain
                Param.Value = New ESRI.ArcGIS.Geodatabase.FieldClass
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Param.DisplayName = StringTable.GetString(146143)
                Param.Enabled = True
                Param.AddDependency(StringTable.GetString(138914))
                Param.Name = StringTable.GetString(146275)
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Param.ControlCLSID = uid_field
                Params.Add(Param)

                ' Parameter 5 is optional and numeric only. It is passed as the line ID field.
                Param = New ESRI.ArcGIS.Geoprocessing.GPParameter
                Param.DataType = New ESRI.ArcGIS.Geodatabase.FieldType
                oGPFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomain
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                Param.Domain = oGPFieldDomain
                Param.Value = New ESRI.ArcGIS.Geodatabase.FieldClass
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Param.DisplayName = StringTable.GetString(146302)
                Param.Enabled = True
                Param.AddDependency(StringTable.GetString(138914))
                Param.Name = StringTable.GetString(146325)
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Param.ControlCLSID = uid_field
                Params.Add(Param)

                ' Parameter 6 is optional, numeric or text. It is passed as the last argument of
                ' PointToPolyline.
                Param = New ESRI.ArcGIS.Geoprocessing.GPParameter
                Param.DataType = New ESRI.ArcGIS.Geodatabase.FieldType
                oGPFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomain
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeSingle)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                oGPFieldDomain.AddType(esriFieldType.esriFieldTypeString)
                Param.Domain = oGPFieldDomain
                Param.Value = New ESRI.ArcGIS.Geodatabase.FieldClass
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Param.DisplayName = StringTable.GetString(146348)
                Param.Enabled = True
                Param.AddDependency(StringTable.GetString(138914))
                Param.Name = StringTable.GetString(146369)
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Param.ControlCLSID = uid_field
                Params.Add(Param)
                ' Seven parameters in this order; indexes 0 to 6 are used directly by Validate and
                ' Execute.
                Return Params
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's standard validation first, then rewrites the output parameter's schema
    ''' whenever that parameter holds a value. The same messages object is returned on both the
    ''' success and the failure path.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim gpMessages As IGPMessages = New GPMessages()
        Dim longueur_strings As String = String.Empty

        Try
            Debug.Print("Validate")
            ' Building the parameter info is costly, so the result is cached on the first call and
            ' reused afterwards.
            If parameterInfoArray Is Nothing Then
                parameterInfoArray = IGPFunction_ParameterInfo()
            End If
            ' InternalValidate returns one message per parameter, which the loop below reads by
            ' index i.
            gpMessages = gpUtils.InternalValidate(parameterInfoArray, paramvalues, updateValues, True, envMgr)


            ' Access parameters
            Dim gpParam_I_ShapeField As IGPParameter = CType(paramvalues.Element(3), IGPParameter)
            ' Elements 3 and 4 are read by position. Their field names later decide HasZ (element
            ' 3) and HasM (element 4) of the output, as Execute passes them as Z and M sources.
            Dim gpValue_I_ShapeField As IGPValue = gpUtils.UnpackGPValue(gpParam_I_ShapeField)
            Dim param_I_ShapeField As String = gpValue_I_ShapeField.GetAsText()
            Dim gpParam_I_ShapeMField As IGPParameter = CType(paramvalues.Element(4), IGPParameter)
            Dim gpValue_I_ShapeMField As IGPValue = gpUtils.UnpackGPValue(gpParam_I_ShapeMField)
            Dim param_I_ShapeMField As String = gpValue_I_ShapeMField.GetAsText()

            ' Pairs each parameter description with the value at the same index. Empty values are
            ' skipped, so no schema is built until the output has a value.
            For i As Integer = 0 To parameterInfoArray.Count - 1
                Dim gpParamInfo As IGPParameter = CType(parameterInfoArray.Element(i), IGPParameter)

                Dim gpParam As IGPParameter = CType(paramvalues.Element(i), IGPParameter)
                gpValue = gpUtils.UnpackGPValue(gpParam)
                Dim gpMessage As IGPMessage = gpMessages.GetMessage(i)
                If Not gpValue.IsEmpty Then
                    If i = 0 Then
                        If gpUtils.Exists(gpValue) Then
                            Dim sDatasetName As String = gpValue.GetAsText
                            If sDatasetName.Contains(StringTable.GetString(51533)) Then
                                sDatasetName = TextNormalizer.FromLayerObjectToStringPath(sDatasetName)
                            End If
                        End If
                    End If
                    ' Output branch. The path is normalized, then
                    ' FieldHelper.ValidateOutputFilePaths returns a name that selects how the
                    ' fields are prepared; an empty result skips the schema work entirely.
                    If i = 1 Then
                        Dim fc As String = gpValue.GetAsText
                        If fc.Contains(StringTable.GetString(51533)) Then
                            fc = TextNormalizer.FromLayerObjectToStringPath(fc)

                        End If
                        Dim sName As String = FieldHelper.ValidateOutputFilePaths(fc)
                        If Not sName = String.Empty Then


                            ' The input is read again and decoded into a data element table. If it
                            ' cannot be decoded, the loop ends and the messages are returned as
                            ' they stand.
                            Dim gpParamInput_I As IGPParameter = CType(paramvalues.Element(0), IGPParameter)
                            Dim gpValueInput_I As IGPValue = gpUtils.UnpackGPValue(gpParamInput_I)
                            deTable = gpUtils.DecodeDETable(gpValueInput_I)
                            If deTable Is Nothing Then Exit For
                            Dim deFeatureClass As IDEFeatureClass = deTable
                            Dim oFieldsEdit As IFieldsEdit = deTable.Fields
                            ' Cloning the field set keeps the edits below from touching the
                            ' input's own field description.
                            Dim clone As IClone = oFieldsEdit
                            Dim newFields As IFieldsEdit = clone.Clone
                            ' Both indexes are looked up on the clone before the field helpers may
                            ' replace it. The Z and M flags therefore depend on the input's
                            ' fields, not on the prepared ones.
                            Dim fldIndex As Integer = newFields.FindField(param_I_ShapeField)
                            Dim fldMIndex As Integer = newFields.FindField(param_I_ShapeMField)

                            Dim gpFields As IFields = Nothing
                            ' Three cases. The first name uses GetFeatureClassFields; the second
                            ' and third go through the file geodatabase check and then
                            ' PrepareFields. Any other name puts an error on the output parameter
                            ' and stops the loop.
                            If sName = StringTable.GetString(53541) Then
                                gpFields = FieldHelper.GetFeatureClassFields(newFields, Nothing)
                            ElseIf sName = StringTable.GetString(53651) Or sName = StringTable.GetString(53743) Then
                                Dim bool_output As Boolean = True
                                ' When the helper returns True and bool_output ends up False, an
                                ' error replaces the output message and the loop stops before any
                                ' schema is packed.
                                If FieldHelper.IsFileGeodatabaseFeatureClass(fc, bool_output) Then
                                    If Not bool_output Then
                                        gpMessages.ReplaceError(i, 2, gpParamInfo.DisplayName & StringTable.GetString(139518))
                                        Exit For
                                    End If
                                End If
                                gpFields = FieldHelper.PrepareFields(newFields)
                            Else
                                gpMessages.ReplaceError(i, 2, gpParamInfo.DisplayName & StringTable.GetString(139670))
                                Exit For

                            End If
                            ' The helpers may return Nothing; in that case the cloned input fields
                            ' are kept as they are.
                            If Not gpFields Is Nothing Then
                                newFields = gpFields
                            End If
                            ' Ensures the output schema has an OID field named OBJECTID, adding
                            ' one only when FindField reports it missing.
                            Dim pOIDIndex As Long = newFields.FindField("OBJECTID")
                            If pOIDIndex = -1 Then
                                '''''''''Field check and creation'''''''''
                                Dim pNewField As IFieldEdit
                                pNewField = New Field
                                pNewField.Name_2 = "OBJECTID"
                                pNewField.Type_2 = esriFieldType.esriFieldTypeOID
                                newFields.AddField(pNewField)
                            End If
                            ' The output value is cloned, so its shape type, Z and M flags and
                            ' fields are set on a copy, and only PackGPValue writes that copy back
                            ' into the parameter.
                            clone = CType(gpValue, IClone)
                            Dim cloneGPvalue As IGPValue = clone.Clone
                            Dim t As IDEFeatureClass = cloneGPvalue
                            t.ShapeType = esriGeometryType.esriGeometryPolyline
                            ' Z is enabled only when the element 3 field exists in the input.
                            If Not fldIndex = -1 Then
                                t.HasZ = True
                            Else
                                t.HasZ = False
                            End If
                            ' M is enabled only when the element 4 field exists in the input.
                            If Not fldMIndex = -1 Then
                                t.HasM = True
                            Else
                                t.HasM = False
                            End If

                            ' The class field deTable holds the copy while the new field set is
                            ' assigned, before it is packed as the output value.
                            deTable = t
                            deTable.Fields = newFields
                            cloneGPvalue = deTable
                            gpUtils.PackGPValue(cloneGPvalue, gpParam)

                        End If
                    End If

                End If
            Next
            Return gpMessages
        Catch
            ' Any exception adds one general error wrapping Err.Description, alongside whatever
            ' messages were already collected.
            gpMessages.AddError(2, StringTable.GetString(138329) & Err.Description & StringTable.GetString(138336))
            Return gpMessages
        End Try
    End Function
    ''' <summary>
    ''' Used only inside Validate, as working storage between decoding the input and packing the
    ''' output schema.
    ''' </summary>
    Private deTable As IDETable

    ''' <summary>
    ''' Reads every parameter by index in the order ParameterInfo defines, then runs the conversion.
    ''' Errors go to message, while the two checks before the conversion report through
    ''' ErrorReporter instead.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim inputFC As IFeatureClass = Nothing
        Dim pFeC As IFeatureClass
        Dim gpParamI As IGPParameter
        Dim param_I_AddSortField As String = String.Empty
        Try
            Debug.Print("Execute")
            ' Stores the array so the class-level paramvalues and gpValue fields carry the values
            ' through the steps below.
            Me.paramvalues = paramvalues

            gpParamI = CType(Me.paramvalues.Element(0), IGPParameter)
            Me.gpValue = gpParamI.Value
            '
            Dim param_I_Output As String
            Dim param_I_ShapeField As String
            Dim param_I_ShapeMField As String
            Dim param_I_AddLineIDField As String
            Dim param_I_AddPolygonIDField As String
            Dim fldIndex As Integer
            Dim fldMIndex As Integer
            Dim pField As IField

            '
            If TypeOf Me.gpValue Is IGPVariable Then
                '      Not interested in GPVariable so simply grab the value from it via IDataObject
                Me.gpValue = gpUtils.UnpackGPValue(Me.gpValue)
            End If
            '
            gpUtils.DecodeFeatureLayer(Me.gpValue, inputFC, Nothing)
            '
            'I_Output ================================================================    
            gpParamI = CType(Me.paramvalues.Element(1), IGPParameter)
            Me.gpValue = gpParamI.Value
            '
            If TypeOf Me.gpValue Is IGPVariable Then
                '      Not interested in GPVariable so simply grab the value from it via IDataObject
                Me.gpValue = gpUtils.UnpackGPValue(Me.gpValue)
            End If
            '
            param_I_Output = Me.gpValue.GetAsText
            Dim gpEnvironmentManager As IGeoProcessorSettings = envMgr
            ' If the output already exists, it is deleted with a warning when the OverwriteOutput
            ' setting is on. Otherwise an error is added and Execute stops before any work is
            ' done.
            If gpUtils.Exists(gpValue) Then
                If gpEnvironmentManager.OverwriteOutput Then
                    message.AddWarning(param_I_Output & StringTable.GetString(138355))
                    gpUtils.Delete(gpValue)
                Else
                    message.AddError(2, param_I_Output & StringTable.GetString(138418))
                    Exit Sub
                End If
            End If

            'I_AddSortField ================================================================    
            gpParamI = CType(Me.paramvalues.Element(2), IGPParameter)
            gpValue = gpParamI.Value
            If TypeOf gpValue Is IGPVariable Then
                '      Not interested in GPVariable so simply grab the value from it via IDataObject
                gpValue = gpUtils.UnpackGPValue(gpValue)
            End If

            ' The text is passed through unchanged as the sort field argument.
            param_I_AddSortField = gpValue.GetAsText
            'I_ShapeField ================================================================    
            gpParamI = CType(Me.paramvalues.Element(3), IGPParameter)
            gpValue = gpParamI.Value
            If TypeOf gpValue Is IGPVariable Then
                '      Not interested in GPVariable so simply grab the value from it via IDataObject
                gpValue = gpUtils.UnpackGPValue(gpValue)
            End If

            param_I_ShapeField = gpValue.GetAsText
            ' When the chosen field is the input's geometry field, its name is replaced by a fixed
            ' string table token. TableBuilder then receives that token instead of the field's
            ' real name.
            fldIndex = inputFC.FindField(param_I_ShapeField)
            If Not fldIndex = -1 Then
                pField = inputFC.Fields.Field(fldIndex)
                If pField.Type = esriFieldType.esriFieldTypeGeometry Then
                    param_I_ShapeField = StringTable.GetString(71206)
                End If
            End If

            'I_ShapeMField================================================================    
            gpParamI = CType(Me.paramvalues.Element(4), IGPParameter)
            gpValue = gpParamI.Value
            If TypeOf gpValue Is IGPVariable Then
                '      Not interested in GPVariable so simply grab the value from it via IDataObject
                gpValue = gpUtils.UnpackGPValue(gpValue)
            End If

            param_I_ShapeMField = gpValue.GetAsText
            ' Same handling for the M source field: a geometry field's name is replaced by the
            ' same token.
            fldMIndex = inputFC.FindField(param_I_ShapeMField)
            If Not fldMIndex = -1 Then
                pField = inputFC.Fields.Field(fldMIndex)
                If pField.Type = esriFieldType.esriFieldTypeGeometry Then
                    param_I_ShapeMField = StringTable.GetString(71206)
                End If
            End If

            'I_AddLineIDField================================================================    

            gpParamI = CType(Me.paramvalues.Element(5), IGPParameter)
            gpValue = gpParamI.Value
            If TypeOf gpValue Is IGPVariable Then
                '      Not interested in GPVariable so simply grab the value from it via IDataObject
                gpValue = gpUtils.UnpackGPValue(gpValue)
            End If
            param_I_AddLineIDField = gpValue.GetAsText
            '
            'I_AddPolygonIDField================================================================  
            gpParamI = CType(Me.paramvalues.Element(6), IGPParameter)
            gpValue = gpParamI.Value
            If TypeOf gpValue Is IGPVariable Then
                '      Not interested in GPVariable so simply grab the value from it via IDataObject
                gpValue = gpUtils.UnpackGPValue(gpValue)
            End If

            param_I_AddPolygonIDField = gpValue.GetAsText
            ' Execution stops, showing the same error as the license check below, unless this sum
            ' of ShapeCodes entries equals 10.
            If Not 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) = 10 Then
                Dim time As Boolean = ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If

            ' A failed key check ends Execute through ErrorReporter only; nothing is added to
            ' message.
            If Not LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) Then
                ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If
            ' sFrom and sTitre are used to build the failure message added below.
            Dim sFrom As String = StringTable.GetString(139729)
            Dim sTitre As String = DisplayName
            MessageHelper.LogAction(StringTable.GetString(139784), sTitre, True)
            ' Argument order must match TableBuilder.PointToPolyline. The geometry token
            ' replacements above travel in the shape field slots.
            pFeC = TableBuilder.PointToPolyline(inputFC, param_I_Output, param_I_AddSortField, param_I_AddLineIDField, StringTable.GetString(8981), param_I_ShapeField, param_I_ShapeMField, param_I_AddPolygonIDField)
            ' A Nothing result counts as failure. An error is added and a failure entry is logged,
            ' followed by the same closing log call used on success.
            If pFeC Is Nothing Then
                message.AddError(2, StringTable.GetString(138649) & sTitre & sFrom)
                MessageHelper.LogAction(StringTable.GetString(138684), sTitre, True)
                MessageHelper.LogAction(StringTable.GetString(138699), "", False)
                Exit Sub
            End If
            ' Success is logged only after a non-Nothing feature class comes back.
            MessageHelper.LogAction(StringTable.GetString(138790), sTitre, True)
            MessageHelper.LogAction(StringTable.GetString(138699), "", False)
        Catch
            ' An exception at any step adds one error carrying Err.Description, and no completion
            ' entry is logged.
            message.AddError(2, StringTable.GetString(146894) & Err.Description)
        End Try

    End Sub

#End Region

End Class
End Namespace
