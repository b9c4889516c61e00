' Defines a geoprocessing tool that takes a feature layer and a measurement keyword, and adds
' numeric fields to the layer's feature class for that keyword. ParameterInfo declares three
' parameters in a fixed order: the input layer, the keyword, and a derived output feature class.
' Validate and Execute read them by index 0, 1 and 2. Validate works out the input's shape type,
' rejects keywords that do not suit that shape, and builds the derived output as a copy of the
' input schema with the keyword's double fields added. Execute passes the decoded feature class
' and the keyword to FeatureValidator.AddGeometryFields, and logs progress through MessageHelper.
' The class fields pargs and input_fc_input are shared by both methods, and Execute replaces pargs
' with the values array of its own run.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports App

Namespace QuavaTec
''' <summary>
''' A geoprocessing function that the framework drives through IGPFunction: ParameterInfo first,
''' then Validate on each edit, then Execute.
''' </summary>
Public Class LORBEVANCalculate
    Implements IGPFunction

    ''' <summary>
    ''' Scratch slot holding the unpacked value of whichever parameter is being handled; after a
    ''' loop or run it holds the last one read.
    ''' </summary>
    Private input_fc_input As IGPValue
    ''' <summary>
    ''' Parameter definitions that Validate builds lazily from ParameterInfo; Execute overwrites it
    ''' with the runtime values array.
    ''' </summary>
    Private pargs As IArray

    ''' <summary>
    ''' Shared helper for the standard validation, unpacking, existence checks, decoding and packing
    ''' of parameter values.
    ''' </summary>
    Private m_cGP As GPUtilities = New GPUtilitiesClass

    Private ReadOnly Property DisplayName As String Implements IGPFunction.DisplayName
        Get
            ' Execute also reads this name and puts it into its log and error messages.
            Return StringTable.GetString(9167)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName As IName Implements IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName(2)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext As Integer Implements IGPFunction.HelpContext
        Get
            Return 1137
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile As String Implements IGPFunction.HelpFile
        Get
            ' The help path is the application's install directory joined directly to the
            ' string-table suffix, so the suffix must supply any separator.
            Return My.Application.Info.DirectoryPath & StringTable.GetString(112642)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile As String Implements IGPFunction.MetadataFile
        Get
            Return StringTable.GetString(148780)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name As String Implements IGPFunction.Name
        Get
            Return StringTable.GetString(2109)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID As UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework to use its standard tool dialog.
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' The tool reports itself licensed in every environment, with no check.
        Return True
    End Function

    Private ReadOnly Property ParameterInfo As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                ' Parameters are added in index order 0, 1, 2, and Validate and Execute both
                ' depend on that order.
                Dim params As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass
                Dim wsFCDomain As IGPFeatureClassDomain
                Dim in_fc As IGPParameterEdit = New GPParameterClass

                ' Only polyline, polygon and point layers are accepted; these are also the three
                ' shape types that Validate maps to a shape key.
                wsFCDomain = New GPFeatureClassDomainClass
                wsFCDomain.AddType(esriGeometryType.esriGeometryPolyline)
                wsFCDomain.AddType(esriGeometryType.esriGeometryPolygon)
                wsFCDomain.AddType(esriGeometryType.esriGeometryPoint)
                in_fc.DataType = New GPFeatureLayerTypeClass
                in_fc.Domain = wsFCDomain
                ' Starts with an empty layer value, so Validate skips this parameter until the
                ' user supplies one.
                in_fc.Value = New GPFeatureLayerClass
                in_fc.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                in_fc.DisplayName = StringTable.GetString(138887)
                in_fc.Name = StringTable.GetString(138914)
                in_fc.Enabled = True
                in_fc.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                params.Add(in_fc)

                in_fc = New GPParameterClass
                in_fc.DataType = New GPStringTypeClass
                in_fc.Value = New GPString
                in_fc.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                in_fc.DisplayName = StringTable.GetString(148817)
                in_fc.Enabled = True
                in_fc.Name = StringTable.GetString(148846)
                in_fc.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' The keyword parameter depends on the parameter named by string 138914, which is
                ' the input layer's name set above, so the framework revalidates the keyword when
                ' the layer changes.
                in_fc.AddDependency(StringTable.GetString(138914))

                Dim wsCVDomain As IGPCodedValueDomain
                wsCVDomain = New GPCodedValueDomainClass
                ' Each code uses the same string as both value and label. Validate compares the
                ' chosen text against these same strings, so any change here must also be made in
                ' the Select Case lists of Validate.
                wsCVDomain.AddStringCode(StringTable.GetString(68985), StringTable.GetString(68985))
                wsCVDomain.AddStringCode(StringTable.GetString(68940), StringTable.GetString(68940))
                wsCVDomain.AddStringCode(StringTable.GetString(68914), StringTable.GetString(68914))
                wsCVDomain.AddStringCode(StringTable.GetString(68929), StringTable.GetString(68929))
                wsCVDomain.AddStringCode(StringTable.GetString(68897), StringTable.GetString(68897))
                wsCVDomain.AddStringCode(StringTable.GetString(68953), StringTable.GetString(68953))
                wsCVDomain.AddStringCode(StringTable.GetString(68970), StringTable.GetString(68970))
                wsCVDomain.AddStringCode(StringTable.GetString(68686), StringTable.GetString(68686))
                wsCVDomain.AddStringCode(StringTable.GetString(63510), StringTable.GetString(63510))
                wsCVDomain.AddStringCode(StringTable.GetString(68815), StringTable.GetString(68815))
                in_fc.Domain = wsCVDomain
                params.Add(in_fc)

                in_fc = New GPParameterClass
                ' The output is a feature-class data element that Validate fills in, not something
                ' the user picks.
                in_fc.DataType = New DEFeatureClassType
                in_fc.Value = New DEFeatureClassClass
                in_fc.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                in_fc.DisplayName = StringTable.GetString(138941)
                in_fc.Enabled = True
                in_fc.Name = StringTable.GetString(138982)
                ' Derived means the value comes from Validate packing the modified copy of the
                ' input schema into index 2.
                in_fc.ParameterType = esriGPParameterType.esriGPParameterTypeDerived
                params.Add(in_fc)

                Return params

            Catch ex As Exception
                ' Any failure while building the definitions gives Nothing instead of a partial
                ' array.
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the standard checks first, then adds tool-specific keyword errors and rebuilds the
    ''' derived output. Any exception becomes one error message wrapping Err.Description.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim msgs As IGPMessages = New GPMessagesClass
        Dim inputClass As IFeatureClass = Nothing
        Try
            ErrorReporter.ClearErrors()
            Dim ica, cin As IGPParameter
            Dim sela As String
            Dim icat As IGPMessage
            Dim sic As IGPParameter
            Dim ficfds As IFieldsEdit
            Dim shapeKey As String = String.Empty
            Dim fltfc As IGPValue = Nothing
            ' Definitions are built only on the first call and reused afterwards, unless Execute
            ' has already replaced pargs.
            If pargs Is Nothing Then pargs = ParameterInfo
            ' The standard validation returns one message per parameter, and the keyword errors
            ' below replace the entry at the matching index.
            msgs = m_cGP.InternalValidate(pargs, paramvalues, updateValues, True, envMgr)


            ' Index 0 must be handled before index 1, because shapeKey and fltfc are set at index 0
            ' and read at index 1.
            For inn As Integer = 0 To pargs.Count - 1
                ' ica supplies the parameter name that prefixes keyword error text.
                ica = pargs.Element(inn)
                cin = paramvalues.Element(inn)

                'obtain tool parameter    
                input_fc_input = m_cGP.UnpackGPValue(cin)


                icat = msgs.GetMessage(inn)

                ' An empty value skips the parameter entirely. If the layer is empty, shapeKey
                ' stays empty and fltfc stays Nothing, so index 1 does neither the keyword check
                ' nor the output build.
                If input_fc_input.IsEmpty() = False Then
                    If inn = 0 Then
                        ' The raw layer value is kept so the index 1 step can clone it and use it
                        ' as the template for the derived output.
                        fltfc = input_fc_input
                        ' Existing data is decoded to a real feature class. Otherwise the value is
                        ' read as a data element, which still reports a shape type.
                        If m_cGP.Exists(input_fc_input) Then
                            sela = input_fc_input.GetAsText()
                            If sela.Contains(StringTable.GetString(51533)) Then
                                sela = TextNormalizer.FromLayerObjectToStringPath(sela)
                            End If
                            ' inputClass is filled by reference with the feature class behind the
                            ' layer.
                            m_cGP.DecodeFeatureLayer(input_fc_input, inputClass, Nothing)
                            ' Any shape type other than these three leaves shapeKey unchanged.
                            If inputClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                                shapeKey = StringTable.GetString(8981)
                            ElseIf inputClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                                shapeKey = StringTable.GetString(8814)
                            ElseIf inputClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                                shapeKey = StringTable.GetString(16102)
                            End If
                        Else
                            ' If the value does not implement IDEFeatureClass, this cast throws
                            ' and the Catch turns it into a single error.
                            Dim inputFeatureClass As IDEFeatureClass = input_fc_input

                            ' This repeats the mapping used for existing data, so both branches
                            ' must be changed together to keep shapeKey consistent.
                            If inputFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                                shapeKey = StringTable.GetString(8981)
                            ElseIf inputFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                                shapeKey = StringTable.GetString(8814)
                            ElseIf inputFeatureClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                                shapeKey = StringTable.GetString(16102)
                            End If
                        End If
                    ElseIf inn = 1 Then
                        sela = input_fc_input.GetAsText
                        ' Point layers allow three keywords, polylines four, and polygons seven:
                        ' the four polyline ones plus 68953, 68970 and 68985. When shapeKey is
                        ' empty, no case matches and the keyword is not checked.
                        Select Case shapeKey
                            Case StringTable.GetString(16102)
                                Select Case sela
                                    Case StringTable.GetString(68686), StringTable.GetString(63510), StringTable.GetString(68815)
                                        'NoError
                                    Case Else
                                        ' ReplaceError puts an error with code 2 over the
                                        ' keyword's standard message. The text is the parameter
                                        ' name followed by the string-table suffix.
                                        msgs.ReplaceError(inn, 2, ica.Name & StringTable.GetString(148865))
                                End Select
                            Case StringTable.GetString(8981)
                                Select Case sela
                                    Case StringTable.GetString(68914), StringTable.GetString(68929), StringTable.GetString(68897), StringTable.GetString(68940)
                                        'NoError
                                    Case Else
                                        msgs.ReplaceError(inn, 2, ica.Name & StringTable.GetString(148865))
                                End Select
                            Case StringTable.GetString(8814)
                                Select Case sela
                                    Case StringTable.GetString(68914), StringTable.GetString(68929), StringTable.GetString(68897), StringTable.GetString(68953), StringTable.GetString(68970), StringTable.GetString(68940), StringTable.GetString(68985)
                                        'NoError
                                    Case Else
                                        msgs.ReplaceError(inn, 2, ica.Name & StringTable.GetString(148865))
                                End Select
                        End Select


                        ' The output is built only after index 0 has supplied a layer value in
                        ' this same loop.
                        If Not fltfc Is Nothing Then
                            Dim fltfc_clone As IClone = fltfc
                            ' The fields are added to a clone, so the value read from parameter 0
                            ' is not the one edited.
                            Dim fltfcval As IGPValue = fltfc_clone.Clone
                            Dim lyr As IDETable = m_cGP.DecodeDETable(fltfcval)
                            ficfds = lyr.Fields
                            If Not lyr Is Nothing Then
                                ' Each keyword maps to one or two double fields. Fields are added
                                ' only when FindField returns -1, so a field that already exists
                                ' under that name is left as it is and is never duplicated. For
                                ' example, keyword 68897 checks 69493 and 69514 and adds whichever
                                ' of them is absent.
                                Select Case sela
                                    Case StringTable.GetString(68897)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(69493))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69493)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                        fldlen = ficfds.FindField(StringTable.GetString(69514))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69514)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                    Case StringTable.GetString(68914)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(69535))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69535)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                        fldlen = ficfds.FindField(StringTable.GetString(69554))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69554)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                    Case StringTable.GetString(68929)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(69573))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69573)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                        fldlen = ficfds.FindField(StringTable.GetString(69588))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69588)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                    ' This keyword and 68985, 63510 and 68815 add a single field.
                                    ' The others in this Select add two.
                                    Case StringTable.GetString(68940)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(69603))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69603)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                    Case StringTable.GetString(68953)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(69663))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69663)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                        fldlen = ficfds.FindField(StringTable.GetString(69684))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69684)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                    Case StringTable.GetString(68970)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(69705))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69705)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                        fldlen = ficfds.FindField(StringTable.GetString(69724))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69724)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                    Case StringTable.GetString(68985)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(69743))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69743)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                    Case StringTable.GetString(68686)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(7774))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(7774)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                        fldlen = ficfds.FindField(StringTable.GetString(7783))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(7783)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                    Case StringTable.GetString(63510)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(69797))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69797)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                    Case StringTable.GetString(68815)
                                        Dim fldlen As Long = ficfds.FindField(StringTable.GetString(69806))
                                        If fldlen = -1 Then
                                            Dim pField As IFieldEdit = New FieldClass
                                            pField.Name_2 = StringTable.GetString(69806)
                                            pField.Type_2 = esriFieldType.esriFieldTypeDouble
                                            ficfds.AddField(pField)
                                        End If
                                End Select
                                ' Writing the edited field collection back makes the cloned data
                                ' element carry the extended schema.
                                lyr.Fields = ficfds
                                ' Index 2 is the derived output declared last in ParameterInfo.
                                sic = paramvalues.Element(2)

                                ' Packing the clone into the output parameter lets later tools in
                                ' a model see the new fields before Execute runs.
                                m_cGP.PackGPValue(fltfcval, sic)

                            End If
                        End If
                    ElseIf inn = 2 Then

                    End If
                End If


            Next
            ' Returns the messages, which combine the standard results with any keyword errors
            ' replaced above.
            IGPFunction_Validate = msgs
        Catch ex As Exception
            ' The error wraps Err.Description between two string-table fragments and is added as a
            ' general error, not one tied to a parameter index.
            msgs.AddError(2, StringTable.GetString(138329) & Err.Description & StringTable.GetString(138336))
            IGPFunction_Validate = msgs
        End Try
    End Function


    ''' <summary>
    ''' Reads the layer at index 0 and the keyword at index 1. It stops early if the ToolConfig
    ''' check fails or if FeatureValidator.AddGeometryFields rejects the feature class with that
    ''' keyword. Progress messages are sent at the start and at the end.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Dim inputClass As IFeatureClass = Nothing
        Try
            ' From here on, pargs holds this run's values, and later Validate calls reuse them
            ' instead of rebuilding the definitions.
            pargs = paramvalues
            Dim keyword, featureName As String
            Dim ensys As Boolean

            'obtain the input layer
            Dim Cv1 As IGPParameter = paramvalues.Element(0)
            input_fc_input = Cv1.Value
            ' Model variables wrap the real value, so they are unpacked before use; a direct value
            ' is used as it is.
            If TypeOf input_fc_input Is IGPVariable Then
                input_fc_input = m_cGP.UnpackGPValue(input_fc_input)
            End If


            ' inputClass receives the feature class behind the layer, and
            ' FeatureValidator.AddGeometryFields checks it later.
            m_cGP.DecodeFeatureLayer(input_fc_input, inputClass, Nothing)

            'obtain the output
            Cv1 = paramvalues.Element(1)
            ' Index 1 is the measurement keyword parameter. keyword holds its text and is passed on
            ' with the feature class.
            input_fc_input = Cv1.Value
            If TypeOf input_fc_input Is IGPVariable Then
                input_fc_input = m_cGP.UnpackGPValue(input_fc_input)
            End If

            keyword = input_fc_input.GetAsText()
            ' The run continues only when 2 × ShapeCodes(5) + ShapeCodes(2) + ShapeCodes(9) equals
            ' exactly 10. For example, values 3, 2 and 2 give 6 + 2 + 2 = 10, so ensys is False.
            ' Values 4, 2 and 2 give 12, so ensys is True and the run stops.
            ensys = Not (2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) = 10)

            If ensys Then
                ' This path shows an error through ErrorReporter and adds nothing to the
                ' geoprocessing messages, so the tool returns without a reported error.
                ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If

            'check if feature class can be modifed
            featureName = StringTable.GetString(139729)
            ' The display name is read once and reused in every log line and error of this run.
            Dim dispName As String = DisplayName
            ' The opening log line is sent before any field work.
            MessageHelper.LogAction(StringTable.GetString(139784), dispName, True)

            ' When AddGeometryFields returns False, an error is added, the failure message is shown,
            ' and the closing message is still sent before exiting. Both paths end with the same
            ' closing message.
            If FeatureValidator.AddGeometryFields(inputClass, keyword) = False Then
                ' The added error is the string-table prefix, then the display name, then the
                ' fixed feature text.
                message.AddError(2, StringTable.GetString(138649) & dispName & featureName)
                MessageHelper.LogAction(StringTable.GetString(138684), dispName, True)
                MessageHelper.LogAction(StringTable.GetString(138699), "", False)
                Exit Sub
            End If

            ' On success, the result line is logged, followed by the same closing line as the
            ' failure path.
            MessageHelper.LogAction(StringTable.GetString(138790), dispName, True)
            MessageHelper.LogAction(StringTable.GetString(138699), "", False)
        Catch
            ' Any exception in the run, including a failed decode or cast, becomes one error that
            ' carries Err.Description.
            message.AddError(2, StringTable.GetString(148946) & Err.Description)
        End Try
    End Sub

End Class
End Namespace
