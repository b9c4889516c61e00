' Defines an ArcGIS geoprocessing tool that builds a polygon feature class from an input point
' feature layer through the IGPFunction interface. ParameterInfo defines seven parameters.
' Validate runs the framework's internal checks and then predicts the output schema. Execute reads
' the parameters back and hands the build to TableBuilder.PointToPolygon. Validate and Execute
' read paramvalues by position in the order ParameterInfo adds them, so reordering parameters
' needs matching index changes in all three. The fields v_Value and v_paramvalues are scratch
' state shared across these calls.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports App

Namespace QuavaTec
Public Class LORBEVANPointsToPolygons
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction

    ''' <summary>
    ''' Scratch slot reused for each unpacked parameter value in Validate and Execute; its content
    ''' only matters within the current call.
    ''' </summary>
    Private v_Value As IGPValue
    ''' <summary>
    ''' Parameter definitions that Validate checks against; filled from ParameterInfo on the first
    ''' Validate and replaced with the run's actual values at the start of Execute.
    ''' </summary>
    Private v_paramvalues As IArray
    ''' <summary>
    ''' Helper used for unpacking and packing values, existence checks, deletion and decoding of
    ''' layers and tables.
    ''' </summary>
    Private v_gpUtilities As IGPUtilities = New GPUtilities

    ' GP function properties.
    Private ReadOnly Property IGPFunction_DisplayName() As String _
     Implements IGPFunction.DisplayName
        Get
            ' Execute also reuses this display name in its log entries and failure message.
            Return ("Points To Polygons")
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As IName _
      Implements IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName(17)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer _
      Implements IGPFunction.HelpContext
        Get
            Return 1031
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String _
      Implements IGPFunction.HelpFile
        Get
            ' The help path is relative to the running application's folder, so the help file must
            ' sit under Resources\Texts beside it.
            Return My.Application.Info.DirectoryPath & ("\Resources\Texts\ET3DAnalyst.chm")
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String _
      Implements IGPFunction.MetadataFile
        Get
            Return ("PointsToPolygons.xml")
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String _
    Implements IGPFunction.Name
        Get
            ' Tool identifier, kept separate from the display name shown to users.
            Return ("PointsToPolygons")
        End Get
    End Property

    ' UID of the VBA or Automation command used to run the custom GP function dialog.
    Private ReadOnly Property IGPFunction_DialogCLSID() As UID _
     Implements IGPFunction.DialogCLSID
        Get
            Return Nothing ' Null is valid and says to use the default built-in dialog.
        End Get
    End Property

    ' Retrieve a custom renderer object, if available.
    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object _
     Implements IGPFunction.GetRenderer
        ' Returning Nothing leaves rendering of outputs to the framework.
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean _
      Implements IGPFunction.IsLicensed
        ' The tool's licensed state is decided entirely by LicenseChecker.
        Return LicenseChecker.IsLicensed()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As IArray _
        Implements IGPFunction.ParameterInfo
        Get
            ' This UID is set to the GPString type and later assigned as ControlCLSID on all five
            ' field parameters.
            Dim paramVarID As UID = New UIDClass
            Try

                paramVarID.Value = "esriGeoprocessing.GPString"
                Dim paramsarray As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim inputparam As IGPParameterEdit = New GPParameter

                ' The point-only domain makes validation reject input layers of any other geometry
                ' type.
                Dim inPointFeatureClassDomain As IGPFeatureClassDomain = New GPFeatureClassDomain
                inPointFeatureClassDomain.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint)
                inputparam.DataType = New GPFeatureLayerType
                inputparam.Domain = inPointFeatureClassDomain
                inputparam.Value = New GPFeatureLayer
                inputparam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputparam.DisplayName = ("Input Features")
                inputparam.Name = ("Input_Features")
                inputparam.Enabled = True
                inputparam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paramsarray.Add(inputparam)

                inputparam = New GPParameter
                inputparam.DataType = New DEFeatureClassType
                ' This empty DEFeatureClass is what Validate later clones and fills with the
                ' predicted schema.
                inputparam.Value = New DEFeatureClass
                inputparam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                inputparam.DisplayName = ("Output Features")
                inputparam.Enabled = True
                inputparam.Name = ("Output Feature Class")
                inputparam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paramsarray.Add(inputparam)

                inputparam = New GPParameter
                inputparam.DataType = New FieldType

                ' z_Field accepts numeric and string fields but not geometry, unlike M_Field and
                ' Group_Field below.
                Dim fieldbyName As IGPFieldDomain = New GPFieldDomain
                fieldbyName.AddType(esriFieldType.esriFieldTypeSmallInteger)
                fieldbyName.AddType(esriFieldType.esriFieldTypeInteger)
                fieldbyName.AddType(esriFieldType.esriFieldTypeSingle)
                fieldbyName.AddType(esriFieldType.esriFieldTypeDouble)
                fieldbyName.AddType(esriFieldType.esriFieldTypeString)
                inputparam.Domain = fieldbyName
                inputparam.Value = New FieldClass
                inputparam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputparam.DisplayName = ("Z Field")
                inputparam.Enabled = True
                ' Depending on Input_Features makes the field choices come from the chosen input
                ' layer.
                inputparam.AddDependency("Input_Features")
                inputparam.Name = ("z_Field")
                ' z_Field is the only required field parameter; the other four are optional.
                inputparam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                inputparam.ControlCLSID = paramVarID
                paramsarray.Add(inputparam)

                inputparam = New GPParameter
                inputparam.DataType = New FieldType
                Dim fieldDist_SourceName As IGPFieldDomain = New GPFieldDomain
                fieldDist_SourceName.AddType(esriFieldType.esriFieldTypeSmallInteger)
                fieldDist_SourceName.AddType(esriFieldType.esriFieldTypeInteger)
                fieldDist_SourceName.AddType(esriFieldType.esriFieldTypeSingle)
                fieldDist_SourceName.AddType(esriFieldType.esriFieldTypeDouble)
                ' Geometry is allowed here, so the shape field can be picked; Execute then swaps
                ' that name for a fixed string.
                fieldDist_SourceName.AddType(esriFieldType.esriFieldTypeGeometry)
                inputparam.Domain = fieldDist_SourceName
                inputparam.Value = New FieldClass
                inputparam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputparam.DisplayName = ("Measured Field")
                inputparam.Enabled = True
                inputparam.AddDependency("Input_Features")
                inputparam.Name = ("M_Field")
                inputparam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                inputparam.ControlCLSID = paramVarID
                paramsarray.Add(inputparam)

                inputparam = New GPParameter
                inputparam.DataType = New FieldType
                Dim fieldDist_Source As IGPFieldDomain = New GPFieldDomain
                fieldDist_Source.AddType(esriFieldType.esriFieldTypeSmallInteger)
                fieldDist_Source.AddType(esriFieldType.esriFieldTypeInteger)
                fieldDist_Source.AddType(esriFieldType.esriFieldTypeSingle)
                fieldDist_Source.AddType(esriFieldType.esriFieldTypeDouble)
                fieldDist_Source.AddType(esriFieldType.esriFieldTypeGeometry)
                inputparam.Domain = fieldDist_Source
                inputparam.Value = New FieldClass
                inputparam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputparam.DisplayName = "Group Field"
                inputparam.Enabled = True
                inputparam.AddDependency("Input_Features")
                inputparam.Name = ("Group_Field")
                inputparam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                inputparam.ControlCLSID = paramVarID
                paramsarray.Add(inputparam)

                inputparam = New GPParameter
                inputparam.DataType = New FieldType
                ' Point_Count_Field accepts numeric types only.
                Dim fieldObjectDist As IGPFieldDomain = New GPFieldDomain
                fieldObjectDist.AddType(esriFieldType.esriFieldTypeSmallInteger)
                fieldObjectDist.AddType(esriFieldType.esriFieldTypeInteger)
                fieldObjectDist.AddType(esriFieldType.esriFieldTypeSingle)
                fieldObjectDist.AddType(esriFieldType.esriFieldTypeDouble)
                inputparam.Domain = fieldObjectDist
                inputparam.Value = New FieldClass
                inputparam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputparam.DisplayName = ("Point Count Field")
                inputparam.Enabled = True
                inputparam.AddDependency("Input_Features")
                inputparam.Name = ("Point_Count_Field")
                inputparam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                inputparam.ControlCLSID = paramVarID
                paramsarray.Add(inputparam)

                inputparam = New GPParameter
                inputparam.DataType = New FieldType
                Dim ValueField As IGPFieldDomain = New GPFieldDomain
                ValueField.AddType(esriFieldType.esriFieldTypeSmallInteger)
                ValueField.AddType(esriFieldType.esriFieldTypeInteger)
                ValueField.AddType(esriFieldType.esriFieldTypeSingle)
                ValueField.AddType(esriFieldType.esriFieldTypeDouble)
                ValueField.AddType(esriFieldType.esriFieldTypeString)
                inputparam.Domain = ValueField
                inputparam.Value = New FieldClass
                inputparam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputparam.DisplayName = ("Value Field")
                inputparam.Enabled = True
                inputparam.AddDependency("Input_Features")
                inputparam.Name = ("Value_Field")
                inputparam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                inputparam.ControlCLSID = paramVarID
                paramsarray.Add(inputparam)

                IGPFunction_ParameterInfo = paramsarray ' Return the parameter array.
            Catch
                ' Any exception while building the definitions makes the property yield Nothing
                ' instead of a partial array.
                Return Nothing ' Return Nothing on error.
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Called by the framework as parameter values change. Returns messages indexed by parameter
    ''' position. When the output path is usable, it also writes a predicted schema into the output
    ''' parameter.
    ''' </summary>
    Private Function IGPFunction_Validate( _
        ByVal paramvalues As IArray, _
        ByVal updateValues As Boolean, _
        ByVal envMgr As IGPEnvironmentManager) As IGPMessages _
        Implements IGPFunction.Validate

        Dim pTable As IDETable = Nothing
        Dim pClone As IClone
        Dim pNewFieldsEdit As IFieldsEdit
        Dim pNewFeatureClass As IDEFeatureClass
        Dim pFieldsEdit As IFieldsEdit
        Dim pOutputFeatureClass As IGPValue
        Dim pField As IFieldEdit
        Dim shpFieldIndex As Integer
        Dim zFieldIndex As Integer
        Dim fldIndex As Long

        Dim strOutFeatureClassType As String = String.Empty
        Dim pMessages As IGPMessages = New GPMessages
        Try
            ' Clears errors held by ErrorReporter before this pass.
            ErrorReporter.ClearErrors()

            ' First get the messages from the original validate.
            If v_paramvalues Is Nothing Then v_paramvalues = IGPFunction_ParameterInfo

            ' InternalValidate applies the required and data type rules; the loop below overrides
            ' its per-position messages with ReplaceError.
            pMessages = v_gpUtilities.InternalValidate(v_paramvalues, paramvalues, updateValues, True, envMgr)
            ' By ParameterInfo order, element 3 is M_Field and element 4 is Group_Field; their
            ' names only decide HasZ and HasM further down.
            Dim pgpGroupValue As IGPParameter = paramvalues.Element(3)

            Dim pGroupValue As IGPValue = v_gpUtilities.UnpackGPValue(pgpGroupValue)
            Dim outGroupName As String = pGroupValue.GetAsText

            Dim pgpValue As IGPParameter = paramvalues.Element(4)

            Dim pNameValue As IGPValue = v_gpUtilities.UnpackGPValue(pgpValue)
            Dim outValueName As String = pNameValue.GetAsText

            ' Every parameter is visited, but only positions 0 and 1 get extra work; the field
            ' parameters rely on InternalValidate alone.
            For ikj As Integer = 0 To v_paramvalues.Count - 1

                Dim pParam As IGPParameter = v_paramvalues.Element(ikj)
                Dim pGpParam2 As IGPParameter = paramvalues.Element(ikj)
                v_Value = v_gpUtilities.UnpackGPValue(pGpParam2)
                ' Get the validate messages. This will give us errors related to required and data type.
                Dim pMSG As IGPMessage = pMessages.GetMessage(ikj)

                ' Empty values are skipped, so no schema is derived until an output path has been
                ' entered.
                If v_Value.IsEmpty() = False Then
                    If (ikj) = 0 Then   'Input Feature Class
                        If (v_gpUtilities.Exists(v_Value)) Then
                            Dim outFeaturename As String = v_Value.GetAsText

                            ' Paths containing backslashes are passed through TextNormalizer
                            ' before use.
                            If (outFeaturename.Contains("\")) Then  'replace path delimeter
                                outFeaturename = TextNormalizer.FromLayerObjectToStringPath(outFeaturename)
                            End If

                        End If
                    ElseIf (ikj = 1) Then   'Out Feature Class
                        Dim outFeaturename As String = v_Value.GetAsText

                        If (outFeaturename.Contains("\")) Then  'replace path delimeter
                            outFeaturename = TextNormalizer.FromLayerObjectToStringPath(outFeaturename)
                        End If
                        ' Returns a workspace kind that is compared with StringTable entries
                        ' below; an empty result means no schema is predicted and the internal
                        ' message stands.
                        strOutFeatureClassType = FieldHelper.ValidateOutputFilePaths(outFeaturename)

                        If Not strOutFeatureClassType = String.Empty Then
                            Dim pPGPValue As IGPValue = Nothing
                            Dim pPGPParameter As IGPParameter = paramvalues.Element(0)
                            pPGPValue = v_gpUtilities.UnpackGPValue(pPGPParameter)
                            ' The schema is based on the input's table description; if it cannot
                            ' be decoded, the loop ends and no later parameter gets extra checks.
                            pTable = v_gpUtilities.DecodeDETable(pPGPValue)

                            If (pTable Is Nothing) Then Exit For

                            pNewFeatureClass = CType(pTable, IDEFeatureClass)
                            pFieldsEdit = CType(pTable.Fields, IFieldsEdit)
                            pClone = CType(pFieldsEdit, IClone)
                            ' Cloning the fields keeps the edits for the output away from the
                            ' input's description.
                            pNewFieldsEdit = CType(pClone.Clone(), IFieldsEdit)

                            zFieldIndex = pNewFieldsEdit.FindField(outValueName)
                            shpFieldIndex = pNewFieldsEdit.FindField(outGroupName)

                            Dim vGeoB As IClone
                            Dim newFields As IFields = Nothing
                            ' The first workspace kind takes GetFeatureClassFields. The second and
                            ' third share PrepareFields after a file geodatabase check. Any other
                            ' kind turns the output parameter's message into an error and stops
                            ' the loop.
                            If strOutFeatureClassType = StringTable.GetString(53541) Then
                                newFields = FieldHelper.GetFeatureClassFields(pNewFieldsEdit, Nothing)
                            ElseIf strOutFeatureClassType = StringTable.GetString(53651) Or strOutFeatureClassType = StringTable.GetString(53743) Then
                                Dim bIsValid As Boolean = True
                                ' bIsValid is filled ByRef; only a target recognised as a file
                                ' geodatabase feature class and flagged invalid is rejected.
                                If FieldHelper.IsFileGeodatabaseFeatureClass(outFeaturename, bIsValid) Then
                                    If Not bIsValid Then
                                        pMessages.ReplaceError(ikj, 2, pParam.DisplayName & StringTable.GetString(139518))
                                        Exit For
                                    End If
                                End If
                                ' Both geodatabase kinds get the same fields.
                                newFields = FieldHelper.PrepareFields(pNewFieldsEdit)
                            Else
                                pMessages.ReplaceError(ikj, 2, pParam.DisplayName & StringTable.GetString(139670))
                                Exit For
                            End If

                            ' If the helper returns Nothing, the cloned input fields are kept
                            ' unchanged.
                            If newFields IsNot Nothing Then pNewFieldsEdit = CType(newFields, IFieldsEdit)

                            ' Adds an integer PointCount field when it is missing; an input that
                            ' already has one keeps its own definition and type.
                            fldIndex = pNewFieldsEdit.FindField("PointCount")
                            If fldIndex = -1 Then
                                pField = New FieldClass
                                pField.Name = "PointCount"
                                pField.Type = esriFieldType.esriFieldTypeInteger
                                pNewFieldsEdit.AddField(pField)
                            End If

                            ' Cloning the output value means the schema is packed as a new object
                            ' rather than by editing v_Value in place.
                            vGeoB = CType(v_Value, IClone)
                            pOutputFeatureClass = CType(vGeoB.Clone, IGPValue)
                            pNewFeatureClass = CType(pOutputFeatureClass, IDEFeatureClass)

                            ' The output shape is always polygon, whatever the input's shape.
                            pNewFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon
                            ' HasZ is true only when the element 3 name matches an input field; a
                            ' name that is not found gives -1 and leaves HasZ false.
                            If Not shpFieldIndex = -1 Then
                                pNewFeatureClass.HasZ = True
                            Else
                                pNewFeatureClass.HasZ = False
                            End If
                            ' HasM follows the element 4 name in the same way.
                            If Not zFieldIndex = -1 Then
                                pNewFeatureClass.HasM = True
                            Else
                                pNewFeatureClass.HasM = False
                            End If

                            pTable = pNewFeatureClass
                            pTable.Fields = pNewFieldsEdit
                            pOutputFeatureClass = CType(pTable, IGPValue)
                            ' Packing stores the predicted schema in the user's output parameter
                            ' before Execute runs, so the framework can offer it to downstream
                            ' tools.
                            v_gpUtilities.PackGPValue(pOutputFeatureClass, pGpParam2)
                        End If
                    End If
                End If
            Next

            IGPFunction_Validate = pMessages
        Catch
            ' Any exception returns the messages gathered so far plus an error built around
            ' Err.Description, so Validate never throws to the framework.
            pMessages.AddError(2, StringTable.GetString(138329) & Err.Description & StringTable.GetString(138336))

            IGPFunction_Validate = pMessages
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Runs the tool. Reads each parameter by position, handles an existing output, passes two
    ''' gates and then builds the polygons. The outcome is reported through message and
    ''' MessageHelper logs.
    ''' </summary>
    Private Sub IGPFunction_Execute( _
        ByVal paramvalues As IArray, _
        ByVal TrackCancel As ITrackCancel, _
        ByVal envMgr As IGPEnvironmentManager, _
        ByVal message As IGPMessages) _
        Implements IGPFunction.Execute

        Dim InputPointFC As IFeatureClass = Nothing
        Dim pParam As IGPParameter
        Dim inGroupName As String = String.Empty

        Try
            v_paramvalues = paramvalues

            pParam = paramvalues.Element(0)
            v_Value = pParam.Value
            ' Values that arrive as variables are unwrapped first; the same pattern repeats for
            ' every parameter below.
            If TypeOf v_Value Is IGPVariable Then v_Value = v_gpUtilities.UnpackGPValue(v_Value)

            ' DecodeFeatureLayer fills InputPointFC ByRef; the FindField calls below depend on it
            ' being set.
            v_gpUtilities.DecodeFeatureLayer(v_Value, InputPointFC, Nothing)

            ' Output feature class
            pParam = paramvalues.Element(1)
            v_Value = pParam.Value
            If TypeOf v_Value Is IGPVariable Then v_Value = v_gpUtilities.UnpackGPValue(v_Value)
            Dim strOutFeatureClass As String = v_Value.GetAsText
            'Overwrite the Output if Exists
            Dim pEnvmgr As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' If the output exists and overwrite is on, a warning is added and the old output is
            ' deleted. Otherwise an error is added and the run stops before anything is written.
            If v_gpUtilities.Exists(v_Value) Then
                If pEnvmgr.OverwriteOutput = True Then
                    message.AddWarning(strOutFeatureClass & StringTable.GetString(138355))
                    v_gpUtilities.Delete(v_Value)
                Else
                    message.AddError(2, strOutFeatureClass & StringTable.GetString(138418))
                    Return
                End If
            End If

            pParam = paramvalues.Element(2)
            v_Value = pParam.Value
            If TypeOf v_Value Is IGPVariable Then v_Value = v_gpUtilities.UnpackGPValue(v_Value)
            ' The z_Field name becomes the third argument of PointToPolygon.
            inGroupName = v_Value.GetAsText

            pParam = paramvalues.Element(3)
            v_Value = pParam.Value
            If TypeOf v_Value Is IGPVariable Then v_Value = v_gpUtilities.UnpackGPValue(v_Value)
            Dim inObjectGroup As String = v_Value.GetAsText
            ' If M_Field names a geometry field, PointToPolygon receives a fixed StringTable
            ' string in place of that field's name.
            Dim shpFieldIndex As Integer = InputPointFC.FindField(inObjectGroup)
            If Not shpFieldIndex = -1 Then
                Dim shpField As IField = InputPointFC.Fields.Field(shpFieldIndex)
                If shpField.Type = esriFieldType.esriFieldTypeGeometry Then inObjectGroup = StringTable.GetString(71206)
            End If

            pParam = paramvalues.Element(4)
            v_Value = pParam.Value
            If TypeOf v_Value Is IGPVariable Then v_Value = v_gpUtilities.UnpackGPValue(v_Value)
            Dim inObjectName As String = v_Value.GetAsText
            ' Group_Field gets the same swap for a geometry field.
            Dim FieldIndex As Integer = InputPointFC.FindField(inObjectName)
            If Not FieldIndex = -1 Then
                Dim outField As IField = InputPointFC.Fields.Field(FieldIndex)
                If outField.Type = esriFieldType.esriFieldTypeGeometry Then inObjectName = StringTable.GetString(71206)
            End If

            pParam = paramvalues.Element(5)
            v_Value = pParam.Value
            If TypeOf v_Value Is IGPVariable Then v_Value = v_gpUtilities.UnpackGPValue(v_Value)
            ' Point_Count_Field and Value_Field names are passed through as given.
            Dim inGeoName As String = v_Value.GetAsText

            pParam = paramvalues.Element(6)
            v_Value = pParam.Value
            If TypeOf v_Value Is IGPVariable Then v_Value = v_gpUtilities.UnpackGPValue(v_Value)
            Dim inGeoZ As String = v_Value.GetAsText

            ' Stops unless 2 × ShapeCodes(5) + ShapeCodes(2) + ShapeCodes(9) equals 10. For
            ' example, values 3, 2 and 2 give 6 + 2 + 2 = 10 and pass. A failure is shown through
            ' ErrorReporter and adds nothing to message.
            If Not (2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9)) = 10 Then
                ErrorReporter.ShowError(StringTable.GetString(148))
                Return
            End If

            ' Second gate: the license key must validate, or the same error is shown and the run
            ' ends.
            If Not LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) Then
                ErrorReporter.ShowError(StringTable.GetString(148))
                Return
            End If

            Dim errormessage As String = StringTable.GetString(139729)

            Dim displayname As String = IGPFunction_DisplayName
            Dim helptopic As String = StringTable.GetString(139784)
            Dim [short] As Boolean = True

            ' Start of the run is logged; helptopic and [short] are reused for every later log
            ' entry.
            MessageHelper.LogAction(helptopic, displayname, [short])
            ' Arguments, in order: input class, output path, z_Field, Point_Count_Field, a fixed
            ' StringTable string, M_Field, Group_Field, Value_Field. The M_Field and Group_Field
            ' names may have been swapped above. A Nothing result signals failure.
            Dim pOutfc As IFeatureClass = TableBuilder.PointToPolygon(InputPointFC, strOutFeatureClass, inGroupName, inGeoName, StringTable.GetString(8814), inObjectGroup, inObjectName, inGeoZ)
            If pOutfc Is Nothing Then
                ' On failure, an error goes into the messages and two log entries close the run
                ' before returning.
                message.AddError(2, StringTable.GetString(138649) & displayname & errormessage)

                helptopic = StringTable.GetString(138684)
                [short] = True
                MessageHelper.LogAction(helptopic, displayname, [short])

                helptopic = StringTable.GetString(138699)
                [short] = False
                MessageHelper.LogAction(helptopic, "", [short])

                Return
            End If

            ' On success, two log entries are written. The closing one, with an empty display name
            ' and [short] False, matches the failure path.
            helptopic = StringTable.GetString(138790)
            [short] = True
            MessageHelper.LogAction(helptopic, displayname, [short])

            helptopic = StringTable.GetString(138699)
            [short] = False
            MessageHelper.LogAction(helptopic, "", [short])
        Catch
            ' Any exception becomes an error message carrying Err.Description instead of
            ' propagating to the framework.
            message.AddError(2, StringTable.GetString(146390) & Err.Description)
        End Try

    End Sub

End Class
End Namespace
