' Exposes a Thiessen polygon builder as a geoprocessing tool. The framework reads the descriptive
' properties and ParameterInfo to build five parameters, calls Validate while they are edited, and
' then calls Execute to run. Both methods read values by position: input layer, output class,
' use-area flag, area value and duplicates flag. Reordering ParameterInfo would therefore break
' both of them. Validate also derives the output feature class schema. Execute decodes each value,
' handles an existing output, calls AppPaths.CreateThiessen and logs progress. The two fields
' m_ParamArray and m_GPValue are shared scratch state that both methods reassign.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports App

Namespace QuavaTec
    Public Class LORBEVANBuildThiessen
        Implements IGPFunction
        ''' <summary>
        ''' Reused as a scratch slot: each pass of the Validate loop and each step of Execute
        ''' overwrites it with the value currently being examined.
        ''' </summary>
        Private m_GPValue As IGPValue
        ''' <summary>
        ''' Holds the parameter definitions after the first Validate call, but Execute replaces it
        ''' with the run-time values, so its contents depend on which method ran last.
        ''' </summary>
        Private m_ParamArray As IArray
        Private m_GPUtilities As GPUtilities = New GPUtilitiesClass

        Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
            Get
                Return "ET_GeoWizards Thiessen Polygons"
            End Get
        End Property

        Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
            Get
                Return NameFactory.CreateFunctionName(19)
            End Get
        End Property

        Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
            Get
                Return 1132
            End Get
        End Property

        Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
            Get
                ' Built from the application's directory at call time, so the help file is
                ' expected in a Help subfolder beside the executable.
                Return My.Application.Info.DirectoryPath & "\Help\VelriVan.chm"
            End Get
        End Property

        Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
            Get
                Return "BuildThiessen.xml"
            End Get
        End Property

        Private ReadOnly Property Name() As String Implements IGPFunction.Name
            Get
                Return "ET_BuildThiessenPolygons"
            End Get
        End Property

        Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
            Get
                ' Returning Nothing leaves the tool on the framework's default dialog.
                Return Nothing
            End Get
        End Property

        Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
            Return Nothing
        End Function

        Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
            ' Defers to LicenseChecker; Execute separately checks the license key again before
            ' running.
            Return LicenseChecker.IsLicensed()
        End Function

        Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
            Get
                ' Any exception while building the definitions makes the property return Nothing
                ' instead of throwing.
                Try
                    ' The order of additions to this array defines indices 0 to 4, which Validate
                    ' and Execute read by position, so any new parameter belongs at the end.
                    Dim pArray As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass
                    Dim param As IGPParameterEdit = New GPParameterClass

                    'input point layer
                    param.DataType = New GPFeatureLayerType
                    param.Value = New GPFeatureLayer
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = "Input point layer or Input layer definition query"
                    param.Name = "ET_GPTIN"
                    param.Enabled = True
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    pArray.Add(param)

                    'output polygon feature class
                    param = New GPParameterClass
                    param.DataType = New DEFeatureClassType
                    param.Value = New DEFeatureClass
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    param.DisplayName = "Output polygon feature class"
                    param.Enabled = True
                    param.Name = "LORBEVANPolygon_Output"
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    pArray.Add(param)

                    'Boolean to spec maximum area for Thiessen polygons
                    param = New GPParameterClass
                    param.DataType = New GPBooleanType
                    param.Value = New GPBoolean
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = "Use maximum area"
                    param.Enabled = True
                    param.Name = "LORBEVANBoolean_Area"
                    ' When unchecked, Execute passes an area of 0.0 and never parses the Maximum
                    ' area value.
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    pArray.Add(param)

                    'Input double value to define maximum area for Thiessen polygons
                    param = New GPParameterClass
                    param.DataType = New GPDoubleType
                    param.Value = New GPDouble
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = "Maximum area"
                    param.Enabled = True
                    param.Name = "LORBEVANDouble_Area"
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    ' Validate checks this only when it is non-empty (it must not be negative) or
                    ' when it is empty while Use maximum area is on.
                    pArray.Add(param)

                    'Boolean to allow duplicate points
                    param = New GPParameterClass
                    param.DataType = New GPBooleanType
                    param.Value = New GPBoolean
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = "Allow Duplicate Points"
                    param.Enabled = True
                    param.Name = "LORBEVANBoolean_Duplicates"
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                    ' Besides reaching CreateThiessen, this flag decides the output schema in
                    ' Validate: when true the input's fields are copied; otherwise only a CG_ID
                    ' integer field is defined.
                    pArray.Add(param)

                    Return pArray
                Catch
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Starts from the messages InternalValidate produces, then walks each parameter index to
        ''' add range checks and to rebuild the output schema, returning one message object for the
        ''' whole set.
        ''' </summary>
        Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
            Dim aUseArea As Boolean
            Dim pGPValue As IGPValue
            Dim pGPBoolean As IGPBoolean
            'Create the GPMessages object
            Dim pGPMessages As IGPMessages = New GPMessagesClass
            Try

                ErrorReporter.ClearErrors()

                'If the parameter count has not been defined then initialize it
                If m_ParamArray Is Nothing Then
                    ' Lazily caches the definitions; the loop below walks this array, so its count
                    ' decides how many entries are read from paramvalues.
                    m_ParamArray = Me.ParameterInfo
                End If

                'Call InternalValidate to check the inputs and create default outputs
                pGPMessages = m_GPUtilities.InternalValidate(m_ParamArray, paramvalues, updateValues, True, envMgr)

                Dim i As Integer
                Dim vPointInputLayer As String
                Dim vOutputPolygons As String
                Dim vOutputKind As String
                Dim pValue As IGPValue

                Dim pDEClass As IDEFeatureClass
                Dim pClone As IClone
                Dim pDETable As IDETable
                Dim pOldFields As IFieldsEdit
                Dim pNewFields As IFieldsEdit
                Dim pNewField As IFieldEdit
                Dim pDEFeatureClass As IDEFeatureClass
                Dim pGPValue1 As IGPValue

                ' Index order matters here: i = 2 sets aUseArea before i = 3 reads it, so the
                ' required-area check depends on the flag being processed first.
                For i = 0 To m_ParamArray.Count - 1 Step 1
                    'Get the parameter specified by number
                    Dim pParam As IGPParameter = m_ParamArray.Element(i)
                    'Access the values
                    Dim pAConvertedValue As IGPParameter = paramvalues.Element(i)
                    m_GPValue = m_GPUtilities.UnpackGPValue(pAConvertedValue)
                    ' The messages returned by InternalValidate are indexed per parameter, which
                    ' is why GetMessage and ReplaceError use the loop index.
                    Dim pMessage As IGPMessage = pGPMessages.GetMessage(i)

                    If Not (m_GPValue.IsEmpty) Then
                        If i = 0 Then
                            If m_GPUtilities.Exists(m_GPValue) Then
                                vPointInputLayer = m_GPValue.GetAsText
                                ' A '|' in the text is treated as a layer reference and converted
                                ' to a path by TextNormalizer.
                                If vPointInputLayer.Contains("|") = True Then
                                    vPointInputLayer = TextNormalizer.FromLayerObjectToStringPath(vPointInputLayer)
                                End If
                            End If
                        ElseIf i = 1 Then
                            vOutputPolygons = m_GPValue.GetAsText
                            If vOutputPolygons.Contains("|") = True Then
                                vOutputPolygons = TextNormalizer.FromLayerObjectToStringPath(vOutputPolygons)
                            End If

                            vOutputKind = FieldHelper.ValidateOutputFilePaths(vOutputPolygons)

                            ' The output schema is built only when ValidateOutputFilePaths returns a
                            ' non-empty string; otherwise the output value is left as the user
                            ' entered it.
                            If vOutputKind <> String.Empty Then
                                ' Reads the duplicates flag at index 4 straight from paramvalues
                                ' because the loop has not reached that index yet.
                                pGPValue1 = m_GPUtilities.UnpackGPValue(paramvalues.Element(4))
                                pGPBoolean = pGPValue1
                                If pGPBoolean.Value = True Then
                                    'Unpack the input layer and copy its fields
                                    pValue = m_GPUtilities.UnpackGPValue(paramvalues.Element(0))
                                    ' The input layer's table is decoded so its field collection
                                    ' can be cloned; assigning the clone to the output leaves the
                                    ' input's own fields untouched.
                                    pDETable = m_GPUtilities.DecodeDETable(pValue)

                                    pDEClass = pDETable
                                    pOldFields = CType(pDETable.Fields, IFieldsEdit)
                                    pClone = CType(pOldFields, IClone)
                                    pNewFields = CType(pClone.Clone, IFieldsEdit)

                                Else
                                    'If not used then create a new fields collection
                                    pNewFields = New Fields
                                    Dim pOutFld As Long
                                    pOutFld = pNewFields.FindField("CG_ID")
                                    If pOutFld = -1 Then
                                        pNewField = New Field
                                        pNewField.Name = "CG_ID"
                                        pNewField.Type = esriFieldType.esriFieldTypeInteger
                                        pNewFields.AddField(pNewField)
                                    End If
                                End If

                                'Set up New DataElement's geodataset
                                pClone = CType(m_GPValue, IClone)
                                pGPValue = CType(pClone.Clone, IGPValue)
                                pDEFeatureClass = CType(pGPValue, IDEFeatureClass)
                                ' Polygon geometry is forced regardless of what the output element
                                ' held.
                                pDEFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon
                                pDETable = pDEFeatureClass
                                pDETable.Fields = pNewFields

                                'Pack the value for the output parameter
                                pGPValue = pDETable
                                ' Packs the modified copy into the output entry of paramvalues,
                                ' replacing the value as entered.
                                m_GPUtilities.PackGPValue(pGPValue, pAConvertedValue)
                            End If

                        ElseIf i = 2 Then

                            pGPBoolean = m_GPValue
                            ' Kept for the empty-value branch of index 3 later in the same loop.
                            aUseArea = pGPBoolean.Value

                        ElseIf i = 3 Then

                            ' For example, -5 fails and 0 passes. Non-numeric text makes CDbl
                            ' throw, which reaches the Catch block and is reported as the general
                            ' validation error.
                            If CDbl(m_GPValue.GetAsText) < 0 Then
                                pGPMessages.ReplaceError(i, 2, pParam.DisplayName & " cannot be less than zero")
                            End If

                        ElseIf i = 4 Then

                        End If

                    Else

                        ' An empty area is an error only when the flag read at i = 2 is true; with
                        ' the flag off, an empty value passes.
                        If i = 3 Then
                            If aUseArea Then
                                pGPMessages.ReplaceError(i, 2, "A value must be set for LORBEVANDouble_Area")
                            End If
                        End If
                    End If
                Next

                Return pGPMessages
            Catch
                ' Appends the exception text plus a string-table message; messages gathered before
                ' the exception remain in the returned object.
                pGPMessages.AddError(2, "An error occurred during validation. The error is: " & Err.Description & StringTable.GetString(138336))
                Return pGPMessages
            End Try
        End Function

        ''' <summary>
        ''' Reads parameters by index in the order ParameterInfo defines, unpacking each one before
        ''' use. Any failed check adds an error and returns early. Output is produced only through
        ''' AppPaths.CreateThiessen.
        ''' </summary>
        Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
            Try

                'Assign parameters to global array
                m_ParamArray = paramvalues

                Dim pGPParam As IGPParameter = m_ParamArray.Element(0)
                m_GPValue = pGPParam.Value

                Dim pIFeatClss As IFeatureClass = Nothing

                ' Variable values arrive wrapped, so each parameter is unpacked before decoding;
                ' the same pattern repeats for every index below.
                If TypeOf m_GPValue Is IGPVariable Then
                    m_GPValue = m_GPUtilities.UnpackGPValue(m_GPValue)
                End If
                Dim pQueryFilter As IQueryFilter = Nothing
                ' Fills pIFeatClss and pQueryFilter, so a query-defined input layer carries its
                ' filter into CreateThiessen.
                m_GPUtilities.DecodeFeatureLayer(m_GPValue, pIFeatClss, pQueryFilter)

                'Gather input parameter values

                pGPParam = m_ParamArray.Element(1)
                m_GPValue = pGPParam.Value

                If TypeOf m_GPValue Is IGPVariable Then
                    m_GPValue = m_GPUtilities.UnpackGPValue(m_GPValue)
                End If

                ' The output text serves both as the path handed to CreateThiessen and as the name
                ' used in messages.
                Dim vGPString As String = m_GPValue.GetAsText

                Dim pEnv As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

                ' An existing output is deleted only when the overwrite environment setting is on;
                ' otherwise the run stops before any work is done.
                If m_GPUtilities.Exists(m_GPValue) = True Then
                    If pEnv.OverwriteOutput = True Then
                        message.AddWarning(vGPString & " already exists. Overwriting ")
                        m_GPUtilities.Delete(m_GPValue)
                    Else
                        message.AddError(2, vGPString & "Layer with the same name already exists.")
                        Return
                    End If
                End If


                pGPParam = m_ParamArray.Element(2)
                m_GPValue = pGPParam.Value
                If TypeOf m_GPValue Is IGPVariable Then
                    m_GPValue = m_GPUtilities.UnpackGPValue(m_GPValue)
                End If
                Dim pGPBoolean As IGPBoolean = m_GPValue
                ' Used only to decide whether parameter 3 is parsed; it is not passed on.
                Dim vGPBoolean As Boolean = pGPBoolean.Value

                pGPParam = m_ParamArray.Element(3)
                m_GPValue = pGPParam.Value
                If TypeOf m_GPValue Is IGPVariable Then
                    m_GPValue = m_GPUtilities.UnpackGPValue(m_GPValue)
                End If

                Dim vArea As Double

                ' When no area cap is used, vArea is 0.0; when the cap is on but the text is not
                ' numeric, an error is added and the run stops.
                If vGPBoolean = True Then
                    ' For example, text "250" gives vArea = 250, while text "abc" adds an error
                    ' and returns.
                    If Not IsNumeric(m_GPValue.GetAsText) Then
                        message.AddError(2, "Area value is not a number")
                        Return
                    Else
                        vArea = CDbl(m_GPValue.GetAsText)
                    End If
                Else
                    vArea = 0.0
                End If

                'Boolean to determine whether or not two points can have the same area
                Dim pBoolean As Boolean

                pGPParam = m_ParamArray.Element(4)
                m_GPValue = pGPParam.Value

                If TypeOf m_GPValue Is IGPVariable Then
                    m_GPValue = m_GPUtilities.UnpackGPValue(m_GPValue)
                End If
                pGPBoolean = m_GPValue
                ' Passed to CreateThiessen as its duplicates argument; it is the same flag
                ' Validate used to choose the output fields.
                pBoolean = pGPBoolean.Value

                ' Unless twice ShapeCodes(5) plus ShapeCodes(2) and ShapeCodes(9) equals 10,
                ' ErrorReporter shows an error and the run ends without adding anything to the
                ' geoprocessing messages.
                If Not 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) = 10 Then
                    Dim vError3 As Boolean = ErrorReporter.ShowError("")
                    Return
                End If

                ' A second license gate, on the key from GetLicenseKey, ends the run before any
                ' output is made when the key is rejected.
                If LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) = False Then
                    Dim vError4 As Boolean = ErrorReporter.ShowError("")
                    Return
                End If

                Dim vPoint As String = String.Empty
                Dim vShape As String = "Thiessen Polygons"
                ' Logs the start of the run under the shape label, which is reused by the later
                ' failure and success log entries.
                MessageHelper.LogAction(StringTable.GetString(85648), vShape, True)

                'Run Routine
                Dim pFClass As IFeatureClass = AppPaths.CreateThiessen(pIFeatClss, pQueryFilter, vGPString, vArea, pBoolean, vPoint)

                ' A Nothing result is the only failure signal checked. It produces the error, a
                ' failure log entry and a closing log entry, mirroring the success path's two log
                ' calls.
                If pFClass Is Nothing Then
                    message.AddError(2, "Error generating layer: " & vShape & vPoint)
                    Dim vMsgBool1 As Boolean = MessageHelper.LogAction(StringTable.GetString(138684), vShape, True)
                    Dim vMsgBool2 As Boolean = MessageHelper.LogAction(StringTable.GetString(138699), "", False)
                    Return
                End If

                MessageHelper.LogAction(StringTable.GetString(138790), vShape, True)
                Dim vMsgBool As Boolean = MessageHelper.LogAction(StringTable.GetString(138699), "", False)

            Catch ex As Exception
                ' Any exception, including a failed cast of a parameter value, ends the run with
                ' its description added as a geoprocessing error.
                message.AddError(2, "Error in execute routine. The error is: " & Err.Description)
            End Try
        End Sub
    End Class

End Namespace
