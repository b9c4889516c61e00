' Runs DissolveRunner.AddPolygonCharacteristics on a polygon layer's feature class, packaged as a
' geoprocessing tool with a required polygon layer, an optional precision from 0 through 8 and a
' derived output feature class. ParameterInfo builds the parameter definitions. Validate unpacks
' each value and, for the input, clones it and appends four double fields to the clone's schema,
' so the derived output shows those fields before the tool runs. Execute reads the input and
' precision again from the runtime array, passes a configuration and license check, runs the work,
' then logs the result and reports failure through the messages object. The fields m_paramvalues
' and m_gpValue are shared by Validate and Execute, and each method overwrites them.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports App

Namespace QuavaTec
Public Class LORBEVANPolygonCharacteristics
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction

    ''' <summary>
    ''' Holds whichever parameter value was unpacked last; Validate and Execute both overwrite it,
    ''' so it carries nothing meaningful from one call to the next.
    ''' </summary>
    Private m_gpValue As IGPValue
    ''' <summary>
    ''' Validate fills this with the definitions from ParameterInfo on its first call, but Execute
    ''' replaces it with the runtime values array, and any later Validate call then uses that array
    ''' as its definitions.
    ''' </summary>
    Private m_paramvalues As IArray
    Private m_GPUtilities As GPUtilities = New GPUtilities


    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            ' Execute also uses this text as the location label for its log entries.
            Return StringTable.GetString(33361)
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName(89)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1103
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The string table entry is joined straight onto the install directory with no
            ' separator inserted, so the entry itself must begin with one.
            Return My.Application.Info.DirectoryPath + StringTable.GetString(112642)
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return StringTable.GetString(169280)
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return StringTable.GetString(5188)
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the geoprocessing framework to use its default dialog for
            ' this tool.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Only decides whether the tool is offered; Execute makes its own separate license key
        ' check before doing any work.
        Dim licensed As Boolean = LicenseChecker.IsLicensed()
        Return licensed
    End Function

    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' Any failure while building returns Nothing rather than a partial list; Validate
            ' would then fail on m_paramvalues.Count and report that through its own catch.
            Try
                Dim parameters As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass

                'First parameter is a polygon feature layer.
                Dim pGPParameterEdit2 As IGPParameterEdit = New GPParameterClass
                With pGPParameterEdit2
                    Dim pFeatureClassDomain1 As IGPFeatureClassDomain = New GPFeatureClassDomainClass
                    ' Limits the accepted layers to polygon geometry.
                    pFeatureClassDomain1.AddType(esriGeometryType.esriGeometryPolygon)
                    .DataType = New GPFeatureLayerTypeClass
                    .Domain = pFeatureClassDomain1
                    .Value = New GPFeatureLayerClass
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = StringTable.GetString(138887)
                    .Name = StringTable.GetString(138914)
                    .Enabled = True
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                parameters.Add(pGPParameterEdit2)

                'Second parameter is a long integer
                pGPParameterEdit2 = New GPParameterClass
                With pGPParameterEdit2
                    .DataType = New GPLongTypeClass
                    .Value = New GPLongClass
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = StringTable.GetString(152055)
                    .Enabled = True
                    .Name = StringTable.GetString(152154)
                    .ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                End With

                ' The domain accepts 0 through 8 with both ends inclusive, while the parameter
                ' itself is optional; Execute treats empty text as precision 2.
                Dim precisionDomain As IGPNumericDomain = New GPNumericDomainClass
                precisionDomain.AllowEmpty = False
                precisionDomain.LowLimit = 0.0
                precisionDomain.LowLimitInclusive = True
                precisionDomain.SetHighLimit(True, 8.0)
                pGPParameterEdit2.Domain = precisionDomain

                parameters.Add(pGPParameterEdit2)

                'Third parameter is the output feature class
                pGPParameterEdit2 = New GPParameterClass
                With pGPParameterEdit2
                    .DataType = New DEFeatureClassTypeClass
                    .Value = New DEFeatureClassClass
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = StringTable.GetString(138941)
                    .Name = StringTable.GetString(138982)
                    .Enabled = True
                    ' Derived means the user does not enter it; its value is set in Validate from
                    ' the input layer.
                    .ParameterType = esriGPParameterType.esriGPParameterTypeDerived
                End With
                parameters.Add(pGPParameterEdit2)

                Return parameters
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim inFL As IFeatureClass = Nothing
        Dim outFC As IFeatureClass = Nothing
        Dim msgs As IGPMessages = New GPMessagesClass
        Try
            ErrorReporter.ClearErrors()
            Dim outValues As IGPValue
            Dim outDET As IDETable

            If m_paramvalues Is Nothing Then
                m_paramvalues = Me.ParameterInfo
            End If

            ' Runs the standard checks against the definitions, and the loop below then reads the
            ' message at index i for each parameter.
            msgs = m_GPUtilities.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            For i As Integer = 0 To m_paramvalues.Count - 1
                Dim param As IGPParameter = m_paramvalues.Element(i)
                Dim value As IGPParameter = paramvalues.Element(i)
                ' m_gpValue is reused for every parameter in this loop, so after the loop it
                ' holds the last parameter's unpacked value, not the input layer.
                m_gpValue = m_GPUtilities.UnpackGPValue(value)

                Dim msg As IGPMessage = msgs.GetMessage(i)

                ' Empty values are skipped, so the output parameter is packed only once the input
                ' has a value.
                If Not m_gpValue.IsEmpty() Then

                    If i = 0 Then 'Check for the existance of the input.
                        ' inFL is decoded only when the input exists, but the clone and field
                        ' additions below run either way.
                        If m_GPUtilities.Exists(m_gpValue) Then
                            Dim propertyString As String = m_gpValue.GetAsText()

                            If propertyString.Contains(StringTable.GetString(51533)) Then
                                propertyString = TextNormalizer.FromLayerObjectToStringPath(propertyString)
                            End If
                            'Check input feature class
                            m_GPUtilities.DecodeFeatureLayer(m_gpValue, inFL, Nothing)
                        End If

                        'Create the output, based on the input
                        Dim mycopy As IClone = CType(m_gpValue, IClone)
                        ' Working on a clone leaves the input value untouched while the copy's
                        ' schema gets the extra fields.
                        outValues = CType(mycopy.Clone, IGPValue)
                        ' When this returns Nothing, the output parameter keeps whatever value it
                        ' had before.
                        outDET = m_GPUtilities.DecodeDETable(outValues)

                        If Not outDET Is Nothing Then
                            Dim outDETFields As IFieldsEdit = CType(outDET.Fields, IFieldsEdit)

                            ' Each of the four fields is added only when FindField returns -1, so
                            ' repeated validation, or an input that already has one of these
                            ' fields, does not produce duplicates.
                            Dim intFieldPos As Long = outDETFields.FindField(StringTable.GetString(69603))
                            If intFieldPos = -1 Then
                                Dim newLENGTH As IFieldEdit = New FieldClass
                                newLENGTH.Name = StringTable.GetString(69603)
                                newLENGTH.Type = esriFieldType.esriFieldTypeDouble
                                outDETFields.AddField(newLENGTH)
                            End If

                            intFieldPos = outDETFields.FindField(StringTable.GetString(74762))
                            If intFieldPos = -1 Then
                                Dim newPERLVL1 As IFieldEdit = New FieldClass
                                newPERLVL1.Name = StringTable.GetString(74762)
                                newPERLVL1.Type = esriFieldType.esriFieldTypeDouble
                                outDETFields.AddField(newPERLVL1)
                            End If

                            intFieldPos = outDETFields.FindField(StringTable.GetString(98096))
                            If intFieldPos = -1 Then
                                Dim newPOINT_COUNT As IFieldEdit = New FieldClass
                                newPOINT_COUNT.Name = StringTable.GetString(98096)
                                newPOINT_COUNT.Type = esriFieldType.esriFieldTypeDouble
                                outDETFields.AddField(newPOINT_COUNT)
                            End If

                            intFieldPos = outDETFields.FindField(StringTable.GetString(98113))
                            If intFieldPos = -1 Then
                                Dim newPOINT_ID As IFieldEdit = New FieldClass
                                newPOINT_ID.Name = StringTable.GetString(98113)
                                newPOINT_ID.Type = esriFieldType.esriFieldTypeDouble
                                outDETFields.AddField(newPOINT_ID)
                            End If

                            ' Assigns the edited field collection back so the table description
                            ' carries the added fields.
                            outDET.Fields = outDETFields

                            ' Copy the output back into the parameter value
                            Dim outval As IGPParameter = paramvalues.Element(2)
                            ' Index 2 is the derived output parameter, which relies on the order
                            ' in which ParameterInfo adds the parameters.
                            m_GPUtilities.PackGPValue(outValues, outval)
                        End If

                    ElseIf i = 1 Then
                    ElseIf i = 2 Then
                    End If
                End If
            Next

            Return msgs
        Catch
            ' The error text is Err.Description wrapped between two table strings; msgs may
            ' already hold the messages from InternalValidate if the failure came after that call.
            msgs.AddError(2, StringTable.GetString(138329) & Err.Description & StringTable.GetString(138336))
            Return msgs
        End Try
    End Function

    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim bOKShape As Boolean
        Dim intPrecision As Integer
        Dim inFL As IFeatureClass = Nothing
        Try
            Dim strWarning As String

            ' From here on the stored array is the runtime values, not the definitions.
            m_paramvalues = paramvalues

            Dim param As IGPParameter = m_paramvalues.Element(0)
            m_gpValue = param.Value

            ' Values passed as variables are unpacked to the value they hold before being decoded.
            If TypeOf m_gpValue Is IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If

            'Check input feature class 
            m_GPUtilities.DecodeFeatureLayer(m_gpValue, inFL, Nothing)

            'Get precision parameter
            param = m_paramvalues.Element(1)
            ' The same field is reused for the precision value, replacing the input layer value.
            m_gpValue = param.Value

            If TypeOf m_gpValue Is IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If

            'Check precision parameter.
            If Len(m_gpValue.GetAsText()) = 0 Then
                ' Empty text falls back to 2. Text "5" gives 5, and non-numeric text makes the
                ' cast throw, which the catch turns into an error message.
                intPrecision = 2
            Else
                intPrecision = CType(m_gpValue.GetAsText(), Integer)
            End If

            ' The weighted sum of three ShapeCodes entries must be exactly 10; for example,
            ' entries 2, 3 and 3 at indexes 5, 2 and 9 give 2*2+3+3 = 10 and pass. Otherwise an
            ' error is shown and the tool exits without adding anything to the messages object.
            If 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) <> 10 Then
                Dim shown As Boolean = ErrorReporter.ShowError(StringTable.GetString(148))

                Exit Sub
            Else

                'Check the license
                If Not LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) Then

                    ' Uses the same string entry as the configuration failure, and also exits
                    ' without a framework error message.
                    Dim reported As Boolean = ErrorReporter.ShowError(StringTable.GetString(148))

                    Exit Sub
                End If
            End If

            Dim tablename As String = StringTable.GetString(139729)
            Dim loc1 As String = DisplayName
            Dim info1 As String = StringTable.GetString(139784)
            Dim output1 As Boolean = True
            ' Logs the start of the run, with DisplayName as the location.
            MessageHelper.LogAction(info1, loc1, output1)

            ' The work is done on the input layer's feature class. The precision is narrowed to
            ' Short, which fits the 0 to 8 domain; a value outside the Short range would throw
            ' OverflowException and reach the catch.
            bOKShape = DissolveRunner.AddPolygonCharacteristics(inFL, CShort(intPrecision))

            If Not bOKShape Then
                ' Failure is reported both as a framework error and through two log entries, and
                ' the last entry is written with the output flag off.
                message.AddError(2, StringTable.GetString(138649) & loc1 & tablename)
                Dim inputLocation As String = StringTable.GetString(138684)
                Dim inputoutput As Boolean = True
                MessageHelper.LogAction(inputLocation, loc1, inputoutput)
                strWarning = StringTable.GetString(138699)
                inputoutput = False
                MessageHelper.LogAction(strWarning, "", inputoutput)
                Exit Sub
            Else
                ' The success path also writes two log entries, and the second matches the closing
                ' entry of the failure path.
                strWarning = StringTable.GetString(138790)
                output1 = True
                MessageHelper.LogAction(strWarning, loc1, output1)
                strWarning = StringTable.GetString(138699)
                info1 = ""
                output1 = False
                MessageHelper.LogAction(strWarning, info1, output1)
            End If

        Catch
            ' Any exception in Execute, including failed casts or decode errors, ends up here as a
            ' single error that carries Err.Description.
            message.AddError(2, StringTable.GetString(169343) & Err.Description)
        End Try
    End Sub

End Class
End Namespace
