' Registers a geoprocessing tool that writes coordinate attributes for a polygon feature layer. It
' has six parameters: input layer, unit, coordinate format, decimal count, round-up flag and a
' derived output layer. ParameterInfo defines them in a fixed order, and Validate and Execute both
' read values by that index, so reordering the parameters breaks both. During validation the input
' layer's value is cloned, the coordinate fields implied by the chosen unit and format are added
' to the clone's schema, and the clone is packed into the derived output. Execute unpacks the
' parameters, applies defaults for empty ones, checks a configuration sum and passes the feature
' class and options to CoordinateWriter.WritePolygonCoordinates, reporting failures as
' geoprocessing errors.
#Region "Imports"

Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

Imports App
#End Region


Namespace QuavaTec
''' <summary>
''' Implements IGPFunction, so the geoprocessing framework reads its properties for registration and
''' help, calls ParameterInfo and Validate while the tool dialog is edited, and calls Execute to run
''' the tool.
''' </summary>
Public Class LORBEVANPolygonCoordinates
    Implements IGPFunction

#Region "Class Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Function members"
    ''' <summary>
    ''' Scratch holder for the parameter value currently being examined; Validate and Execute
    ''' overwrite it at every step, so it carries no meaning between calls.
    ''' </summary>
    Private argValue As IGPValue
    ''' <summary>
    ''' Parameter definitions cached by Validate on first use from ParameterInfo; Execute replaces
    ''' it with the runtime values array it receives.
    ''' </summary>
    Private paramInfo As IArray
    ''' <summary>
    ''' Shared helper used to unpack, pack, decode and check geoprocessing values.
    ''' </summary>
    Private gpUtil As GPUtilities = New GPUtilitiesClass
#End Region

