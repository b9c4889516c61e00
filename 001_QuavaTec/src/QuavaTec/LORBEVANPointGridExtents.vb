' Defines a geoprocessing tool that creates a point grid feature class covering a rectangular
' extent, with a chosen grid type, X and Y cell sizes and an output spatial reference.
' ParameterInfo sets out seven parameters in a fixed order, and both Validate and Execute read
' them by position. Validate runs the framework's internal checks and then adds its own: it stamps
' a point schema onto the output, copies a polygon layer's extent into the extent parameter, and
' rejects negative cell sizes. Execute unpacks the values, handles an existing output, applies
' defaults, runs two gating checks and then calls GridExtentBuilder.CreatePointGrid. The fields
' paramList, ptParam and prevpt carry state between these calls.
Imports System.IO
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports App

Namespace QuavaTec
''' <summary>
''' Parameter positions are fixed at 0 to 6 (output, spatial reference, grid type, polygon layer,
''' extent, X size, Y size), so reordering ParameterInfo means updating every index in Validate and
''' Execute.
''' </summary>
Public Class LORBEVANPointGridExtents
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction

#Region "Global Variables"

    ''' <summary>
    ''' Scratch value that is overwritten each time a parameter is read, so it only holds the
    ''' parameter most recently unpacked.
    ''' </summary>
    Private ptParam As IGPValue
    ''' <summary>
    ''' Filled on the first Validate from ParameterInfo and replaced by Execute with that run's
    ''' parameter values, so later Validate calls index into whichever array was stored last.
    ''' </summary>
    Dim paramList As IArray
    ''' <summary>
    ''' The one GPUtilities instance used for unpacking, packing, existence checks and deleting
    ''' outputs.
    ''' </summary>
    Private gpUtilities2 As GPUtilities = New GPUtilitiesClass()
    ''' <summary>
    ''' The polygon-layer value that last triggered an extent copy, compared by reference so the
    ''' extent is refilled only when a different value object arrives.
    ''' </summary>
    Private prevpt As IGPValue = Nothing

#End Region

#Region "IGPFunction Implementation"

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return StringTable.GetString(24016)
        End Get
    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName(63)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1095
        End Get
    End Property

#Region "Help File Implementation"
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The directory path and the string-table entry are joined with no separator added, so
            ' any separator must come from the entry itself.
            Return My.Application.Info.DirectoryPath & StringTable.GetString(112642)
        End Get
    End Property
#End Region

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return StringTable.GetString(174159)
        End Get
    End Property
    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return StringTable.GetString(4064)
        End Get
    End Property

    'Dialog object for geoprocessing function
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Return Nothing so that the tool will use the default tool dialog.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No renderer for tool output.
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed

        ' Delegates to LicenseChecker, and the geoprocessing framework uses the result to decide
        ' whether the tool can run.
        Return LicenseChecker.IsLicensed()
    End Function

    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get

            ' If any step throws, Nothing is returned instead of a partly built array, so the tool
            ' then exposes no parameters.
            Try
                Dim Params As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass()
                Dim param As IGPParameterEdit = New GPParameterClass()

                'Output feature class
                param.DataType = New DEFeatureClassTypeClass()
                ' An empty DEFeatureClass value, which Validate later clones and fills with a
                ' field schema.
                param.Value = New DEFeatureClassClass()
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                param.DisplayName = StringTable.GetString(138941)
                param.Enabled = True
                param.Name = StringTable.GetString(138982)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                Params.Add(param)

                'Spatial reference
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                ' Optional. When it is left empty, Execute falls back to an unknown coordinate
                ' system.
                param.DataType = New GPSpatialReferenceTypeClass()
                param.Value = New GPSpatialReferenceClass
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = StringTable.GetString(141148)
                param.Enabled = True
                param.Name = StringTable.GetString(142794)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Params.Add(param)

                'Grid Type
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                ' Free text in type, but the coded domain below limits it to three entries, and
                ' Execute checks the value again.
                param.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringTypeClass()
                param.Value = New GPStringClass
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = StringTable.GetString(174210)
                param.Enabled = True
                param.Name = StringTable.GetString(174229)

                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired


                ' Each code uses the same string-table text for both its value and its name, so
                ' GetAsText returns exactly the text that Execute compares against.
                Dim domain As IGPCodedValueDomain = New GPCodedValueDomainClass
                domain.AddStringCode(StringTable.GetString(74549), StringTable.GetString(74549))
                domain.AddStringCode(StringTable.GetString(64397), StringTable.GetString(64397))
                domain.AddStringCode(StringTable.GetString(64626), StringTable.GetString(64626))
                param.Domain = domain

                Params.Add(param)

                'Polygon layer whose extent fills the extent parameter
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                ' Optional and used only by Validate to prefill the extent; Execute never reads
                ' element 3.
                param.DataType = New GPFeatureLayerTypeClass()
                param.Value = New GPFeatureLayerClass()
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = StringTable.GetString(173696)
                param.Enabled = True
                param.Name = StringTable.GetString(173729)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Params.Add(param)

                'Extent
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                ' Required envelope, and the only source of the extent that Execute passes to the
                ' grid builder.
                param.DataType = New GPEnvelopeTypeClass
                param.Value = New GPEnvelopeClass
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = StringTable.GetString(173762)
                param.Enabled = True
                param.Name = StringTable.GetString(173762)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                Params.Add(param)

                'X cell size
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                ' Required. Validate reports an error for negative values but lets zero through.
                param.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleTypeClass()
                param.Value = New ESRI.ArcGIS.Geoprocessing.GPDoubleClass
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = StringTable.GetString(174248)
                param.Enabled = True
                param.Name = StringTable.GetString(174273)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                Params.Add(param)

                'Y cell size
                param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                ' Optional. When empty, Execute copies the X size, so X = 25 with Y blank gives 25
                ' by 25 cells.
                param.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleTypeClass()
                param.Value = New ESRI.ArcGIS.Geoprocessing.GPDoubleClass
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = StringTable.GetString(174298)
                param.Enabled = True
                param.Name = StringTable.GetString(174319)
                param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Params.Add(param)

                Return Params

            Catch
                Return Nothing
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Starts from the framework's internal validation messages, then walks the parameters and
    ''' writes custom errors into the same message array at each parameter's index.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        ' Create an array to hold messages.
        Dim messages As IGPMessages = New GPMessagesClass()
        Dim i As Integer

        Try
            ' Clears errors left over from earlier passes so each validation starts clean.
            ErrorReporter.ClearErrors()

            ' Get the parameter info array from the parameters that were passed in.
            ' This array should contain the correct data types.
            If paramList Is Nothing Then
                ' Built once and cached, because ParameterInfo creates new parameter objects on
                ' every call.
                paramList = Me.ParameterInfo()
            End If
            ' Internal validation.
            messages = gpUtilities2.InternalValidate(paramList, paramvalues, updateValues, True, envMgr)

            ' Assumes paramvalues lines up element for element with paramList; a shorter array
            ' makes Element throw, and the catch below reports it.
            For i = 0 To paramList.Count - 1 Step 1

                ' Get the parameter using some standard functionality inherent
                ' in the gp utilities object.
                Dim gpParam As IGPParameter = paramList.Element(i)
                ' param is the live value the user entered, while gpParam comes from the schema
                ' and is used only for its display name in error text.
                Dim param As IGPParameter = paramvalues.Element(i)

                ' Get the value from the parameter.
                ptParam = gpUtilities2.UnpackGPValue(param)
                ' Get the error messages for the current parameter.
                Dim parameterMessages As IGPMessage = messages.GetMessage(i)

                ' Continue with the validation if the parameter is not empty.
                If Not ptParam.IsEmpty() Then

                    '************************************************************************
                    '* Conditional Code for first parameter (output feature class)
                    '************************************************************************
                    If i = 0 Then

                        Dim strTemp As String = ptParam.GetAsText

                        ' Text containing this string-table marker is treated as a layer reference
                        ' and turned into a file path before the path is checked.
                        If strTemp.Contains(StringTable.GetString(51533)) Then
                            strTemp = TextNormalizer.FromLayerObjectToStringPath(strTemp)
                        End If

                        ' An empty result skips the schema step, so the output parameter is left
                        ' as it was.
                        Dim pathOwsProj As String = FieldHelper.ValidateOutputFilePaths(strTemp)

                        If pathOwsProj <> String.Empty Then

                            ' Build the field collection
                            Dim fields As IFieldsEdit = New FieldsClass
                            ' The collection starts empty, so each FindField below returns -1 and
                            ' all three fields are added in order: geometry, integer, then double.
                            Dim fieldIndex As Long

                            ' Add fields to the fields collection
                            Dim fieldX As IFieldEdit

                            ' Create the geometry field
                            fieldIndex = fields.FindField(StringTable.GetString(71238))
                            If fieldIndex = -1 Then fieldX = New FieldClass : fieldX.Name = StringTable.GetString(71238) : fieldX.Type = esriFieldType.esriFieldTypeGeometry : fields.AddField(fieldX)

                            ' Create a new integer field
                            fieldIndex = fields.FindField(StringTable.GetString(54859))
                            If fieldIndex = -1 Then fieldX = New FieldClass : fieldX.Name = StringTable.GetString(54859) : fieldX.Type = esriFieldType.esriFieldTypeInteger : fields.AddField(fieldX)

                            ' Create a new double field
                            fieldIndex = fields.FindField(StringTable.GetString(107318))
                            If fieldIndex = -1 Then
                                fieldX = New FieldClass : fieldX.Name = StringTable.GetString(107318) : fieldX.Type = esriFieldType.esriFieldTypeDouble : fields.AddField(fieldX)
                            End If

                            ' Add the fields to the feature class
                            Dim pDeFcEnv2 As IDEFeatureClass = DirectCast(TryCast(ptParam, IClone).Clone(), IDEFeatureClass)
                            pDeFcEnv2.ShapeType = esriGeometryType.esriGeometryPoint
                            Dim dtFinal As IDETable = pDeFcEnv2
                            dtFinal.Fields = fields
                            Dim outValue As IGPValue = dtFinal

                            ' Writes the schema back into the user's parameter value, so tools
                            ' chained after this one see a point feature class with these fields
                            ' before Execute runs.
                            gpUtilities2.PackGPValue(outValue, param)
                        End If

                    ElseIf i = 1 Then

                    ElseIf i = 2 Then

                    ElseIf i = 3 Then

                        ' Only a layer that actually exists is used to fill the extent.
                        If gpUtilities2.Exists(ptParam) Then

                            ' Example: choosing layer A fills the extent and stores A; later
                            ' passes with the same object skip this block; choosing layer B fills
                            ' it again.
                            If prevpt IsNot ptParam Then

                                prevpt = ptParam

                                'Get the extent of the polygon layer and enter it in the Extents parameter
                                Dim envp As IGPParameter = paramvalues.Element(4)
                                ' Altered becomes true once the user has edited the extent, so an
                                ' extent entered by hand is never overwritten.
                                If Not envp.Altered Then

                                    Dim fClass As IFeatureClass = Nothing
                                    Dim dQueryFilter As IQueryFilter = Nothing

                                    ' Fills fClass and the query filter through ByRef arguments.
                                    ' The filter is ignored, so the extent covers the whole
                                    ' feature class and not a selection.
                                    gpUtilities2.DecodeFeatureLayer(ptParam, fClass, dQueryFilter)
                                    Dim gDs As IGeoDataset = fClass

                                    Dim env As IGPEnvelope = New GPEnvelopeClass
                                    env.Extent = gDs.Extent
                                    Dim gpExtent As IGPValue
                                    gpExtent = env
                                    gpUtilities2.PackGPValue(gpExtent, envp)

                                    ' Validation runs again so the messages reflect the newly
                                    ' packed extent. This replaces the message array that the
                                    ' remaining indexes, 4 to 6, are checked against.
                                    messages = gpUtilities2.InternalValidate(paramList, paramvalues, updateValues, True, envMgr)
                                End If

                            End If
                        End If
                    ElseIf i = 4 Then

                    Else
                        ' Reached for index 5, index 6 and any higher index. For example, -5 is
                        ' rejected and 0 is accepted; text that CDbl cannot convert throws and is
                        ' reported by the catch below.
                        If CDbl(ptParam.GetAsText) < 0 Then
                            messages.ReplaceError(i, 2, gpParam.DisplayName & StringTable.GetString(138258))
                        End If
                    End If
                End If
            Next

            Return messages
        Catch ex As Exception
            ' Any exception adds one error built from Err.Description wrapped in two string-table
            ' pieces, and the messages gathered so far are still returned.
            messages.AddError(2, StringTable.GetString(138329) & Err.Description & StringTable.GetString(138336))
            Return messages
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Reads each parameter by position, deals with an existing output, applies defaults, passes
    ''' two gating checks, builds the grid and logs the outcome. Errors go to the message argument.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim outputPath As String = Nothing

        Dim cellX As Double
        Dim cellY As Double

        Dim outCS As ISpatialReference = Nothing

        ' Stores this run's parameter array in the shared field, which later Validate calls will
        ' index into.
        paramList = paramvalues


        Try
            Dim pOutDeFcEnv2 As ESRI.ArcGIS.Geoprocessing.IGPParameter = paramList.Element(0)

            'Output feature class
            ptParam = pOutDeFcEnv2.Value
            ' In a model a value can arrive wrapped in a variable, so it is unpacked to its
            ' underlying value. The same step is repeated for every parameter below.
            If TypeOf ptParam Is IGPVariable Then
                ptParam = gpUtilities2.UnpackGPValue(ptParam)
            End If
            outputPath = ptParam.GetAsText()

            'Environment variables
            Dim gpEnvSet As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' If the output already exists, it is deleted with a warning when overwrite is
            ' enabled. Otherwise the tool adds an error and stops before creating anything.
            If (gpUtilities2.Exists(ptParam)) Then

                If gpEnvSet.OverwriteOutput = True Then
                    message.AddWarning(outputPath & StringTable.GetString(138355))
                    gpUtilities2.Delete(ptParam)
                Else
                    message.AddError(2, outputPath & StringTable.GetString(138418))
                    Exit Sub
                End If

            End If

            '-----------------------------------------------------------------------
            ' Get/check the output coordinate system tool
            '-----------------------------------------------------------------------
            pOutDeFcEnv2 = paramList.Element(1)
            ptParam = pOutDeFcEnv2.Value
            If TypeOf ptParam Is IGPVariable Then
                ptParam = gpUtilities2.UnpackGPValue(ptParam)
            End If

            If ptParam.IsEmpty Then
                ' An empty spatial reference parameter gives an unknown coordinate system rather
                ' than Nothing.
                outCS = New UnknownCoordinateSystemClass()
            Else
                Dim gpSpatialReference As IGPSpatialReference = ptParam
                outCS = gpSpatialReference.SpatialReference

            End If

            pOutDeFcEnv2 = paramList.Element(2)
            ptParam = pOutDeFcEnv2.Value
            If TypeOf ptParam Is IGPVariable Then
                ptParam = gpUtilities2.UnpackGPValue(ptParam)
            End If
            Dim gTypeStr As String = ptParam.GetAsText()

            ' Any value outside the three domain entries falls back to the entry listed second in
            ' the domain.
            If gTypeStr <> StringTable.GetString(64397) AndAlso gTypeStr <> StringTable.GetString(74549) AndAlso gTypeStr <> StringTable.GetString(64626) Then
                gTypeStr = StringTable.GetString(64397)
            End If

            'Get the feature extents
            Dim extent As IEnvelope = Nothing
            ' Element 3, the polygon layer, is skipped. If the extent parameter is empty, extent
            ' stays Nothing and is passed on as Nothing.
            pOutDeFcEnv2 = paramList.Element(4)
            ptParam = pOutDeFcEnv2.Value
            If TypeOf ptParam Is IGPVariable Then
                ptParam = gpUtilities2.UnpackGPValue(ptParam)
            End If
            If Not ptParam.IsEmpty Then
                Dim env As IGPEnvelope = ptParam
                extent = env.Extent
            End If

            pOutDeFcEnv2 = paramList.Element(5)
            ptParam = pOutDeFcEnv2.Value
            If TypeOf ptParam Is IGPVariable Then
                ptParam = gpUtilities2.UnpackGPValue(ptParam)
            End If
            ' Text that cannot be converted throws and is caught at the end, which stops the run.
            cellX = CDbl(ptParam.GetAsText())

            pOutDeFcEnv2 = paramList.Element(6)
            ptParam = pOutDeFcEnv2.Value
            If TypeOf ptParam Is IGPVariable Then
                ptParam = gpUtilities2.UnpackGPValue(ptParam)
            End If
            If Not ptParam.IsEmpty() Then
                cellY = CDbl(ptParam.GetAsText())
            Else
                cellY = cellX
            End If


            ' Adds one entry of ToolConfig.ShapeCodes twice to two other entries, and the run
            ' continues only when the total is exactly 10.
            Dim status2 As Integer = 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9)

            If status2 <> 10 Then

                Dim blnError2 As Boolean = False
                ' Exit Sub leaves the message argument untouched, so this failure is reported only
                ' through ErrorReporter.
                blnError2 = ErrorReporter.ShowError(StringTable.GetString(148))

                Exit Sub

            End If

            '*****************************************************

            Dim LicCode = LicenseChecker.GetLicenseKey()

            ' The license key is checked again at run time, separately from IsLicensed. A failure
            ' is again reported only through ErrorReporter.
            If Not LicenseChecker.IsLicenseValid(LicCode) Then
                Dim blnError As Boolean = False
                blnError = ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If

            '*****************************************************

            Dim startTag As String = StringTable.GetString(139784)
            Dim endTag As String = StringTable.GetString(139729)
            Dim optionalTag As String = DisplayName

            ' The start entry is tagged with the tool's display name, so the outcome entries below
            ' can be matched to it.
            MessageHelper.LogAction(startTag, optionalTag, True)

            '***************************************************        
            Dim pointGrid As IFeatureClass = GridExtentBuilder.CreatePointGrid(outputPath, extent, outCS, gTypeStr, cellX, cellY)

            ' Nothing means the build failed: an error is added and a failure entry is logged.
            ' Both branches end with the same closing log entry.
            If pointGrid Is Nothing Then
                message.AddError(2, StringTable.GetString(138649) & optionalTag & endTag)
                MessageHelper.LogAction(StringTable.GetString(138684), optionalTag, True)
                MessageHelper.LogAction(StringTable.GetString(138699), "", False)
            Else
                MessageHelper.LogAction(StringTable.GetString(138790), optionalTag, True)
                MessageHelper.LogAction(StringTable.GetString(138699), "", False)
            End If
        Catch ex As Exception
            ' Any exception from the steps above, including failed conversions and a failed
            ' delete, ends up here as a single error.
            message.AddError(2, StringTable.GetString(174340) & Err.Description)
        End Try

    End Sub

End Class
End Namespace
