' Copies an input feature layer to a new feature class, letting the user rename chosen fields and
' set their length (or precision) and scale, as an ArcGIS geoprocessing tool. ParameterInfo fixes
' three parameters by position: the input layer, the output feature class, and an optional
' four-column table of field, new name, length and scale. Validate runs the framework's internal
' checks, then builds a schema preview for the output and checks each table row, filling in blank
' cells and removing rows it cannot use. Execute reads the same three parameters and builds a map
' of each field's properties. It overlays the table's rows, repeats the name-conflict and license
' checks, and hands the map to FieldHelper.CopyWithRedefinedFields. The gpValue and
' listParameterInfo fields are shared scratch state between these methods.
Imports System
Imports System.Runtime.InteropServices
Imports System.Configuration.Install
Imports System.Collections.Generic
Imports System.Data.OleDb

Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Catalog

Imports App


Namespace QuavaTec
Public Class LORBEVANRedefineFields
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction

    ''' <summary>
    ''' Scratch value reused by index: in Validate it holds the current parameter's unpacked value,
    ''' so the output branch reads it as the output feature class and the table branch reads it as
    ''' the fields table. Execute overwrites it for each of its three parameters in turn.
    ''' </summary>
    Dim gpValue As IGPValue
    ''' <summary>
    ''' Validate fills this from ParameterInfo only when it is still Nothing. Execute replaces it
    ''' with the run's parameter values, so a later Validate on the same instance iterates those
    ''' instead.
    ''' </summary>
    Dim listParameterInfo As IArray
    Dim gpUtils As GPUtilities = New GPUtilities


    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return StringTable.GetString(49793)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName(131)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1109
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The directory and the string-table suffix are joined by plain concatenation, with no
            ' separator added between them.
            Return My.Application.Info.DirectoryPath & StringTable.GetString(112642)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return StringTable.GetString(153128)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return StringTable.GetString(7098)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' No custom dialog class is supplied for the tool.
            IGPFunction_DialogCLSID = Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        IGPFunction_GetRenderer = Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LicenseChecker.IsLicensed()
    End Function

    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' This UID becomes the ControlCLSID of the fields table parameter further down.
            Dim controlUID As UID = New UID
            Try


                controlUID.Value = StringTable.GetString(142939)
                ' The order of the Add calls fixes the parameter indexes that Validate and Execute
                ' rely on: 0 is the input layer, 1 the output feature class and 2 the fields
                ' table.
                Dim pParamArray As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim pParam As IGPParameterEdit

                'Input layer
                pParam = New GPParameterClass
                pParam.DataType = New GPFeatureLayerType
                pParam.Value = New GPFeatureLayer
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = StringTable.GetString(138887)
                ' The fields table declares its dependency by this same string, so the two must
                ' stay equal for the table to be tied to the input layer.
                pParam.Name = StringTable.GetString(138914)
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam)

                'Output layer
                pParam = New GPParameterClass
                ' The output is a DEFeatureClass value, so Validate can set its shape type and
                ' fields as a preview of the schema to be created.
                pParam.DataType = New DEFeatureClassType
                pParam.Value = New DEFeatureClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = StringTable.GetString(138941)
                pParam.Name = StringTable.GetString(138982)
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam)

                'Fields Array
                pParam = New GPParameterClass


                ' The composite domain holds one entry per table column, in column order: allowed
                ' field types for column 0, none for the new-name column, and the same numeric
                ' range for both length and scale.
                Dim gpDomainComposite As IGPCompositeDomain
                Dim dt1, dt2, dt3, dt4 As IGPDataType
                Dim gpDomainText As IGPFieldDomain
                Dim gpDomainNumeric As IGPNumericDomain
                Dim valueTableType As IGPValueTableType
                Dim valueTable As IGPValueTable

                Dim dt2UID As New esriSystem.UID
                dt2UID.Value = StringTable.GetString(137257)

                'field domain for the allowed field types
                gpDomainText = New GPFieldDomain
                ' Only fields of these types can be picked in the first column of the table.
                gpDomainText.AddType(esriFieldType.esriFieldTypeDouble)
                gpDomainText.AddType(esriFieldType.esriFieldTypeInteger)
                gpDomainText.AddType(esriFieldType.esriFieldTypeSingle)
                gpDomainText.AddType(esriFieldType.esriFieldTypeString)
                gpDomainText.AddType(esriFieldType.esriFieldTypeSmallInteger)
                gpDomainText.AddType(esriFieldType.esriFieldTypeString)

                'numeric domain for precision and scale
                gpDomainNumeric = New GPNumericDomain
                ' Both limits are inclusive, so 0 and 100 pass and 101 fails.
                gpDomainNumeric.AllowEmpty = False
                gpDomainNumeric.LowLimit = 0
                gpDomainNumeric.LowLimitInclusive = True
                gpDomainNumeric.SetHighLimit(True, 100)

                gpDomainComposite = New GPCompositeDomain
                gpDomainComposite.AddDomain(gpDomainText)
                ' The Nothing entry keeps the domains aligned with the columns, leaving the
                ' new-name column without a domain.
                gpDomainComposite.AddDomain(Nothing)
                gpDomainComposite.AddDomain(gpDomainNumeric)
                gpDomainComposite.AddDomain(gpDomainNumeric)


                'value table type

                valueTableType = New GPValueTableType


                ' The columns are 0 field, 1 new name, 2 length and 3 scale. Validate and Execute
                ' read cells by these indexes, so inserting a column here shifts every GetValue
                ' and SetValue call.
                dt1 = New FieldType
                valueTableType.AddDataType(dt1, StringTable.GetString(153175), 10, dt2UID)

                dt2 = New GPStringType
                valueTableType.AddDataType(dt2, StringTable.GetString(153184), 10, dt2UID)

                dt3 = New GPLongType
                valueTableType.AddDataType(dt3, StringTable.GetString(153201), 10, dt2UID)

                dt4 = New GPLongType
                valueTableType.AddDataType(dt4, StringTable.GetString(84618), 10, dt2UID)

                pParam.DataType = valueTableType

                ' The empty value table is given the same four types in the same order, so its
                ' columns match the declared table type.
                valueTable = New GPValueTable
                valueTable.AddDataType(dt1)
                valueTable.AddDataType(dt2)
                valueTable.AddDataType(dt3)
                valueTable.AddDataType(dt4)

                pParam.Value = valueTable
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = StringTable.GetString(153234)


                pParam.Enabled = True
                pParam.AddDependency(StringTable.GetString(138914))
                pParam.Name = StringTable.GetString(153271)
                ' With no rows, every field keeps its own name, length and scale in the map
                ' Execute passes to CopyWithRedefinedFields.
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParam.ControlCLSID = controlUID
                pParam.Domain = gpDomainComposite

                pParamArray.Add(pParam)

                ParameterInfo = pParamArray
            Catch
                ' Any failure while building the parameters yields Nothing instead of an
                ' exception.
                ParameterInfo = Nothing
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Walks the parameters by index and handles each non-empty one. Index 1 packs a preview
    ''' feature class back into the output parameter. Index 2 checks the table row by row, filling,
    ''' zeroing or removing cells in place. Errors replace the message at the parameter's own index.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim fc As IFeatureClass = Nothing
        Dim messages As IGPMessages = New GPMessages

        ' Reserved output names: a new name whose upper-cased form is in this list is rejected.
        ' Execute builds the same list, and its last entry is also the name of the integer field
        ' added to the preview.
        Dim listAdvancedOptions As New List(Of String)
        listAdvancedOptions.Add(StringTable.GetString(54016))
        listAdvancedOptions.Add(StringTable.GetString(54009))
        listAdvancedOptions.Add(StringTable.GetString(153308))
        listAdvancedOptions.Add(StringTable.GetString(153319))
        listAdvancedOptions.Add(StringTable.GetString(54859))

        Try
            ErrorReporter.ClearErrors()

            ' Internal validation
            If listParameterInfo Is Nothing Then listParameterInfo = ParameterInfo

            ' InternalValidate returns one message per parameter in parameter order, which is why
            ' GetMessage(i) and ReplaceError(i, ...) line up with the loop index.
            messages = gpUtils.InternalValidate(listParameterInfo, paramvalues, updateValues, True, envMgr)

            Dim i As Integer
            For i = 0 To listParameterInfo.Count - 1
                Dim myParameter As IGPParameter = listParameterInfo.Element(i)
                Dim tempParameter As IGPParameter = paramvalues.Element(i)
                gpValue = gpUtils.UnpackGPValue(tempParameter)
                Dim myMessage As IGPMessage = messages.GetMessage(i)


                ' Empty parameters are skipped. With no output chosen, no preview is built, and
                ' with no table rows, no row checks run.
                If Not gpValue.IsEmpty Then

                    If i = 0 Then
                        If gpUtils.Exists(gpValue) Then
                            Dim tempPath As String = gpValue.GetAsText
                            If tempPath.Contains(StringTable.GetString(51533)) Then tempPath = TextNormalizer.FromLayerObjectToStringPath(tempPath)
                        End If
                    Else
                        If i = 1 Then
                            'check fields

                            Dim outputPath As String = gpValue.GetAsText()
                            ' Text containing the string-table marker is turned into a plain path
                            ' before its kind is looked up.
                            If outputPath.Contains(StringTable.GetString(51533)) Then
                                outputPath = TextNormalizer.FromLayerObjectToStringPath(outputPath)
                            End If

                            ' ValidateOutputFilePaths sorts the output path into a kind. An empty result skips the
                            ' schema update, and an unknown kind raises an error on the output
                            ' parameter.
                            Dim outputKind As String = FieldHelper.ValidateOutputFilePaths(outputPath)

                            If outputKind <> String.Empty Then
                                Dim inputParam As IGPParameter = paramvalues.Element(0)
                                Dim inputValue As IGPValue = gpUtils.UnpackGPValue(inputParam)
                                Dim FCLayer As IDETable = gpUtils.DecodeDETable(inputValue)
                                ' If the input cannot be decoded as a table, Exit For leaves the
                                ' parameter loop, so the remaining parameters get no custom checks
                                ' in this pass.
                                If FCLayer Is Nothing Then Exit For


                                ' The cast expects the input to be a feature class; any other
                                ' table makes it throw, and the catch turns that into a general
                                ' error.
                                Dim inFC As IDEFeatureClass = CType(FCLayer, IDEFeatureClass)
                                Dim outputfieldsEdit As IFieldsEdit = FCLayer.Fields
                                ' The preview works on a clone of the input fields, so adding or
                                ' changing fields never alters the input's own collection.
                                Dim outputfieldsClone As IClone = outputfieldsEdit

                                Dim outFieldsEdit As IFieldsEdit = outputfieldsClone.Clone

                                Dim tmpAllFields As IFields = Nothing

                                ' One kind uses GetFeatureClassFields and two other kinds use
                                ' PrepareFields. Any other non-empty kind sets an error on the
                                ' output parameter and stops the loop.
                                If outputKind = StringTable.GetString(53541) Then
                                    tmpAllFields = FieldHelper.GetFeatureClassFields(outFieldsEdit, Nothing)
                                Else
                                    If outputKind = StringTable.GetString(53651) Or outputKind = StringTable.GetString(53743) Then
                                        Dim addtionalField As Boolean = True
                                        ' The error is raised only when IsFileGeodatabaseFeatureClass returns True and
                                        ' clears addtionalField.
                                        If FieldHelper.IsFileGeodatabaseFeatureClass(outputPath, addtionalField) Then
                                            If Not addtionalField Then
                                                'did not validate. Exit
                                                messages.ReplaceError(i, 2, myParameter.DisplayName & StringTable.GetString(139518))
                                                Exit For
                                            End If
                                        End If

                                        tmpAllFields = FieldHelper.PrepareFields(outFieldsEdit)
                                    Else
                                        messages.ReplaceError(i, 2, myParameter.DisplayName & StringTable.GetString(139670))
                                        Exit For
                                    End If
                                End If

                                ' When a helper returns Nothing, the plain clone of the input
                                ' fields stays as the preview.
                                If Not tmpAllFields Is Nothing Then outFieldsEdit = tmpAllFields

                                ' If the field named by the last reserved name is missing, an
                                ' integer field with that name is appended. An input with 6 fields
                                ' and no such field therefore previews 7.
                                Dim AOIndex As Integer = outFieldsEdit.FindField(StringTable.GetString(54859))
                                If AOIndex = -1 Then
                                    Dim workaroundflag As IFieldEdit
                                    workaroundflag = New Field
                                    workaroundflag.Name = StringTable.GetString(54859)
                                    workaroundflag.Type = esriFieldType.esriFieldTypeInteger
                                    outFieldsEdit.AddField(workaroundflag)

                                End If


                                'Update output
                                Dim myClone As IClone = gpValue
                                ' A clone of the output value is given the input's shape type and
                                ' the preview fields, then packed into the output parameter, so
                                ' the tool shows the schema before it runs.
                                Dim outValue As IGPValue = myClone.Clone


                                Dim fc1 As IDEFeatureClass = outValue
                                fc1.ShapeType = inFC.ShapeType

                                FCLayer = fc1

                                FCLayer.Fields = outFieldsEdit

                                outValue = FCLayer
                                gpUtils.PackGPValue(outValue, tempParameter)

                            End If

                        Else
                            ' In this branch gpValue is the fields table, while the input and
                            ' output are unpacked again from positions 0 and 1.
                            If i = 2 Then
                                Dim inputParam As IGPParameter = paramvalues.Element(0)
                                Dim outputParam As IGPParameter = paramvalues.Element(1)
                                Dim inputValue As IGPValue = gpUtils.UnpackGPValue(inputParam)
                                Dim outputValue As IGPValue = gpUtils.UnpackGPValue(outputParam)

                                ' Element(1) is the output feature class.
                                Dim outputPath As String = outputValue.GetAsText()
                                If outputPath.Contains(StringTable.GetString(51533)) Then
                                    outputPath = TextNormalizer.FromLayerObjectToStringPath(outputPath)
                                End If

                                Dim outputKind As String = FieldHelper.ValidateOutputFilePaths(outputPath)

                                Dim FCLayer As IDETable = gpUtils.DecodeDETable(inputValue)
                                ' As in the output branch, an input that cannot be decoded ends
                                ' all further custom checks.
                                If FCLayer Is Nothing Then Exit For

                                Dim inFC As IDEFeatureClass = CType(FCLayer, IDEFeatureClass)


                                Dim GeometryName As String

                                ' The geometry name is only passed on to OutputDiffersFromPlan. Any shape other than
                                ' these four gets the same fallback name.
                                If inFC.ShapeType = esriGeometryType.esriGeometryPolygon Then
                                    GeometryName = StringTable.GetString(8814)
                                ElseIf inFC.ShapeType = esriGeometryType.esriGeometryPolyline Then
                                    GeometryName = StringTable.GetString(8981)
                                ElseIf inFC.ShapeType = esriGeometryType.esriGeometryMultipoint Then
                                    GeometryName = StringTable.GetString(53988)
                                Else
                                    If inFC.ShapeType = esriGeometryType.esriGeometryPoint Then
                                        GeometryName = StringTable.GetString(16102)
                                    Else
                                        GeometryName = StringTable.GetString(153326)
                                    End If

                                End If

                                Dim outputfieldsEdit As IFieldsEdit = FCLayer.Fields
                                Dim outputfieldsClone As IClone = outputfieldsEdit

                                Dim outFieldsEdit As IFieldsEdit = outputfieldsClone.Clone


                                'Check Field values
                                Dim fields2Create As IGPValueTable = gpValue

                                Dim outFieldName2 As String = String.Empty
                                ' listOfUsedNames catches an input field listed twice, and
                                ' usedOutputFieldNames, keyed by new name, catches two rows that
                                ' map to the same output name. Both compare names exactly, with
                                ' case.
                                Dim listOfUsedNames As New List(Of String)

                                Dim fieldProperties2Add As New Dictionary(Of String, String)
                                Dim usedOutputFieldNames As New Dictionary(Of String, String)

                                Dim i1, i2 As Integer

                                For i1 = 0 To fields2Create.RecordCount - 1
                                    'do we already have this field in a list
                                    Dim fieldNewName As IGPValue = fields2Create.GetValue(i1, 0)

                                    ' A row whose field cell is empty is skipped without an error.
                                    If Not fieldNewName.IsEmpty Then
                                        Dim inFieldName As String = fieldNewName.GetAsText
                                        If Not listOfUsedNames.Contains(inFieldName) Then
                                            listOfUsedNames.Add(inFieldName)

                                            i2 = outFieldsEdit.FindField(inFieldName)
                                            Dim oldField As IField
                                            If i2 <> -1 Then
                                                oldField = outFieldsEdit.Field(i2)
                                                Dim oldFieldName As String = FieldHelper.GetFieldTypeName(oldField)
                                                ' Rows for geometry, blob, raster, OID, GlobalID or
                                                ' GUID fields are removed, as are rows for read-only
                                                ' fields. Exit For then ends the row loop, so rows
                                                ' after a removed one are not checked in this pass.
                                                If oldField.Type = esriFieldType.esriFieldTypeGeometry Or oldField.Type = esriFieldType.esriFieldTypeBlob Or oldField.Type = esriFieldType.esriFieldTypeRaster Or oldField.Type = esriFieldType.esriFieldTypeOID Or oldField.Type = esriFieldType.esriFieldTypeGlobalID Or oldField.Type = esriFieldType.esriFieldTypeGUID Then
                                                    fields2Create.RemoveRecord(i1)
                                                    Exit For
                                                ElseIf Not oldField.Editable Then
                                                    fields2Create.RemoveRecord(i1)
                                                    Exit For
                                                Else
                                                    Dim newNameValue As IGPValue = fields2Create.GetValue(i1, 1)
                                                    Dim fieldLength As IGPValue = fields2Create.GetValue(i1, 2)
                                                    Dim fieldscale As IGPValue = fields2Create.GetValue(i1, 3)
                                                    ' A blank length is taken from the existing field:
                                                    ' Length for strings, Precision for every other
                                                    ' type. A string field of length 50 gets 50.
                                                    If fieldLength.IsEmpty Then
                                                        Dim ValueLength As IGPLong = New GPLong
                                                        If oldField.Type = esriFieldType.esriFieldTypeString Then
                                                            ValueLength.Value = oldField.Length
                                                        Else
                                                            ValueLength.Value = oldField.Precision
                                                        End If
                                                        messages.ReplaceMessage(i, "")
                                                        fields2Create.SetValue(i1, 2, ValueLength)
                                                    End If

                                                    ' A blank scale becomes 0 for strings and the
                                                    ' field's own Scale otherwise.
                                                    If fieldscale.IsEmpty Then
                                                        Dim ValueScale As IGPLong = New GPLong
                                                        If oldField.Type = esriFieldType.esriFieldTypeString Then
                                                            ValueScale.Value = 0
                                                        Else
                                                            ValueScale.Value = oldField.Scale
                                                        End If
                                                        messages.ReplaceMessage(i, "")
                                                        fields2Create.SetValue(i1, 3, ValueScale)
                                                    End If

                                                    Dim prWordSub As IGPString = New GPString
                                                    ' Every row must give a new name, even one equal to
                                                    ' the old name. A blank name is an error and stops
                                                    ' the row loop.
                                                    If newNameValue.IsEmpty Then
                                                        messages.ReplaceError(i, 2, StringTable.GetString(153349))
                                                        Exit For
                                                    End If

                                                    outFieldName2 = newNameValue.GetAsText

                                                    ' Only the new name is upper-cased before the
                                                    ' lookup, so the list entries match when written in
                                                    ' upper case.
                                                    If listAdvancedOptions.Contains(UCase(outFieldName2)) Then
                                                        messages.ReplaceError(i, 2, StringTable.GetString(153382) & outFieldName2)
                                                        Exit For
                                                    Else
                                                        If outputKind = StringTable.GetString(53541) Then
                                                            ' Only for the first output kind: the name is
                                                            ' trimmed before counting, so an 11-character name
                                                            ' fails and a 10-character name with spaces around
                                                            ' it passes.
                                                            If Len(Trim(outFieldName2)) > 10 Then
                                                                messages.ReplaceError(i, 2, StringTable.GetString(153431) & outFieldName2)
                                                                Exit For
                                                            End If
                                                        End If

                                                        ' Only double and single fields keep a scale. For
                                                        ' any other type column 3 is set to 0, so an integer
                                                        ' row with scale 2 typed in ends with 0.
                                                        If oldField.Type = esriFieldType.esriFieldTypeDouble Or oldField.Type = esriFieldType.esriFieldTypeSingle Then
                                                            'keeps the scale
                                                        Else
                                                            Dim ValueZero As IGPLong = New GPLong
                                                            ValueZero.Value = 0
                                                            fields2Create.SetValue(i1, 3, ValueZero)
                                                        End If

                                                        ' Joins the new name, length and scale with the
                                                        ' string-table separator, the same layout Execute
                                                        ' builds for CopyWithRedefinedFields.
                                                        Dim fieldProterties As String =
                                                        outFieldName2 & StringTable.GetString(52233) & fieldLength.GetAsText & StringTable.GetString(52233) & fieldscale.GetAsText

                                                        fieldProperties2Add.Add(inFieldName, fieldProterties)
                                                        ' If rows A and B both rename to X, the second row
                                                        ' raises the duplicate-name error and stops the
                                                        ' loop.
                                                        If usedOutputFieldNames.ContainsKey(outFieldName2) Then
                                                            messages.ReplaceError(i, 2, StringTable.GetString(153548) & outFieldName2)
                                                            Exit For
                                                        Else
                                                            ' Each entry joins type, length and scale with a
                                                            ' separator. OutputDiffersFromPlan compares these against the output.
                                                            usedOutputFieldNames.Add(outFieldName2, oldFieldName & StringTable.GetString(53933) &
                                                            fields2Create.GetValue(i1, 2).GetAsText & StringTable.GetString(53933) & fields2Create.GetValue(i1, 3).GetAsText)
                                                        End If


                                                    End If

                                                End If

                                            Else
                                                'the field is not in the input table
                                                fields2Create.RemoveRecord(i1)
                                                Exit For
                                            End If


                                        Else
                                            'the same input field is listed twice
                                            fields2Create.RemoveRecord(i1)
                                            Exit For
                                        End If

                                    End If

                                Next


                                Dim errorText As String = ""

                                ' OutputDiffersFromPlan returns True when it finds a problem, and puts the error
                                ' text in errorText.
                                Dim difference As Boolean = FieldHelper.OutputDiffersFromPlan(outputPath, StringTable.GetString(71238), GeometryName, usedOutputFieldNames, errorText)

                                ' This runs after the row loop however it ended, so an error found
                                ' here replaces any error the loop left on the same parameter.
                                If difference Then
                                    messages.ReplaceError(i, 2, errorText)
                                End If


                            End If
                        End If
                    End If
                End If

            Next

            Return messages

        Catch ex As Exception
            ' Any exception becomes one error built around Err.Description, added to the messages
            ' gathered so far.
            messages.AddError(2, StringTable.GetString(138329) & Err.Description & StringTable.GetString(138336))
            Return messages
        End Try


    End Function

    ''' <summary>
    ''' Parameters are read by the same positions as in ParameterInfo. Any existing output is
    ''' handled before fields are mapped, and the copy runs only after the name, shape-code and
    ''' license checks pass.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim listAdvancedOptions As New List(Of String)
        Dim fc As IFeatureClass = Nothing

        listAdvancedOptions.Add(StringTable.GetString(54016))
        listAdvancedOptions.Add(StringTable.GetString(54009))
        listAdvancedOptions.Add(StringTable.GetString(153308))
        listAdvancedOptions.Add(StringTable.GetString(153319))
        listAdvancedOptions.Add(StringTable.GetString(54859))
        Try
            listParameterInfo = paramvalues

            'Set parameters
            Dim param As IGPParameter = listParameterInfo.Element(0)
            gpValue = param.Value


            Dim fcheck As Boolean
            ' Values held as variables are unpacked before use, and the same is done for the other
            ' two parameters.
            If TypeOf gpValue Is IGPVariable Then gpValue = gpUtils.UnpackGPValue(gpValue)

            ' DecodeFeatureLayer fills fc, whose fields and FindField drive all of the mapping
            ' below.
            gpUtils.DecodeFeatureLayer(gpValue, fc, Nothing)


            param = listParameterInfo.Element(1)
            gpValue = param.Value 'output feature class
            If TypeOf gpValue Is IGPVariable Then gpValue = gpUtils.UnpackGPValue(gpValue)
            Dim fcName2 As String = gpValue.GetAsText

            Dim settings As IGeoProcessorSettings = envMgr

            ' An existing output is deleted with a warning when overwriting is allowed. Otherwise
            ' an error is added and the method returns before anything else runs.
            If gpUtils.Exists(gpValue) Then
                If settings.OverwriteOutput Then
                    message.AddWarning(fcName2 & StringTable.GetString(138355))
                    gpUtils.Delete(gpValue)
                Else
                    message.AddError(2, fcName2 & StringTable.GetString(138418))
                    Return
                End If
            End If

            Dim geometryTypeName As String = ErrorReporter.GetGeometryTypeName(fc)

            Dim shortFieldNames As IFields = fc.Fields
            Dim originalFieldProperties As New Dictionary(Of String, String)
            Dim beforeafterFields As New Dictionary(Of String, String)
            Dim fieldCounter As Integer = 0
            Dim fieldLength, fieldScale, fieldTypeName As String


            Dim f1 As Integer
            ' Only editable fields that are not geometry or OID enter both maps. A string field
            ' Owner of length 40 gives the key Owner with name, 40 and 0 joined by one separator,
            ' and the key OWNER with type, 40 and 0 joined by another. Two fields whose names
            ' differ only in case would make the upper-cased Add throw, ending in the general
            ' error.
            For f1 = 0 To shortFieldNames.FieldCount - 1
                Dim tempField As IField = shortFieldNames.Field(f1)
                Dim shortFieldName As String
                If Not (tempField.Type = esriFieldType.esriFieldTypeGeometry) And Not (tempField.Type = esriFieldType.esriFieldTypeOID) Then
                    shortFieldName = tempField.Name


                    If tempField.Editable Then

                        If tempField.Type = esriFieldType.esriFieldTypeString Then
                            fieldLength = tempField.Length.ToString
                        Else
                            fieldLength = tempField.Precision.ToString
                        End If


                        fieldTypeName = FieldHelper.GetFieldTypeName(tempField)

                        fieldScale = tempField.Scale.ToString

                        originalFieldProperties.Add(shortFieldName, shortFieldName & StringTable.GetString(52233) & fieldLength & StringTable.GetString(52233) & fieldScale)
                        beforeafterFields.Add(UCase(shortFieldName), fieldTypeName & StringTable.GetString(53933) & fieldLength & StringTable.GetString(53933) & fieldScale)

                    End If
                End If
            Next


            param = listParameterInfo.Element(2)
            gpValue = param.Value          'fields table
            If TypeOf gpValue Is IGPVariable Then gpValue = gpUtils.UnpackGPValue(gpValue)

            Dim deTable As IGPValueTable = gpValue

            Dim inFieldName As String
            Dim newFieldIndex As Integer


            ' Each table row is applied in order. Rows with an empty field cell, or naming a field
            ' fc does not have, are skipped.
            For fieldCounter = 0 To deTable.RecordCount - 1
                Dim pgpValue As IGPValue = deTable.GetValue(fieldCounter, 0)

                If Not pgpValue.IsEmpty Then
                    inFieldName = pgpValue.GetAsText
                    newFieldIndex = fc.FindField(inFieldName)

                    If newFieldIndex <> -1 Then
                        ' newFieldIndex comes from fc.FindField and shortFieldNames is fc.Fields,
                        ' so the index points at the same field.
                        Dim oldField As IField = shortFieldNames.Field(newFieldIndex)
                        fieldTypeName = FieldHelper.GetFieldTypeName(oldField)


                        ' Rows for these field types leave both maps unchanged.
                        If oldField.Type = esriFieldType.esriFieldTypeGeometry Or oldField.Type = esriFieldType.esriFieldTypeBlob Or oldField.Type = esriFieldType.esriFieldTypeRaster Or oldField.Type = esriFieldType.esriFieldTypeOID Or oldField.Type = esriFieldType.esriFieldTypeGlobalID Or oldField.Type = esriFieldType.esriFieldTypeGUID Then
                            'these fields are left as they are
                        Else

                            Dim catcher As IGPValue = deTable.GetValue(fieldCounter, 1)
                            Dim pLengthg As IGPValue = deTable.GetValue(fieldCounter, 2)
                            Dim pScaleg As IGPValue = deTable.GetValue(fieldCounter, 3)

                            Dim newName As String = catcher.GetAsText
                            ' A new name fails if it matches any other current field name,
                            ' ignoring case. A row keeping its field's name passes.
                            If UCase(newName) <> UCase(inFieldName) AndAlso beforeafterFields.ContainsKey(UCase(newName)) Then
                                message.AddError(2, newName & StringTable.GetString(153599))
                                Return
                            End If

                            ' Only fields collected above get new properties. Rows for other
                            ' fields do not change the map passed to CopyWithRedefinedFields.
                            If originalFieldProperties.ContainsKey(inFieldName) Then
                                newName = catcher.GetAsText
                                fieldLength = pLengthg.GetAsText
                                fieldScale = pScaleg.GetAsText
                                Dim newProperties As String = newName & StringTable.GetString(52233) & fieldLength & StringTable.GetString(52233) & fieldScale
                                originalFieldProperties(inFieldName) = newProperties
                            End If

                            ' Renaming ZONE to Zone_Code removes the key ZONE and adds ZONE_CODE.
                            ' A later row renaming another field to zone_code then fails the
                            ' conflict check above. Removing a key that was never collected, such
                            ' as a read-only field, does nothing.
                            beforeafterFields.Remove(UCase(inFieldName))
                            beforeafterFields.Add(UCase(newName), fieldTypeName & StringTable.GetString(53933) & pLengthg.GetAsText & StringTable.GetString(53933) & pScaleg.GetAsText)

                        End If
                    End If

                End If

            Next


            ' The sum must equal 10. Otherwise an error is shown and the method ends without a
            ' copy. Any existing output was already deleted above, so a failed check here or in
            ' the license check leaves no output.
            If Not (2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) = 10) Then
                fcheck = ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If

            ' An invalid license key shows the same error and ends the run before the copy.
            If LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) = False Then
                Dim s As Boolean = ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If

            Dim t1 As String = StringTable.GetString(139729)

            Dim processdisplayname As String = DisplayName
            ' The log calls bracket the copy: one entry before it, then on either outcome a result
            ' entry followed by a closing call with an empty name and False.
            Dim reportStarted As Boolean = MessageHelper.LogAction(StringTable.GetString(139784), processdisplayname, True)

            ' CopyWithRedefinedFields builds the output from fc using the renamed properties. Nothing means the copy
            ' failed.
            Dim outTable As IFeatureClass = FieldHelper.CopyWithRedefinedFields(fc, fcName2, originalFieldProperties)

            ' A failed copy adds an error naming the tool's display name, then logs the result and
            ' the closing entry.
            If outTable Is Nothing Then
                message.AddError(2, StringTable.GetString(138649) & processdisplayname & t1)

                ' The failure path makes the same closing LogAction call as the success path, so the
                ' report is finished either way.
                MessageHelper.LogAction(StringTable.GetString(138684), processdisplayname, True)

                Dim reportClosed As Boolean = MessageHelper.LogAction(StringTable.GetString(138699), "", False)

                Exit Sub
            End If

            ' On success the result and closing entries are logged, with no message added to the
            ' tool's output.
            Dim reportDone As Boolean = MessageHelper.LogAction(StringTable.GetString(138790), processdisplayname, True)

            Dim reportEnded As Boolean = MessageHelper.LogAction(StringTable.GetString(138699), "", False)

        Catch ex As Exception
            ' Any exception ends the run with one error. The closing log entries are not written
            ' on this path.
            message.AddError(2, StringTable.GetString(153646) & Err.Description)
        End Try

    End Sub


End Class

End Namespace