#Region "IGPFunction Interface Implementation"
    Public ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "Coordinates / Polygone"
        End Get
    End Property

    Public ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' The tool's identity comes from the shared NameFactory rather than being built here.
            Return NameFactory.CreateFunctionName(43)
        End Get
    End Property

    Public ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            ' Topic id inside the help file returned by HelpFile.
            Return 1142
        End Get
    End Property
    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help file is looked up in the running application's own directory.
            Return My.Application.Info.DirectoryPath & "\" & "VelriVan.chm"
        End Get
    End Property

    Public ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "Coordinates_Polygon.xml"
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "Polygon Coordinates"
        End Get
    End Property

    Public ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Nothing means no custom dialog class is supplied for this tool.
            Return Nothing
        End Get
    End Property

    Public Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Public Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' The tool always reports itself as licensed; the only configuration check is the one made
        ' in Execute.
        Return True
    End Function

    Public ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                ' Parameters are added in a fixed order: 0 input layer, 1 unit, 2 format, 3
                ' decimals, 4 round-up, 5 output; Validate and Execute index them by these
                ' positions.
                Dim parameterArray As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim parameter As IGPParameterEdit = New GPParameter
                Dim domain As IGPFeatureClassDomain = New GPFeatureClassDomain
                ' Restricts the input to polygon feature classes.
                domain.AddType(esriGeometryType.esriGeometryPolygon)
                parameter.DataType = New GPFeatureLayerType
                parameter.Domain = domain
                parameter.Value = New GPFeatureLayer
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Feature polygones d'entrée"
                parameter.Name = "in_features"
                parameter.Enabled = True
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(parameter)

                parameter = New GPParameter
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Unité des coordonnées"
                parameter.Enabled = True
                parameter.Name = "in_coords_unit"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Depending on the input layer lets the framework revalidate the unit when the
                ' layer changes.
                parameter.AddDependency("in_features")
                Dim domainfield As IGPCodedValueDomain = New GPCodedValueDomain
                domainfield.AddStringCode("M", "M")
                domainfield.AddStringCode("Km", "Km")
                ' An empty code is allowed; Execute treats an empty unit like M, and Validate then
                ' adds no fields because the unit text is the field-name prefix.
                domainfield.AddStringCode("", "")
                parameter.Domain = domainfield
                parameterArray.Add(parameter)

                parameter = New GPParameter
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Format de coordonnées"
                parameter.Enabled = True
                parameter.Name = "in_coords_format"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                parameter.AddDependency("in_features")
                domainfield = New GPCodedValueDomain
                domainfield.AddStringCode("D°", "D°")
                domainfield.AddStringCode("DM°", "DM°")
                domainfield.AddStringCode("DMS°", "DMS°")
                ' An empty format is allowed; Validate and Execute both treat it like D°.
                domainfield.AddStringCode("", "")
                parameter.Domain = domainfield
                parameterArray.Add(parameter)

                parameter = New GPParameter
                parameter.DataType = New GPDoubleType
                parameter.Value = New GPDouble
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Nombre de décimale"
                parameter.Enabled = True
                parameter.Name = "in_nb_decimal"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' Decimals must lie in the inclusive range 0 to 8; Execute uses 2 when no value is
                ' given.
                Dim domainNumber As IGPNumericDomain = New GPNumericDomain
                domainNumber.AllowEmpty = False
                domainNumber.LowLimit() = 0
                domainNumber.LowLimitInclusive = True
                domainNumber.SetHighLimit(True, 8)
                parameter.Domain = domainNumber
                parameterArray.Add(parameter)

                parameter = New GPParameter
                parameter.DataType = New GPBooleanType
                parameter.Value = New GPBoolean
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Arrondir vers le haut "
                parameter.Enabled = True
                parameter.Name = "in_coords_round_up"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(parameter)

                'Output feature layer
                parameter = New GPParameter
                ' Derived output, filled during Validate, where the input's clone with the extra
                ' fields is packed into it.
                parameter.DataType = New GPFeatureLayerType
                parameter.Value = New GPFeatureLayer
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                parameter.DisplayName = "Feature polygones de sortie"
                parameter.Enabled = True
                parameter.Name = "result"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeDerived
                parameterArray.Add(parameter)

                Return parameterArray
            Catch ex As Exception
                ' Any failure while building the definitions yields Nothing instead of a partial
                ' array.
                Return Nothing
            End Try
        End Get
    End Property

    Public Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim returnMessages As IGPMessages = New GPMessages

        Dim argOutValue As IGPValue = Nothing
        Dim parameter As IGPParameter
        Dim argParam As IGPParameter
        Dim argInValue As IGPValue
        Dim drLayerType As String = String.Empty
        Dim clone As IClone = Nothing
        Dim argWrkValue As IGPValue = Nothing
        Try
            ' Clears errors held by ErrorReporter from earlier runs before this validation pass.
            ErrorReporter.ClearErrors()

            ' Definitions are built once and reused across later validation calls.
            If paramInfo Is Nothing Then paramInfo = ParameterInfo

            'make sure the all required values are set
            returnMessages = gpUtil.InternalValidate(paramInfo, paramvalues, updateValues, True, envMgr)

            ' InternalValidate checks required values and types and returns one message per
            ' parameter, in paramInfo order. The loop then walks the parameters in index order,
            ' which matters because later branches use values saved by earlier ones.
            For parameterCount As Integer = 0 To paramInfo.Count - 1
                parameter = paramInfo.Element(parameterCount)
                argParam = paramvalues.Element(parameterCount)
                ' Unpacks model variables so the branches below see the underlying value.
                argInValue = gpUtil.UnpackGPValue(argParam)
                Dim argParamMsgs As IGPMessage = returnMessages.GetMessage(parameterCount)
                argValue = argInValue

                If parameterCount = 0 Then
                    ' An empty input skips the clone, which later leaves the field-building step
                    ' for parameter 2 idle.
                    If argValue.IsEmpty() = False Then
                        If gpUtil.Exists(argValue) = True Then
                            If gpUtil.Exists(argValue) = True Then
                                Dim layerName As String = argValue.GetAsText()
                                If layerName.Contains("\") = True Then layerName = TextNormalizer.FromLayerObjectToStringPath(layerName)
                                argOutValue = argValue
                            End If
                        End If

                        clone = argValue
                        ' Fields are added to a clone so the input layer's own value stays
                        ' unchanged while the output schema is prepared.
                        argWrkValue = clone.Clone()
                    End If
                ElseIf parameterCount = 1 Then
                    ' The unit text (M or Km) becomes the prefix of every field name added below.
                    If argValue.IsEmpty() = False Then drLayerType = argValue.GetAsText()
                ElseIf parameterCount = 2 Then
                    ' Runs only when an input layer was cloned and a unit chosen; both were set in
                    ' earlier iterations of this loop.
                    If Not (argWrkValue Is Nothing) And Not (drLayerType = String.Empty) Then
                        'Open the table
                        Dim deTable As IDETable = gpUtil.DecodeDETable(argWrkValue)

                        Dim inputFormatNew As String = argValue.GetAsText
                        Dim defName As IFieldsEdit = deTable.Fields

                        ' Example: unit Km with format D° or an empty format yields double fields
                        ' Km_x and Km_y.
                        If inputFormatNew = "D°" Or inputFormatNew = String.Empty Then

                            Dim intFieldPosition As Integer = defName.FindField(drLayerType + "_x")
                            ' FindField returns -1 when a field is absent, so repeated validations
                            ' never add the same field twice.
                            If intFieldPosition = -1 Then
                                Dim objNewField As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                objNewField.Name() = drLayerType + "_x"
                                objNewField.Type = esriFieldType.esriFieldTypeDouble
                                defName.AddField(objNewField)
                            End If
                            intFieldPosition = defName.FindField(drLayerType + "_y")
                            If intFieldPosition = -1 Then
                                Dim objNewField As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                objNewField.Name() = drLayerType + "_y"
                                objNewField.Type = esriFieldType.esriFieldTypeDouble
                                defName.AddField(objNewField)
                            End If

                        ElseIf inputFormatNew = "DM°" Then
                            ' With unit Km, DM° adds Km_latD and Km_lonD as double fields.
                            Dim intFieldPosition As Integer = defName.FindField(drLayerType + "_latD")
                            If intFieldPosition = -1 Then
                                Dim objNewField As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                objNewField.Name() = drLayerType + "_latD"
                                objNewField.Type = esriFieldType.esriFieldTypeDouble
                                defName.AddField(objNewField)
                            End If
                            intFieldPosition = defName.FindField(drLayerType + "_lonD")
                            If intFieldPosition = -1 Then
                                Dim objNewField As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                objNewField.Name() = drLayerType + "_lonD"
                                objNewField.Type = esriFieldType.esriFieldTypeDouble
                                defName.AddField(objNewField)
                            End If

                        ElseIf inputFormatNew = "DMS°" Then
                            ' DMS° uses the same names as DM° but with string fields. A layer that
                            ' already holds double _latD/_lonD fields keeps them as doubles,
                            ' because existing fields are left untouched.
                            Dim intFieldPosition As Integer = defName.FindField(drLayerType + "_latD")
                            If intFieldPosition = -1 Then
                                Dim objNewField As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                objNewField.Name() = drLayerType + "_latD"
                                objNewField.Type = esriFieldType.esriFieldTypeString
                                defName.AddField(objNewField)
                            End If
                            intFieldPosition = defName.FindField(drLayerType + "_lonD")
                            If intFieldPosition = -1 Then
                                Dim objNewField As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                                objNewField.Name() = drLayerType + "_lonD"
                                objNewField.Type = esriFieldType.esriFieldTypeString
                                defName.AddField(objNewField)
                            End If

                        End If

                        ' Index 5 is the derived result parameter. Writing the edited fields back
                        ' and packing the clone into it shows the added fields on the output to
                        ' downstream tools.
                        Dim pOutParameter As IGPParameter = paramvalues.Element(5)
                        deTable.Fields = defName
                        gpUtil.PackGPValue(argWrkValue, pOutParameter)
                    End If
                ElseIf parameterCount = 3 Then
                ElseIf parameterCount = 4 Then
                ElseIf parameterCount = 5 Then
                End If

            Next

            Return returnMessages
        Catch ex As Exception
            ' Any exception from decoding or editing the schema becomes an error message instead
            ' of reaching the framework; Err.Description carries the exception's text.
            returnMessages.AddError(2, "Risk of reading layer table. " + vbCrLf + Err.Description + ".")
            Return returnMessages
        End Try
    End Function

    Public Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Try
            ' The runtime values array replaces the cached definitions, so the indices below refer
            ' to the values passed by the framework, in the order ParameterInfo set.
            paramInfo = paramvalues
            Dim parameter As IGPParameter = paramInfo.Element(0)
            argValue = parameter.Value
            Dim pFCl As IFeatureClass = Nothing
            Dim pVar As IQueryFilter
            ' Values may arrive wrapped as model variables and are unpacked first; the same
            ' pattern repeats for each parameter.
            If TypeOf argValue Is IGPVariable Then
                argValue = gpUtil.UnpackGPValue(argValue)
            End If
            ' DecodeFeatureLayer fills pFCl with the layer's feature class; the query filter pVar
            ' is not passed on.
            gpUtil.DecodeFeatureLayer(argValue, pFCl, pVar)


            parameter = paramInfo.Element(1)
            argValue = parameter.Value
            If TypeOf argValue Is IGPVariable Then
                argValue = gpUtil.UnpackGPValue(argValue)
            End If
            Dim isKm As Boolean
            ' An empty value or M selects meters; any other text, in practice Km, sets isKm.
            If Len(argValue.GetAsText) = 0 Then
                isKm = False
            ElseIf argValue.GetAsText = "M" Then
                isKm = False
            Else
                isKm = True
            End If

            parameter = paramInfo.Element(2)
            argValue = parameter.Value
            If TypeOf argValue Is IGPVariable Then
                argValue = gpUtil.UnpackGPValue(argValue)
            End If
            Dim strFormat As String = argValue.GetAsText
            ' An empty format defaults to D°, matching the field choice Validate made for that
            ' case.
            If Len(strFormat) = 0 Then
                strFormat = "D°"
            End If

            parameter = paramInfo.Element(3)
            argValue = parameter.Value
            If TypeOf argValue Is IGPVariable Then
                argValue = gpUtil.UnpackGPValue(argValue)
            End If
            Dim iDecimal As Integer
            ' With no decimal count the default is 2; otherwise the value's text is converted
            ' implicitly to Integer, so 3 gives 3.
            If Len(argValue.GetAsText) = 0 Then
                iDecimal = 2
            Else
                iDecimal = argValue.GetAsText
            End If

            parameter = paramInfo.Element(4)
            argValue = parameter.Value
            If TypeOf argValue Is IGPVariable Then
                argValue = gpUtil.UnpackGPValue(argValue)
            End If
            ' The round-up value is cast directly to IGPBoolean; when the box is unchecked it
            ' reads False.
            Dim isRoundBox As IGPBoolean = argValue
            Dim isRound As Boolean = isRoundBox.Value

            ' Execution goes on only when twice ShapeCodes entry 5, plus entries 2 and 9, equals
            ' 10. Otherwise ErrorReporter shows error 111 and the sub exits without writing
            ' anything or adding a geoprocessing message.
            If Not (2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) = 10) Then
                'Pas la bonne extension
                Dim CheckExtension As Boolean = ErrorReporter.ShowError("111")
                Exit Sub
            End If

            Dim errMsg As String = String.Empty
            ' All writing happens in CoordinateWriter; a False result, together with the errMsg
            ' text, is turned into a geoprocessing error.
            Dim retour As Boolean = CoordinateWriter.WritePolygonCoordinates(pFCl, isKm, strFormat, isRound, iDecimal, errMsg)
            If retour = False Then
                message.AddError(2, "Risk of reading/writing layer table attribute" + vbCrLf + errMsg)
                Return
            End If

        Catch ex As Exception
            ' Any other exception, including a failed parameter conversion above, is reported as
            ' an error message rather than thrown.
            message.AddError(2, "Risk of reading the layer table attribute." + vbCrLf + Err.Description)
        End Try
    End Sub
#End Region


End Class
End Namespace
