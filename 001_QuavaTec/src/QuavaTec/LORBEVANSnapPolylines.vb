' Implements an ArcGIS geoprocessing tool that snaps the polylines of one feature layer to the
' features of another and writes the result to a new feature class. ParameterInfo declares eight
' parameters in a fixed order, and Validate and Execute both read them back by those positions: 0
' input polylines, 1 snap-to layer, 2 output, 3 tolerance, 4 snap type, then three optional flags
' at 5 to 7. Validate checks the values and fills in the output's schema while the user edits the
' tool. Execute decodes the same values, runs its own checks and hands everything to
' SnapProcessor.SnapPolylines. The fields m_ParameterInfo, m_gpValue and m_GPUtilities are shared
' by both methods.
Imports App

Namespace QuavaTec

Public Class LORBEVANSnapPolylines
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    ''' <summary>
    ''' Scratch holder for whichever parameter value was unpacked last; each step in Validate and
    ''' Execute overwrites it, so it carries nothing useful between calls.
    ''' </summary>
    Private m_gpValue As ESRI.ArcGIS.Geodatabase.IGPValue
    ''' <summary>
    ''' Parameter definitions used for index lookups; Validate fills it from ParameterInfo only when
    ''' it is Nothing, and Execute replaces it with the live values.
    ''' </summary>
    Private m_ParameterInfo As ESRI.ArcGIS.esriSystem.IArray
    ''' <summary>
    ''' One GPUtilities instance shared by Validate and Execute for unpacking, decoding, packing,
    ''' existence checks and deletes.
    ''' </summary>
    Private m_GPUtilities As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return StringTable.GetString(22697)
        End Get
    End Property
    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName(59)
        End Get
    End Property
    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1119
        End Get
    End Property
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help path is the application's install directory with a string-table suffix
            ' appended directly, so the suffix itself decides the separator.
            Return My.Application.Info.DirectoryPath & StringTable.GetString(112642)
        End Get
    End Property
    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return StringTable.GetString(172789)
        End Get
    End Property
    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return StringTable.GetString(3924)
        End Get
    End Property
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As System.Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LicenseChecker.IsLicensed()
    End Function
    ''' <summary>
    ''' Builds a new array on every read, and the order of Add calls sets the indices that Validate
    ''' and Execute depend on; any exception makes the property return Nothing instead of a partial
    ''' list.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim pParameterArray As ESRI.ArcGIS.esriSystem.IArray = New ESRI.ArcGIS.esriSystem.ArrayClass()
                Dim pDEDomainType As ESRI.ArcGIS.Geoprocessing.IGPFeatureClassDomain
                Dim pParam As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                pDEDomainType = New ESRI.ArcGIS.Geoprocessing.GPFeatureClassDomainClass

                ' Only the input layer gets a geometry domain, which limits it to polylines; the
                ' snap-to layer below has no domain, so any geometry type is accepted there.
                pDEDomainType.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline)
                ' Input Polylines (Feature Layer)
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerTypeClass()
                pParam.Domain = pDEDomainType

                ' Each parameter starts with an empty value of its data type, so the framework has
                ' a typed value to fill and to validate.
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerClass
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = StringTable.GetString(138887)
                pParam.Name = StringTable.GetString(138914)
                pParam.Enabled = True
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParam)

                ' Snap To (Feature Layer)
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerTypeClass()
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerClass()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = StringTable.GetString(161678)
                pParam.Enabled = True
                pParam.Name = StringTable.GetString(161713)
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParam)

                ' Output Polylines (Feature Class)
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                pParam.DataType = New ESRI.ArcGIS.Geodatabase.DEFeatureClassTypeClass()
                pParam.Value = New ESRI.ArcGIS.Geodatabase.DEFeatureClassClass()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = StringTable.GetString(138941)
                pParam.Name = StringTable.GetString(138982)
                pParam.Enabled = True
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParam)

                ' Snap Tolerance (Double)
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleTypeClass
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPDoubleClass()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = StringTable.GetString(164821)
                pParam.Enabled = True
                pParam.Name = StringTable.GetString(164850)
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                pParameterArray.Add(pParam)

                ' Snap Type (String)
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringTypeClass()
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPStringClass()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = StringTable.GetString(170236)
                pParam.Enabled = True
                pParam.Name = StringTable.GetString(170255)
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                ' Three coded choices where each code equals its display text, so GetAsText in
                ' Execute returns this same text, which Execute lower-cases before matching.
                Dim pEndpointDomain As ESRI.ArcGIS.Geodatabase.IGPCodedValueDomain = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomainClass
                pEndpointDomain.AddStringCode(StringTable.GetString(110667), StringTable.GetString(110667))
                pEndpointDomain.AddStringCode(StringTable.GetString(71596), StringTable.GetString(71596))
                pEndpointDomain.AddStringCode(StringTable.GetString(170274), StringTable.GetString(170274))
                pParam.Domain = pEndpointDomain
                pParameterArray.Add(pParam)

                ' Snap Single Input Polyline (Boolean)
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPBooleanTypeClass
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPBooleanClass()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = StringTable.GetString(164879)
                pParam.Enabled = True
                pParam.Name = StringTable.GetString(164912)
                ' This flag and the two after it are optional, while the first five parameters are
                ' required.
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                pParameterArray.Add(pParam)

                ' Enable Parent (Boolean)
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPBooleanTypeClass
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPBooleanClass()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = StringTable.GetString(164939)
                pParam.Enabled = True
                pParam.Name = StringTable.GetString(164970)
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                pParameterArray.Add(pParam)

                ' Trace Intersections (Boolean)
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass()
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPBooleanTypeClass
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPBooleanClass()
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = StringTable.GetString(164995)
                pParam.Enabled = True
                pParam.Name = StringTable.GetString(165034)
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                pParameterArray.Add(pParam)

                Return pParameterArray
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Lets the framework's InternalValidate produce one message per parameter first, then
    ''' overwrites the message at slot i for tool-specific problems; on the output parameter it also
    ''' packs a derived schema back into the values.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pInputPolylines As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pMessages As ESRI.ArcGIS.Geodatabase.IGPMessages
        Dim pMessage As ESRI.ArcGIS.Geodatabase.IGPMessage
        pMessages = New ESRI.ArcGIS.Geodatabase.GPMessagesClass
        Dim pParameter As ESRI.ArcGIS.Geoprocessing.IGPParameter
        Dim pInputParameter As ESRI.ArcGIS.Geoprocessing.IGPParameter
        Dim i As Integer
        Dim pSnapFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing

        Try
            ErrorReporter.ClearErrors()
            ' Initialize the output parameters
            If m_ParameterInfo Is Nothing Then m_ParameterInfo = ParameterInfo

            ' Make sure we handle the basic messaging stuff
            pMessages = m_GPUtilities.InternalValidate(m_ParameterInfo, paramvalues, updateValues, True, envMgr)

            ' Walks definitions and supplied values in step, so paramvalues must hold at least as
            ' many elements as m_ParameterInfo.
            For i = 0 To m_ParameterInfo.Count - 1
                pParameter = CType(m_ParameterInfo.Element(i), ESRI.ArcGIS.Geoprocessing.IGPParameter)
                pInputParameter = CType(paramvalues.Element(i), ESRI.ArcGIS.Geoprocessing.IGPParameter)
                m_gpValue = m_GPUtilities.UnpackGPValue(pInputParameter)
                pMessage = pMessages.GetMessage(i)

                ' Empty values get no custom checks; for them, only the InternalValidate messages
                ' remain.
                If Not m_gpValue.IsEmpty() Then
                    ' The decoded input class lives in a local that is declared outside the loop,
                    ' so it is still set when i reaches 1 for the spatial-reference comparison.
                    If i = 0 Then 'Input Polylines
                        If m_GPUtilities.Exists(m_gpValue) Then
                            Dim wsName As String = m_gpValue.GetAsText
                            If wsName.Contains(StringTable.GetString(51533)) Then
                                wsName = TextNormalizer.FromLayerObjectToStringPath(wsName)
                            End If

                            m_GPUtilities.DecodeFeatureLayer(m_gpValue, pInputPolylines, Nothing)
                        End If
                    ElseIf i = 1 Then 'Snap To
                        If m_GPUtilities.Exists(m_gpValue) Then
                            Dim wsName As String = m_gpValue.GetAsText
                            If wsName.Contains(StringTable.GetString(51533)) Then
                                wsName = TextNormalizer.FromLayerObjectToStringPath(wsName)
                            End If
                            m_GPUtilities.DecodeFeatureLayer(m_gpValue, pSnapFC, Nothing)
                            ' When the input is empty or missing, the spatial-reference comparison
                            ' is skipped and the snap-to layer is accepted as it is.
                            If Not pInputPolylines Is Nothing Then
                                Dim pGeoData As ESRI.ArcGIS.Geodatabase.IGeoDataset = pInputPolylines
                                Dim pSRef1 As ESRI.ArcGIS.Geometry.ISpatialReference = pGeoData.SpatialReference
                                pGeoData = pSnapFC
                                Dim pSRef2 As ESRI.ArcGIS.Geometry.ISpatialReference = pGeoData.SpatialReference
                                If Not ErrorReporter.AreSpatialReferencesEqual(pSRef1, pSRef2) Then
                                    ' Replaces the snap-to parameter's message with error severity
                                    ' 2 when the two layers' spatial references differ.
                                    pMessages.ReplaceError(i, 2, StringTable.GetString(138090))
                                End If
                            End If
                        End If
                    ElseIf i = 2 Then 'Output Polylines
                        ' Layer-object text is turned into a plain path before FieldHelper
                        ' classifies it.
                        Dim outputNames As String = m_gpValue.GetAsText
                        If outputNames.Contains(StringTable.GetString(51533)) Then
                            outputNames = TextNormalizer.FromLayerObjectToStringPath(outputNames)
                        End If
                        ' An empty kind means no schema is derived, and the output parameter is
                        ' left unchanged.
                        Dim outputKind As String = FieldHelper.ValidateOutputFilePaths(outputNames)
                        If Not outputKind = String.Empty Then
                            Dim pInputParam As ESRI.ArcGIS.Geoprocessing.IGPParameter = paramvalues.Element(0)
                            Dim pInputValue As ESRI.ArcGIS.Geodatabase.IGPValue = m_GPUtilities.UnpackGPValue(pInputParam)
                            Dim pInputDETable As ESRI.ArcGIS.Geodatabase.IDETable = m_GPUtilities.DecodeDETable(pInputValue)
                            ' If the input cannot be decoded yet, validation returns here, so the
                            ' tolerance at index 3 goes unchecked on this pass.
                            If pInputDETable Is Nothing Then Return pMessages
                            Dim pInputDEFeatureClass As ESRI.ArcGIS.Geodatabase.IDEFeatureClass = pInputDETable
                            Dim pInputDEFields As ESRI.ArcGIS.Geodatabase.IFieldsEdit = pInputDETable.Fields
                            Dim pInputClone As ESRI.ArcGIS.esriSystem.IClone = pInputDEFields
                            ' Works on a clone so that the field edits below never touch the
                            ' input's own field collection.
                            Dim pOutputDEFields As ESRI.ArcGIS.Geodatabase.IFieldsEdit = pInputClone.Clone
                            Dim pOutputFields As ESRI.ArcGIS.Geodatabase.IFields = Nothing

                            ' One kind takes its fields from GetFeatureClassFields and two others
                            ' go through PrepareFields; any other kind is flagged on the output
                            ' slot, but the cloned fields are still used.
                            If outputKind = StringTable.GetString(53541) Then
                                pOutputFields = FieldHelper.GetFeatureClassFields(pOutputDEFields, Nothing)
                            ElseIf outputKind = StringTable.GetString(53651) Or outputKind = StringTable.GetString(53743) Then
                                Dim bAddFields As Boolean = True
                                ' IsFileGeodatabaseFeatureClass sets bAddFields by reference; a
                                ' true result with bAddFields False ends validation with an error
                                ' on the output.
                                If FieldHelper.IsFileGeodatabaseFeatureClass(outputNames, bAddFields) Then
                                    If Not bAddFields Then
                                        pMessages.ReplaceError(i, 2, pParameter.DisplayName + StringTable.GetString(139518))
                                        Return pMessages
                                    End If
                                End If
                                pOutputFields = FieldHelper.PrepareFields(pOutputDEFields)
                            Else
                                pMessages.ReplaceError(2, 2, pParameter.DisplayName + StringTable.GetString(139670))
                            End If
                            ' When no helper produced fields, the unmodified clone of the input
                            ' fields is kept.
                            If Not pOutputFields Is Nothing Then pOutputDEFields = pOutputFields
                            ' Adds the integer field only when FindField returns -1, so repeated
                            ' validation passes never add it twice.
                            Dim iSnapValueID As Long = pOutputDEFields.FindField(StringTable.GetString(54859))
                            If iSnapValueID = -1 Then
                                Dim snapValueField As ESRI.ArcGIS.Geodatabase.IFieldEdit = New ESRI.ArcGIS.Geodatabase.FieldClass
                                snapValueField.Name_2 = StringTable.GetString(54859)
                                snapValueField.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger
                                pOutputDEFields.AddField(snapValueField)
                            End If
                            ' Clones the output value, copies the input's shape type and the
                            ' prepared fields onto it, and packs it back into the supplied output
                            ' parameter so the framework sees the expected schema.
                            pInputClone = m_gpValue
                            Dim pOutputGPValue As ESRI.ArcGIS.Geodatabase.IGPValue = pInputClone.Clone
                            Dim pOutputDEFeatureClass As ESRI.ArcGIS.Geodatabase.IDEFeatureClass = pOutputGPValue
                            pOutputDEFeatureClass.ShapeType = pInputDEFeatureClass.ShapeType
                            pInputDETable = pOutputDEFeatureClass
                            pInputDETable.Fields = pOutputDEFields
                            pOutputGPValue = pInputDETable
                            m_GPUtilities.PackGPValue(pOutputGPValue, pInputParameter)
                        End If
                    ElseIf i = 3 Then 'Distance Tolerance
                        ' Text that is not numeric makes CDbl throw, which ends up in the Catch
                        ' block; a tolerance of zero passes, and only negative values are flagged.
                        If CDbl(m_gpValue.GetAsText) < 0 Then
                            pMessages.ReplaceError(i, 2, pParameter.DisplayName + StringTable.GetString(138258))
                        End If
                    End If
                End If
            Next i

            Return pMessages
        Catch ex As Exception
            ' Any exception appends a single error holding Err.Description; messages already set
            ' for earlier parameters are kept.
            pMessages.AddError(2, StringTable.GetString(138329) + Err.Description + StringTable.GetString(138336))
            Return pMessages
        End Try
    End Function
    ''' <summary>
    ''' Reads the eight values in declaration order, unpacking model variables, then runs its checks
    ''' and hands everything to SnapProcessor.SnapPolylines.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pInputPolylines As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pSnapFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pParameter As ESRI.ArcGIS.Geoprocessing.IGPParameter
        Dim outputPolyline As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pSnapTolerance As Double
        Dim pOnlyOneSide As Boolean
        Dim pSnapType As String

        Try
            ' Update the parameters from the dialog
            m_ParameterInfo = paramvalues

            ' Input Polylines (Polyline Feature Class)
            pParameter = CType(m_ParameterInfo.Element(0), ESRI.ArcGIS.Geoprocessing.IGPParameter)
            m_gpValue = pParameter.Value

            ' A model variable has to be unpacked to its underlying value before
            ' DecodeFeatureLayer can read it; every later parameter repeats this step.
            If TypeOf m_gpValue Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If
            m_GPUtilities.DecodeFeatureLayer(m_gpValue, pInputPolylines, Nothing)

            ' Snap To
            pParameter = CType(m_ParameterInfo.Element(1), ESRI.ArcGIS.Geoprocessing.IGPParameter)
            m_gpValue = pParameter.Value

            If TypeOf m_gpValue Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If
            m_GPUtilities.DecodeFeatureLayer(m_gpValue, pSnapFC, Nothing)

            ' Output Polylines
            pParameter = CType(m_ParameterInfo.Element(2), ESRI.ArcGIS.Geoprocessing.IGPParameter)
            m_gpValue = pParameter.Value

            If TypeOf m_gpValue Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If
            Dim pOutputPolylinesName As String = m_gpValue.GetAsText
            Dim pGeoProcessorSettings As ESRI.ArcGIS.Geoprocessing.IGeoProcessorSettings = envMgr
            ' If the output already exists, it is deleted with a warning when overwrite is on;
            ' otherwise an error is added and nothing is processed.
            If m_GPUtilities.Exists(m_gpValue) Then
                If pGeoProcessorSettings.OverwriteOutput = True Then
                    message.AddWarning(pOutputPolylinesName + StringTable.GetString(138355))
                    m_GPUtilities.Delete(m_gpValue)
                Else
                    message.AddError(2, pOutputPolylinesName + StringTable.GetString(138418))
                    Exit Sub
                End If
            End If

            ' Snap Tolerance
            pParameter = CType(m_ParameterInfo.Element(3), ESRI.ArcGIS.Geoprocessing.IGPParameter)
            m_gpValue = pParameter.Value

            If TypeOf m_gpValue Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If
            ' The tolerance is parsed again from text, and Execute does not repeat Validate's
            ' negative check.
            pSnapTolerance = CDbl(m_gpValue.GetAsText)

            pParameter = CType(m_ParameterInfo.Element(4), ESRI.ArcGIS.Geoprocessing.IGPParameter)
            m_gpValue = pParameter.Value

            If TypeOf m_gpValue Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If
            Dim snapType As String = m_gpValue.GetAsText
            ' Two specific lowercase spellings both select the same snap type and differ only in
            ' pOnlyOneSide; every other text falls to the default type with pOnlyOneSide False.
            Select Case LCase(snapType)
                Case StringTable.GetString(170287)
                    pOnlyOneSide = True
                    pSnapType = StringTable.GetString(71596)
                Case StringTable.GetString(170300)
                    pOnlyOneSide = False
                    pSnapType = StringTable.GetString(71596)
                Case Else
                    pOnlyOneSide = False
                    pSnapType = StringTable.GetString(110667)
            End Select

            ' Snap single input polyline (Boolean)
            pParameter = CType(m_ParameterInfo.Element(5), ESRI.ArcGIS.Geoprocessing.IGPParameter)
            m_gpValue = pParameter.Value

            If TypeOf m_gpValue Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If
            ' Reads the optional flag through IGPBoolean.Value; its value is passed to the snap as
            ' bUnjoind.
            Dim bOnlyInputFeatures As ESRI.ArcGIS.Geoprocessing.IGPBoolean = m_gpValue
            Dim bUnjoind As Boolean = bOnlyInputFeatures.Value

            ' Snap to parent (Boolean)
            pParameter = CType(m_ParameterInfo.Element(6), ESRI.ArcGIS.Geoprocessing.IGPParameter)
            m_gpValue = pParameter.Value

            If TypeOf m_gpValue Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If
            Dim bSnapChildEndpoints As ESRI.ArcGIS.Geoprocessing.IGPBoolean = m_gpValue
            Dim bSnapParent As Boolean = bSnapChildEndpoints.Value

            ' Trace Intersection (Boolean)
            pParameter = CType(m_ParameterInfo.Element(7), ESRI.ArcGIS.Geoprocessing.IGPParameter)
            m_gpValue = pParameter.Value

            If TypeOf m_gpValue Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                m_gpValue = m_GPUtilities.UnpackGPValue(m_gpValue)
            End If
            Dim bTraceIntersection As ESRI.ArcGIS.Geoprocessing.IGPBoolean = m_gpValue
            Dim bTrace As Boolean = bTraceIntersection.Value

            ' Tracing intersections is switched off unless the snap-to layer is in an edit
            ' session, whatever the user chose.
            If Not ErrorReporter.IsInEditSession(pSnapFC) Then
                bTrace = False
            End If

            ' Stops before any work when two times ShapeCodes(5), plus ShapeCodes(2), plus
            ' ShapeCodes(9) does not equal 10; only ErrorReporter.ShowError is called, so no
            ' geoprocessing message is added.
            If Not (2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9)) = 10 Then
                Dim bStandardSuccess As Boolean = ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If

            ' A failed license-key check also leaves through ShowError without adding a
            ' geoprocessing message.
            If Not LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) Then
                ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If

            Dim FunctionName As String = StringTable.GetString(139729)
            Dim ResultName As String = DisplayName
            Dim category As String = StringTable.GetString(139784)
            Dim addResult As Boolean = True
            ' Logs the start of the action under its category before the snap runs.
            MessageHelper.LogAction(category, ResultName, addResult)

            ' Arguments go in this order: input class, snap-to class, output name, tolerance, the
            ' flag from parameter 5, the flag from parameter 6, the one-side flag, the snap type
            ' and the trace flag.
            outputPolyline = SnapProcessor.SnapPolylines(pInputPolylines, pSnapFC, pOutputPolylinesName, pSnapTolerance, bUnjoind, bSnapParent, _
                                 pOnlyOneSide, pSnapType, bTrace)

            ' A Nothing result is the only failure signal SnapProcessor gives here; it produces an
            ' error message plus two log entries, while success writes two different entries.
            If outputPolyline Is Nothing Then
                message.AddError(2, StringTable.GetString(138649) + ResultName + FunctionName)
                Dim bFailed As Boolean = MessageHelper.LogAction(StringTable.GetString(138684), ResultName, True)
                Dim bSuccess As Boolean = MessageHelper.LogAction(StringTable.GetString(138699), "", False)
                Exit Sub
            End If
            Dim bComplete As Boolean = MessageHelper.LogAction(StringTable.GetString(138790), ResultName, True)
            Dim bFinished As Boolean = MessageHelper.LogAction(StringTable.GetString(138699), "", False)

        Catch ex As Exception
            ' An exception anywhere above becomes one error carrying Err.Description, and the
            ' closing log entries are not written.
            message.AddError(2, StringTable.GetString(142843) + Err.Description)
        End Try
    End Sub
End Class
End Namespace
