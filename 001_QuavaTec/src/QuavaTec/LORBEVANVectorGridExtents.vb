' Defines a geoprocessing tool that creates a grid feature class, either polygon or point, over a
' rectangular extent. ParameterInfo declares seven parameters, and their positions are the indices
' that Validate and Execute read by number. Validate runs the standard checks first. It then gives
' the output a schema and a shape type, and fills the extent from the chosen input layer. It also
' rejects a negative snap value. Execute reads the parameters and applies defaults, handles
' overwriting, runs an integrity check and a licence check, and passes the values to
' GridExtentBuilder.CreateVectorGrid.
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports App

Namespace QuavaTec
''' <summary>
''' Exposes the tool through IGPFunction. The fields below persist across repeated Validate calls on
''' the same instance.
''' </summary>
Public Class LORBEVANVectorGridExtents : Implements IGPFunction

    'Class variables
    Private m_pGPValue As IGPValue
    ''' <summary>
    ''' Parameter definitions built once in Validate, or the live parameter values once Execute has
    ''' run. Both are indexed by the same seven positions.
    ''' </summary>
    Private m_pParamArray As IArray
    Private m_pGPUtilities As New GPUtilities
    ''' <summary>
    ''' Remembers the input-layer value whose extent was last copied into in_extent. A later
    ''' Validate pass with that same object does not recompute the extent.
    ''' </summary>
    Private m_pLockedValue As IGPValue = Nothing

#Region "IGPFunction Interface Implementations"
    ''' <summary>
    ''' Also used by Execute as the layer label in progress messages and in the failure text.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Grid Polygon Extents"
        End Get
    End Property
    Public ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName(64)
        End Get
    End Property
    Public ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 1151
        End Get
    End Property
    Public ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help file is expected in the same folder as the running assembly.
            Return My.Application.Info.DirectoryPath & "\GWTools.chm"
        End Get
    End Property
    Public ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return "VectorGridExtents"
        End Get
    End Property
    Public ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    Public Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function
    Public Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Defers entirely to LicenseChecker. Execute also checks the licence key itself before
        ' doing any work.
        Return LicenseChecker.IsLicensed()
    End Function
    ''' <summary>
    ''' The order of Add calls fixes the indices: 0 out_layer, 1 in_spatref, 2 in_shptype, 3
    ''' in_layer, 4 in_extent, 5 in_snap, 6 in_buffer. Any exception while building returns Nothing
    ''' instead of a partial array.
    ''' </summary>
    Public ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim pParamArray As IArray = New ArrayClass
                Dim pParam As IGPParameterEdit

                'out_data 'output data
                pParam = New GPParameterClass
                pParam.DataType = New DEFeatureClassTypeClass
                pParam.Value = New DEFeatureClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "Output Grid Layer"
                pParam.Enabled = True
                pParam.Name = "out_layer"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam)

                'in_spatref 'spatial reference
                pParam = New GPParameterClass
                pParam.DataType = New GPSpatialReferenceTypeClass
                pParam.Value = New GPSpatialReferenceClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Output Coordinate System"
                pParam.Enabled = True
                pParam.Name = "in_spatref"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParam)

                'in_shptype 'shape type
                pParam = New GPParameterClass
                pParam.DataType = New GPStringTypeClass
                pParam.Value = New GPString
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Grid Area Geometry Type"
                pParam.Enabled = True
                pParam.Name = "in_shptype"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                'Create a Coded Domain
                Dim pGPCodedValueDomain As IGPCodedValueDomain = New GPCodedValueDomain
                pGPCodedValueDomain.AddStringCode("POLYGON", "POLYGON")
                pGPCodedValueDomain.AddStringCode("POINT", "POINT")

                pParam.Domain = pGPCodedValueDomain
                pParamArray.Add(pParam)

                'in_layer 'vector layer
                pParam = New GPParameterClass
                pParam.DataType = New GPFeatureLayerTypeClass
                pParam.Value = New GPFeatureLayer
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input Feature Layer"
                pParam.Enabled = True
                pParam.Name = "in_layer"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParam)

                'in_extent 'extent
                pParam = New GPParameterClass
                pParam.DataType = New GPEnvelopeTypeClass
                pParam.Value = New GPEnvelope
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "in_extent"
                pParam.Enabled = True
                pParam.Name = "in_extent"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Links the extent to in_layer so a change of layer re-triggers validation of the
                ' extent. Validate then fills the extent from that layer.
                pParam.AddDependency("in_layer")
                pParamArray.Add(pParam)

                'in_snap 'snap distance
                pParam = New GPParameterClass
                pParam.DataType = New GPDoubleTypeClass
                pParam.Value = New GPDouble
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Snap Raster To This Original Point"
                pParam.Enabled = True
                pParam.Name = "in_snap"
                ' The snap value is required. Execute parses it with CDbl and also uses it as the
                ' default buffer.
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam)

                'in_buffer 'buffer distance
                pParam = New GPParameterClass
                pParam.DataType = New GPDoubleTypeClass
                pParam.Value = New GPDouble
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Grid Extents Buffer Distance"
                pParam.Enabled = True
                pParam.Name = "in_buffer"
                ' When left empty, Execute substitutes the snap value for the buffer distance.
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pParam)

                Return pParamArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns the framework messages, adjusted per parameter. Any exception is turned into one
    ''' error message rather than propagated.
    ''' </summary>
    Public Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim intI As Integer
        Dim pGPMessage As IGPMessage
        Dim pGPMessages As IGPMessages = New GPMessages
        Try
            ErrorReporter.ClearErrors()

            'Cache the Parameter array
            If m_pParamArray Is Nothing Then
                ' Definitions are built on the first call only and reused afterwards, so index i
                ' in m_pParamArray always matches index i in paramvalues.
                m_pParamArray = ParameterInfo
            End If

            'Call InternalValidate to fill in the error messages array
            pGPMessages = m_pGPUtilities.InternalValidate(m_pParamArray, paramvalues, updateValues, True, envMgr)

            ' Only non-empty values are acted on. Empty parameters keep whatever message
            ' InternalValidate gave them.
            For intI = 0 To m_pParamArray.Count - 1
                Dim pParam As IGPParameter = CType(m_pParamArray.Element(intI), IGPParameter)
                Dim pGPParam As IGPParameter = CType(paramvalues.Element(intI), IGPParameter)
                m_pGPValue = m_pGPUtilities.UnpackGPValue(pGPParam)
                pGPMessage = pGPMessages.GetMessage(intI)

                If m_pGPValue.IsEmpty = False Then
                    If intI = 0 Then
                        Dim strName As String = m_pGPValue.GetAsText
                        ' Paths are normalised before FieldHelper.ValidateOutputFilePaths. If it returns an empty
                        ' string, the output schema is left unset.
                        If strName.Contains("\") Then
                            strName = TextNormalizer.FromLayerObjectToStringPath(strName)
                        End If
                        Dim strFdName As String = FieldHelper.ValidateOutputFilePaths(strName)
                        If Not strFdName = String.Empty Then
                            ' The three fields are added to a fresh, empty Fields collection, so
                            ' each FindField returns -1. The schema always ends up as Value and
                            ' Label (small integers) and area (double).
                            Dim pFields As IFieldsEdit = New Fields
                            Dim lngField As Long

                            lngField = pFields.FindField("Value")
                            If lngField = -1 Then
                                Dim pField As IFieldEdit = New Field
                                pField.Name = "Value"
                                pField.Type = esriFieldType.esriFieldTypeSmallInteger
                                pFields.AddField(pField)
                            End If
                            lngField = pFields.FindField("Label")
                            If lngField = -1 Then
                                Dim pField As IFieldEdit = New Field
                                pField.Name = "Label"
                                pField.Type = esriFieldType.esriFieldTypeSmallInteger
                                pFields.AddField(pField)
                            End If
                            lngField = pFields.FindField("area")
                            If lngField = -1 Then
                                Dim pField As IFieldEdit = New Field
                                pField.Name = "area"
                                pField.Type = esriFieldType.esriFieldTypeDouble
                                pFields.AddField(pField)
                            End If
                            'Modify the datatype from IGPDataType to IDEDataElement
                            Dim pCloneableSet As IClone = m_pGPValue
                            Dim pObject As IGPValue = CType(pCloneableSet.Clone, IGPValue)
                            Dim pDEDataElement As IDEFeatureClass = CType(pObject, IDEFeatureClass)
                            ' Reads the shape type chosen at index 2. A value other than POINT or
                            ' POLYGON leaves the ShapeType that came with the clone.
                            Dim pGPParamDT As IGPParameter = paramvalues.Element(2)
                            Dim pGPValue As IGPValue = m_pGPUtilities.UnpackGPValue(pGPParamDT)
                            Dim strType As String = pGPValue.GetAsText
                            If strType = "POINT" Then
                                pDEDataElement.ShapeType = esriGeometryType.esriGeometryPoint
                            ElseIf strType = "POLYGON" Then
                                pDEDataElement.ShapeType = esriGeometryType.esriGeometryPolygon
                            End If

                            ' The same object viewed as a table, so its Fields can be replaced.
                            Dim pDETable As IDETable
                            pDETable = pDEDataElement
                            pDETable.Fields = pFields
                            pObject = pDETable
                            m_pGPUtilities.PackGPValue(pObject, pGPParam)
                        End If
                    ElseIf intI = 1 Then
                    ElseIf intI = 2 Then
                    ElseIf intI = 3 Then
                        ' Acts only when the chosen layer resolves to existing data, so
                        ' DecodeFeatureLayer has something to open.
                        If m_pGPUtilities.Exists(m_pGPValue) Then
                            'Only need to add this part if in_extents does not have value
                            If m_pLockedValue IsNot m_pGPValue Then
                                m_pLockedValue = m_pGPValue 'Lock value
                                Dim inParam As IGPParameter = paramvalues.Element(4)
                                ' An extent the user has edited is never overwritten. Only an
                                ' untouched extent is filled from the layer.
                                If inParam.Altered = False Then
                                    Dim pFClass As IFeatureClass = Nothing
                                    m_pGPUtilities.DecodeFeatureLayer(m_pGPValue, pFClass, Nothing)
                                    Dim pGeoDs As IGeoDataset
                                    pGeoDs = pFClass
                                    Dim pGPEnvelope As IGPEnvelope = New GPEnvelope
                                    ' Copies the layer's full dataset extent into the envelope
                                    ' parameter.
                                    pGPEnvelope.Extent = pGeoDs.Extent
                                    Dim gpGPValue As IGPValue = pGPEnvelope
                                    m_pGPUtilities.PackGPValue(gpGPValue, inParam)
                                    ' Validation runs again so the messages reflect the newly
                                    ' filled extent. The returned collection replaces the earlier
                                    ' one for the remaining iterations.
                                    pGPMessages = m_pGPUtilities.InternalValidate(m_pParamArray, paramvalues, updateValues, True, envMgr)
                                End If
                            End If
                        End If
                    ElseIf intI = 4 Then
                    ElseIf intI = 5 Then
                        ' Index 5 is the snap value. A negative number replaces its message with
                        ' an error. Text that CDbl cannot parse throws and ends in the Catch
                        ' below.
                        If CDbl(m_pGPValue.GetAsText) < 0 Then
                            pGPMessages.ReplaceError(intI, 2, pParam.DisplayName & " is not a valid double")
                        End If
                    End If
                End If
            Next
            Return pGPMessages
        Catch
            ' Err.Description is appended directly after the text, with no separator.
            pGPMessages.AddError(2, "Unexpected problems in Validate method" & Err.Description)
            Return pGPMessages
        End Try
    End Function
    ''' <summary>
    ''' Reads the parameters by index in the order ParameterInfo defines. It reports problems
    ''' through message or ErrorReporter, and stops early on any failed check.
    ''' </summary>
    Public Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Dim pSpatRef As ISpatialReference = Nothing
        Dim pEnvelope As IEnvelope = Nothing
        Dim dblSnap As Double
        Dim dblBuffer As Double

        Try
            ' From here on m_pParamArray holds the run's actual values, not the definitions.
            m_pParamArray = paramvalues 'Cache parameter values

            'Get Parameters
            Dim pParam As IGPParameter = m_pParamArray.Element(0)
            m_pGPValue = pParam.Value
            ' A value bound to a model variable is unpacked to its underlying value before its
            ' text is read. Each parameter read below repeats this step.
            If TypeOf m_pGPValue Is IGPVariable Then
                m_pGPValue = m_pGPUtilities.UnpackGPValue(m_pGPValue)
            End If
            Dim strOutFdLayer As String = m_pGPValue.GetAsText
            Dim pGPEnvMgr As IGeoProcessorSettings = envMgr

            'Enforce overwrite output
            If m_pGPUtilities.Exists(m_pGPValue) Then
                If pGPEnvMgr.OverwriteOutput Then
                    message.AddWarning(strOutFdLayer & " exist - overwriting ...")
                    m_pGPUtilities.Delete(m_pGPValue)
                Else
                    message.AddError(2, strOutFdLayer & " exist - overwrite flag is not set!")
                    Exit Sub
                End If
            End If

            pParam = m_pParamArray.Element(1)
            m_pGPValue = pParam.Value
            If TypeOf m_pGPValue Is IGPVariable Then
                m_pGPValue = m_pGPUtilities.UnpackGPValue(m_pGPValue)
            End If
            ' No coordinate system chosen means the grid is built with an unknown coordinate
            ' system.
            If m_pGPValue.IsEmpty Then
                pSpatRef = New UnknownCoordinateSystem
            Else
                Dim pGPSpatialReference As IGPSpatialReference
                pGPSpatialReference = m_pGPValue
                pSpatRef = pGPSpatialReference.SpatialReference
            End If

            pParam = m_pParamArray.Element(2)
            m_pGPValue = pParam.Value
            If TypeOf m_pGPValue Is IGPVariable Then
                m_pGPValue = m_pGPUtilities.UnpackGPValue(m_pGPValue)
            End If
            Dim strType As String = m_pGPValue.GetAsText
            ' Anything other than the two domain codes falls back to POLYGON. An empty value
            ' therefore also gives a polygon grid.
            If strType = "POLYGON" Or strType = "POINT" Then
            Else
                strType = "POLYGON" 'Default
            End If

            pParam = m_pParamArray.Element(4)
            m_pGPValue = pParam.Value
            If TypeOf m_pGPValue Is IGPVariable Then
                m_pGPValue = m_pGPUtilities.UnpackGPValue(m_pGPValue)
            End If
            ' An empty extent leaves pEnvelope as Nothing, and it is passed on that way.
            If Not m_pGPValue.IsEmpty Then
                Dim pGPEnvelope As IGPEnvelope
                pGPEnvelope = m_pGPValue
                pEnvelope = pGPEnvelope.Extent
            End If

            pParam = m_pParamArray.Element(5)
            m_pGPValue = pParam.Value
            If TypeOf m_pGPValue Is IGPVariable Then
                m_pGPValue = m_pGPUtilities.UnpackGPValue(m_pGPValue)
            End If
            ' Index 5 is required, so its text is parsed without an emptiness check. Unparseable
            ' text throws and is reported by the Catch.
            dblSnap = CDbl(m_pGPValue.GetAsText)

            pParam = m_pParamArray.Element(6)
            m_pGPValue = pParam.Value
            If TypeOf m_pGPValue Is IGPVariable Then
                m_pGPValue = m_pGPUtilities.UnpackGPValue(m_pGPValue)
            End If
            ' For example, a snap of 100 with the buffer left empty gives dblBuffer = 100.
            If Not m_pGPValue.IsEmpty Then
                dblBuffer = CDbl(m_pGPValue.GetAsText)
            Else
                dblBuffer = dblSnap
            End If

            'Integrity test
            If Not 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) = 10 Then
                Dim bolReturn3 As Boolean = ErrorReporter.ShowError("Unexpected error 148")
                Return
            End If

            ' A failed licence check also aborts through ErrorReporter.ShowError with the same error
            ' text.
            If Not LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) Then
                Dim bolReturn5 As Boolean = ErrorReporter.ShowError("Unexpected error 148")
                Return
            End If

            Dim strFailed As String = """ processing has failed. Operation aborted!"
            Dim strOutLyr As String = Me.DisplayName
            Dim pPrjLayer As IFeatureClass

            ' Progress is logged under the tool's display name, here "Grid Polygon Extents".
            MessageHelper.LogAction("Processing ", strOutLyr, True)

            ' Argument order matters: output path, extent (possibly Nothing), spatial reference,
            ' shape type, snap, buffer.
            pPrjLayer = GridExtentBuilder.CreateVectorGrid( _
                  strOutFdLayer, pEnvelope, pSpatRef, strType, _
                  dblSnap, dblBuffer)

            ' A Nothing result is treated as failure. An error is added, the abort is logged, and
            ' the status is reset to Ready.
            If pPrjLayer Is Nothing Then
                ' With the leading quote in strFailed this yields: "Grid Polygon Extents"
                ' processing has failed. Operation aborted!
                message.AddError(2, """" & strOutLyr & strFailed)
                MessageHelper.LogAction("Operation aborted - return to dialog ...", strOutLyr, True)
                Dim bolReturn2 As Boolean = MessageHelper.LogAction("Ready", "", False)
                Exit Sub
            End If

            Dim bolReturn As Boolean = MessageHelper.LogAction("Operation completed", strOutLyr, True)
            ' The status is reset to Ready after a success, just as after the failure above.
            MessageHelper.LogAction("Ready", "", False)
        Catch
            ' Any exception during parameter reading, deletion or grid creation ends here as a
            ' single error.
            message.AddError(2, "Unexpected problems in Execute method: " & Err.Description)
        End Try
    End Sub
#End Region

End Class
End Namespace
