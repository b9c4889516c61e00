' Defines a geoprocessing tool that writes every feature of an input layer to an XML document
' through the ErrorReporter KML helpers. The document is packed into a zip archive when the output
' name's last three characters match one string-table entry. ParameterInfo declares 18 parameters
' whose positions are their identity, because Validate and Execute address them only by index 0 to
' 17. Validate runs as values change: it enables or disables dependent parameters, replaces the
' framework's per-index messages, and records in isZAware whether the last inspected layer carries
' Z. Execute reads each parameter, fills defaults, deletes existing output when overwrite is on,
' and collects everything in a KmlLayerSettings for ExportToGoogle, which streams the features
' behind a cancellable progress dialog.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports System.Xml
Imports System.Text
Imports System.IO
Imports App

Namespace QuavaTec
''' <summary>
''' Implements IGPFunction so the geoprocessing framework can list the tool's parameters, validate
''' them as the user edits, and run it. The fields below are shared by Validate and Execute across
''' those calls.
''' </summary>
Public Class LORBEVANExportToGoogleEarth
    Implements IGPFunction

    ''' <summary>
    ''' Parameter array that Validate walks by index. The first Validate builds it from
    ''' ParameterInfo, and Execute replaces it with the run's values, so a later Validate on the
    ''' same instance walks those values instead.
    ''' </summary>
    Private _arraySet As IArray
    ''' <summary>
    ''' Scratch holder for the most recently unpacked parameter value. Validate and Execute
    ''' overwrite it for each parameter, so it carries no meaning from one step to the next.
    ''' </summary>
    Private output As IGPValue
    ''' <summary>
    ''' One GPUtilities instance serves every unpack, pack, existence check, delete, layer decode
    ''' and internal validation in this class.
    ''' </summary>
    Private etUtilities As IGPUtilities2 = New GPUtilities
    ''' <summary>
    ''' Only Validate writes or reads this flag. Execute never consults it, so the Z-aware rule is
    ''' enforced only as a validation error.
    ''' </summary>
    Private isZAware As Boolean = False

#Region "IGPFunction Implementations"
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return StringTable.GetString(31272)
        End Get
    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' Function name object built by the NameFactory helper from the number 84, returned to
            ' the framework as this tool's full name.
            Return NameFactory.CreateFunctionName(84)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            ' Topic number inside the help file that HelpFile points to.
            Return 1140
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The application's folder path is joined to a string-table entry with no separator
            ' added, so that entry supplies any path separator itself.
            Return My.Application.Info.DirectoryPath & StringTable.GetString(112642)
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return StringTable.GetString(154255)
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return StringTable.GetString(4975)
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Nothing lets the framework use its standard dialog, built from ParameterInfo.
            Return Nothing
        End Get
    End Property

    Private Function GPFunction_GetRenderer(pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        ' No custom renderer is supplied for any parameter.
        Return Nothing
    End Function

    Private Function GPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing is delegated entirely to LicenseChecker. When this returns False the framework
        ' treats the tool as unavailable.
        Return LicenseChecker.IsLicensed()
    End Function

    ''' <summary>
    ''' Builds a fresh array of 18 parameters on every read. Validate and Execute address parameters
    ''' only by index, so inserting or reordering one here shifts every index they use. Any
    ''' exception returns Nothing, which sends the next Validate into its catch block with a general
    ''' error.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' One control identifier, read from the string table, is shared by the two
            ' field-picker parameters, indexes 3 and 6.
            Dim catFilter As IUID = New UID
            Try
                catFilter.Value = StringTable.GetString(137257)
                Dim parameterArray As IArray = New Esri.ArcGIS.esriSystem.Array     'define parameter array
                Dim parameter As IGPParameterEdit3

                'Input Feature Layer
                parameter = New GPParameter
                ' Index 0 is the required input layer. Its Name is also the dependency key used by
                ' parameters 3 and 6, so their field lists come from this layer.
                parameter.DataType = New GPFeatureLayerType
                parameter.Value = New GPFeatureLayer
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(138887)
                parameter.Name = StringTable.GetString(138914)
                parameter.Enabled = True
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(parameter)

                'Output File Name
                parameter = New GPParameter
                ' Index 1 is the required output file. Validate checks its folder and extension,
                ' and Execute deletes an existing file at this path when overwrite is on.
                parameter.DataType = New DEFileType
                parameter.Value = New DEFile
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                parameter.DisplayName = StringTable.GetString(154312)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(154407)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(parameter)

                'Layer Name
                parameter = New GPParameter
                ' Index 2 is an optional display name. When it is empty, Execute falls back to the
                ' feature class alias.
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(154424)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(154424)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(parameter)

                'Layer Name Field
                parameter = New GPParameter
                ' Index 3 is an optional field whose type must be one of the four numeric types or
                ' string. Its dependency on parameter 0 limits the choices to that layer's fields.
                parameter.DataType = New FieldType
                Dim domain As IGPFieldDomain = New GPFieldDomain
                domain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                domain.AddType(esriFieldType.esriFieldTypeInteger)
                domain.AddType(esriFieldType.esriFieldTypeSingle)
                domain.AddType(esriFieldType.esriFieldTypeDouble)
                domain.AddType(esriFieldType.esriFieldTypeString)
                parameter.Domain = domain
                parameter.Value = New Field
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(154455)
                parameter.Enabled = True
                parameter.AddDependency(StringTable.GetString(138914))
                parameter.Name = StringTable.GetString(154478)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameter.ControlCLSID = catFilter
                parameterArray.Add(parameter)

                'Layer Transparency
                parameter = New GPParameter
                ' Index 4 is an optional integer transparency. Execute turns empty or non-numeric
                ' text into 0 and passes the value to both colour conversions.
                parameter.DataType = New GPLongType
                parameter.Value = New GPLong
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(154501)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(154548)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                Dim nValueDomain As IGPNumericDomain = New GPNumericDomain

                ' Both limits are inclusive: 0 and 100 pass the domain check, while -1 and 101
                ' fail it.
                nValueDomain.AllowEmpty = False
                nValueDomain.LowLimit = 0
                nValueDomain.LowLimitInclusive = True
                nValueDomain.SetHighLimit(True, 100)
                parameter.Domain = nValueDomain
                parameterArray.Add(parameter)

                'Feature Z FROM
                parameter = New GPParameter
                ' Index 5 is an optional choice of four coded strings, each used as both code and
                ' display name. Validate switches parameters 6 to 10 on and off from this choice,
                ' and Execute copies it into layerZFrom.
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(154573)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(154634)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                'Create a Z From domain
                Dim ZValueDomain As IGPCodedValueDomain = New GPCodedValueDomain
                ZValueDomain.AddStringCode(StringTable.GetString(63510), StringTable.GetString(63510))
                ZValueDomain.AddStringCode(StringTable.GetString(63496), StringTable.GetString(63496))
                ZValueDomain.AddStringCode(StringTable.GetString(154651), StringTable.GetString(154651))
                ZValueDomain.AddStringCode(StringTable.GetString(115555), StringTable.GetString(115555))
                parameter.Domain = ZValueDomain
                parameterArray.Add(parameter)

                'Z-FROM Field
                parameter = New GPParameter
                ' Index 6 is an optional field limited to the four numeric types. Validate
                ' requires it when parameter 5 is 63496, and Execute then stores its name as
                ' layerZValue.
                parameter.DataType = New FieldType
                domain = New GPFieldDomain
                domain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                domain.AddType(esriFieldType.esriFieldTypeInteger)
                domain.AddType(esriFieldType.esriFieldTypeSingle)
                domain.AddType(esriFieldType.esriFieldTypeDouble)
                parameter.Domain = domain
                parameter.Value = New Field
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(154668)
                parameter.Enabled = True
                parameter.AddDependency(StringTable.GetString(138914))
                parameter.Name = StringTable.GetString(154749)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameter.ControlCLSID = catFilter
                parameterArray.Add(parameter)

                'Z-FROM Specific
                parameter = New GPParameter
                ' Index 7 is an optional double that matters only when parameter 5 is 154651. In
                ' that case Validate requires it and ExportToGoogle uses it as the constant Z
                ' value; Execute turns empty or non-numeric input into 0.
                parameter.DataType = New GPDoubleType
                parameter.Value = New GPDouble
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(154764)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(154857)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(parameter)

                'Z Altitude
                parameter = New GPParameter
                ' Index 8 offers two codes. Execute replaces an empty value with 150680 and stores
                ' the result in layerZUnits.
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(154878)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(154893)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                ZValueDomain = New GPCodedValueDomain
                ZValueDomain.AddStringCode(StringTable.GetString(150680), StringTable.GetString(150680))
                ZValueDomain.AddStringCode(StringTable.GetString(51511), StringTable.GetString(51511))
                parameter.Domain = ZValueDomain
                parameterArray.Add(parameter)

                'Z Units
                parameter = New GPParameter
                ' Index 9 offers two codes. Execute replaces an empty value with 154934 and stores
                ' the result in settingAltitude, which ExportToGoogle uses to choose the altitude
                ' mode.
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(154908)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(154921)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                ZValueDomain = New GPCodedValueDomain
                ZValueDomain.AddStringCode(StringTable.GetString(154934), StringTable.GetString(154934))
                ZValueDomain.AddStringCode(StringTable.GetString(154951), StringTable.GetString(154951))
                parameter.Domain = ZValueDomain
                parameterArray.Add(parameter)

                ' Extrusion
                parameter = New GPParameter
                ' Index 10 is the extrusion flag. ExportToGoogle applies it only when
                ' settingAltitude is one of parameter 9's two codes and the Z source is not
                ' 115555.
                parameter.DataType = New GPBooleanType
                parameter.Value = New GPBoolean
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(154968)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(155005)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(parameter)

                ' Line Color
                parameter = New GPParameter
                ' Index 11 is the line colour, one of nine coded strings that
                ' GetRGBColorFromString maps to RGB values. Execute replaces an empty choice with
                ' 155106.
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(155042)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(155063)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                'Create a color domain
                Dim LabelDomain As IGPCodedValueDomain = New GPCodedValueDomain
                LabelDomain.AddStringCode(StringTable.GetString(155084), StringTable.GetString(155084))
                LabelDomain.AddStringCode(StringTable.GetString(155095), StringTable.GetString(155095))
                LabelDomain.AddStringCode(StringTable.GetString(155106), StringTable.GetString(155106))
                LabelDomain.AddStringCode(StringTable.GetString(155115), StringTable.GetString(155115))
                LabelDomain.AddStringCode(StringTable.GetString(155122), StringTable.GetString(155122))
                LabelDomain.AddStringCode(StringTable.GetString(155131), StringTable.GetString(155131))
                LabelDomain.AddStringCode(StringTable.GetString(155146), StringTable.GetString(155146))
                LabelDomain.AddStringCode(StringTable.GetString(155159), StringTable.GetString(155159))
                LabelDomain.AddStringCode(StringTable.GetString(155168), StringTable.GetString(155168))
                parameter.Domain = LabelDomain
                parameterArray.Add(parameter)

                ' Fill Color
                parameter = New GPParameter
                ' Index 12 is the fill colour, with the same nine codes in a separate domain
                ' object. Execute replaces an empty choice with 155159, which maps to grey
                ' 128,128,128.
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(155179)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(155200)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                'Create a color domain
                LabelDomain = New GPCodedValueDomain
                LabelDomain.AddStringCode(StringTable.GetString(155084), StringTable.GetString(155084))
                LabelDomain.AddStringCode(StringTable.GetString(155095), StringTable.GetString(155095))
                LabelDomain.AddStringCode(StringTable.GetString(155106), StringTable.GetString(155106))
                LabelDomain.AddStringCode(StringTable.GetString(155115), StringTable.GetString(155115))
                LabelDomain.AddStringCode(StringTable.GetString(155122), StringTable.GetString(155122))
                LabelDomain.AddStringCode(StringTable.GetString(155131), StringTable.GetString(155131))
                LabelDomain.AddStringCode(StringTable.GetString(155146), StringTable.GetString(155146))
                LabelDomain.AddStringCode(StringTable.GetString(155159), StringTable.GetString(155159))
                LabelDomain.AddStringCode(StringTable.GetString(155168), StringTable.GetString(155168))
                parameter.Domain = LabelDomain
                parameterArray.Add(parameter)

                'Label Scale
                parameter = New GPParameter
                ' Index 13 is the label scale used in the style entry for polyline and polygon
                ' layers. Execute replaces empty or non-numeric text with 1.
                parameter.DataType = New GPDoubleType
                parameter.Value = New GPDouble
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(155221)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(155242)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(parameter)

                'Add XY Label
                parameter = New GPParameter
                ' Index 14 is the XY label switch. Validate enables parameters 15 and 16 when it
                ' is true and forces it to true for point and multipoint layers.
                parameter.DataType = New GPBooleanType
                parameter.Value = New GPBoolean
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(155263)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(155300)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(parameter)

                'XY label coordinate system
                parameter = New GPParameter
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(155337)
                ' Index 15 starts disabled, and only Validate's handling of parameter 14 turns it
                ' on. Execute replaces an empty value with 64992 and stores it as labelSymbol.
                parameter.Enabled = False
                parameter.Name = StringTable.GetString(155360)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                'Create a XY Coord System domain
                Dim xyCoordSystemDomain As IGPCodedValueDomain = New GPCodedValueDomain
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(64866), StringTable.GetString(64866))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(65230), StringTable.GetString(65230))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(64992), StringTable.GetString(64992))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(64003), StringTable.GetString(64003))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(63859), StringTable.GetString(63859))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(65108), StringTable.GetString(65108))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(64626), StringTable.GetString(64626))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(64754), StringTable.GetString(64754))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(64397), StringTable.GetString(64397))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(64147), StringTable.GetString(64147))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(8814), StringTable.GetString(8814))
                xyCoordSystemDomain.AddStringCode(StringTable.GetString(64281), StringTable.GetString(64281))
                parameter.Domain = xyCoordSystemDomain
                parameterArray.Add(parameter)

                'Add XY Label Scale
                parameter = New GPParameter
                parameter.DataType = New GPDoubleType
                parameter.Value = New GPDouble
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(155383)
                ' Index 16 also starts disabled. Its value becomes labelScale and, for point
                ' layers, the scale in the style entry; empty or non-numeric text becomes 1.
                parameter.Enabled = False
                parameter.Name = StringTable.GetString(155404)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                parameterArray.Add(parameter)

                'Line Symbol Width
                parameter = New GPParameter
                ' Index 17 is the line width, limited to 0 through 15 inclusive. Unlike
                ' transparency it may be empty, and Execute then uses 6.
                parameter.DataType = New GPLongType
                parameter.Value = New GPLong
                parameter.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = StringTable.GetString(155425)
                parameter.Enabled = True
                parameter.Name = StringTable.GetString(155548)
                parameter.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                nValueDomain = New GPNumericDomain
                nValueDomain.AllowEmpty = True
                nValueDomain.LowLimit = 0
                nValueDomain.LowLimitInclusive = True
                nValueDomain.SetHighLimit(True, 15)
                parameter.Domain = nValueDomain
                parameterArray.Add(parameter)

                ' The order of the Add calls above is the order of indexes 0 to 17 that the rest
                ' of the class relies on.
                Return parameterArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's standard checks first, then walks every parameter by index, replacing
    ''' the message at that index and enabling or disabling dependent parameters. Later indexes see
    ''' changes made by earlier ones in the same pass, because the loop reads paramvalues in order.
    ''' For example, the point-layer branch at index 0 packs True into parameter 14, so when the
    ''' loop reaches index 14, parameters 15 and 16 are enabled in that same pass.
    ''' </summary>
    Private Function GPFunction_Validate(paramvalues As IArray, updateValues As Boolean, envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim _inputFeatureClass As IFeatureClass = Nothing
        Dim GPMessage As IGPMessage
        Dim _gpMessages As IGPMessages = New GPMessages
        Dim _gpParameter As IGPParameter
        Dim _paramvarID As IGPParameter
        Dim displayName As String = String.Empty
        Try
            ErrorReporter.ClearErrors()
            ' ParameterInfo is read at most once per instance. Later passes reuse the same array,
            ' or Execute's values, for the display names used in messages.
            If _arraySet Is Nothing Then
                _arraySet = ParameterInfo
            End If

            ' The returned message array has one entry per parameter. Each ReplaceError or
            ' ReplaceWarning below overwrites the entry at that parameter's index, so a custom
            ' message supersedes the standard check's result there; error code 2 is used
            ' throughout.
            _gpMessages = etUtilities.InternalValidate(_arraySet, paramvalues, updateValues, True, envMgr)
            For index As Integer = 0 To _arraySet.Count - 1
                _gpParameter = _arraySet.Element(index)
                _paramvarID = paramvalues.Element(index)
                ' Unpacking resolves a variable to the value behind it, so the checks below work
                ' on actual values.
                output = etUtilities.UnpackGPValue(_paramvarID)
                GPMessage = _gpMessages.GetMessage(index)

                ' Empty parameters skip all of the per-index logic below, except the two checks in
                ' the Else branch for indexes 6 and 7.
                If Not output.IsEmpty() Then
                    If index = 0 Then
                        ' Only an input that exists is decoded. A layer that does not exist leaves
                        ' the enable states of parameters 11 to 14 unchanged.
                        If etUtilities.Exists(output) Then
                            Dim inputLayerPath As String = output.GetAsText
                            If inputLayerPath.Contains(StringTable.GetString(51533)) Then
                                inputLayerPath = TextNormalizer.FromLayerObjectToStringPath(inputLayerPath)
                            End If
                            Dim queryFilter As IQueryFilter = Nothing
                            ' DecodeFeatureLayer fills _inputFeatureClass from the layer value;
                            ' the query filter it also returns is not needed here.
                            etUtilities.DecodeFeatureLayer(output, _inputFeatureClass, queryFilter)
                            ' Enable states follow geometry. Polygons enable parameters 11 to 14,
                            ' polylines disable 12 (fill colour), and points and multipoints
                            ' disable all four; any other geometry type changes nothing.
                            If _inputFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                                Dim gpParameter As IGPParameterEdit3 = DirectCast(paramvalues.Element(11), IGPParameterEdit3)
                                gpParameter.Enabled = True
                                gpParameter = DirectCast(paramvalues.Element(12), IGPParameterEdit3)
                                gpParameter.Enabled = True
                                gpParameter = DirectCast(paramvalues.Element(13), IGPParameterEdit3)
                                gpParameter.Enabled = True
                                gpParameter = DirectCast(paramvalues.Element(14), IGPParameterEdit3)
                                gpParameter.Enabled = True
                            ElseIf _inputFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then
                                Dim gpParameter As IGPParameterEdit3 = DirectCast(paramvalues.Element(11), IGPParameterEdit3)
                                gpParameter.Enabled = True
                                gpParameter = DirectCast(paramvalues.Element(12), IGPParameterEdit3)
                                gpParameter.Enabled = False
                                gpParameter = DirectCast(paramvalues.Element(13), IGPParameterEdit3)
                                gpParameter.Enabled = True
                                gpParameter = DirectCast(paramvalues.Element(14), IGPParameterEdit3)
                                gpParameter.Enabled = True
                            ElseIf _inputFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Or _inputFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint Then
                                Dim gpParameter As IGPParameterEdit3 = DirectCast(paramvalues.Element(11), IGPParameterEdit3)
                                gpParameter.Enabled = False
                                gpParameter = DirectCast(paramvalues.Element(12), IGPParameterEdit3)
                                gpParameter.Enabled = False
                                gpParameter = DirectCast(paramvalues.Element(13), IGPParameterEdit3)
                                gpParameter.Enabled = False
                                gpParameter = DirectCast(paramvalues.Element(14), IGPParameterEdit3)
                                ' True is packed into parameter 14 before that parameter is
                                ' disabled. Point layers therefore always get XY labels, the user
                                ' cannot switch them off, and the later index 14 step enables 15
                                ' and 16.
                                Dim xyLabelValue As IGPBoolean = New GPBoolean
                                xyLabelValue.Value = True
                                etUtilities.PackGPValue(xyLabelValue, DirectCast(paramvalues.Element(14), IGPParameter))
                                gpParameter.Enabled = False
                            End If
                            ' isZAware is kept in a field and read by the index 5 check in this
                            ' pass and in later calls. If parameter 0 is empty or missing, the
                            ' previous layer's value stays, initially False.
                            isZAware = ErrorReporter.IsZAwareClass(_inputFeatureClass)
                        End If
                    ElseIf index = 1 Then
                        ' The output path is resolved the same way as the input, with layer-object
                        ' text converted to a plain path first.
                        Dim outputLayerPath As String = output.GetAsText
                        If outputLayerPath.Contains(StringTable.GetString(51533)) Then
                            outputLayerPath = TextNormalizer.FromLayerObjectToStringPath(outputLayerPath)
                        End If

                        Dim KMLFileInfo As String = FieldHelper.ValidateOutputFilePaths(outputLayerPath)
                        ' Taking Parent of the file path gives its containing folder. For a path
                        ' ending in \data\result.xyz, the checks below apply to the data folder.
                        Dim directoryInfo As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(outputLayerPath)
                        directoryInfo = directoryInfo.Parent
                        If directoryInfo.Exists Then
                            ' A read-only or missing folder sets an error and leaves the loop with
                            ' Exit For. Parameters 2 to 17 are then neither checked nor toggled in
                            ' this pass.
                            If (directoryInfo.Attributes And FileAttributes.ReadOnly) > 0 Then
                                _gpMessages.ReplaceError(index, 2, _gpParameter.DisplayName & StringTable.GetString(144600) & directoryInfo.Name & StringTable.GetString(155589))
                                Exit For
                            End If
                        Else
                            _gpMessages.ReplaceError(index, 2, _gpParameter.DisplayName & StringTable.GetString(144600) & directoryInfo.Name & StringTable.GetString(155618))
                            Exit For
                        End If
                        ' The last four characters are upper-cased, so a name ending in a.Txt
                        ' gives .TXT, and that form is compared with the two accepted values. A
                        ' wrong ending is an error. A valid ending on a file that already exists
                        ' only earns a warning, because Execute handles overwriting.
                        Dim KMLextension As String = UCase(Right(outputLayerPath, 4))
                        If KMLextension <> StringTable.GetString(155651) And KMLextension <> StringTable.GetString(155660) Then
                            _gpMessages.ReplaceError(index, 2, StringTable.GetString(155669))
                        ElseIf etUtilities.Exists(output) Then
                            _gpMessages.ReplaceWarning(index, StringTable.GetString(155776))
                        End If
                    ElseIf index = 2 Then
                        'Layer Name

                    ElseIf index = 3 Then
                        'Layer Name Field

                    ElseIf index = 4 Then
                        'Layer transparency
                    ElseIf index = 5 Then
                        ' The Z source choice sets enable states for parameters 6 to 10; a value
                        ' outside the four codes leaves them unchanged. Choice 63510 disables 6
                        ' and 7 and enables 8 to 10.
                        Dim ZFromValue As String = output.GetAsText

                        If ZFromValue = StringTable.GetString(63510) Then
                            Dim gpParameter As IGPParameterEdit3 = DirectCast(paramvalues.Element(6), IGPParameterEdit3)
                            gpParameter.Enabled = False
                            gpParameter = DirectCast(paramvalues.Element(7), IGPParameterEdit3)
                            gpParameter.Enabled = False
                            gpParameter = DirectCast(paramvalues.Element(8), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            gpParameter = DirectCast(paramvalues.Element(9), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            gpParameter = DirectCast(paramvalues.Element(10), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            ' The 63510 choice is accepted only when the input layer was found to
                            ' be Z-aware.
                            If Not isZAware Then
                                _gpMessages.ReplaceError(index, 2, StringTable.GetString(155871))
                            End If
                        ElseIf ZFromValue = StringTable.GetString(63496) Then
                            Dim gpParameter As IGPParameterEdit3 = DirectCast(paramvalues.Element(6), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            gpParameter = DirectCast(paramvalues.Element(7), IGPParameterEdit3)
                            gpParameter.Enabled = False
                            gpParameter = DirectCast(paramvalues.Element(8), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            gpParameter = DirectCast(paramvalues.Element(9), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            gpParameter = DirectCast(paramvalues.Element(10), IGPParameterEdit3)
                            gpParameter.Enabled = True
                        ElseIf ZFromValue = StringTable.GetString(154651) Then
                            Dim gpParameter As IGPParameterEdit3 = DirectCast(paramvalues.Element(6), IGPParameterEdit3)
                            gpParameter.Enabled = False
                            gpParameter = DirectCast(paramvalues.Element(7), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            gpParameter = DirectCast(paramvalues.Element(8), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            gpParameter = DirectCast(paramvalues.Element(9), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            gpParameter = DirectCast(paramvalues.Element(10), IGPParameterEdit3)
                            gpParameter.Enabled = True
                        ElseIf ZFromValue = StringTable.GetString(115555) Then
                            Dim gpParameter As IGPParameterEdit3 = DirectCast(paramvalues.Element(6), IGPParameterEdit3)
                            gpParameter.Enabled = False
                            gpParameter = DirectCast(paramvalues.Element(7), IGPParameterEdit3)
                            gpParameter.Enabled = False
                            gpParameter = DirectCast(paramvalues.Element(8), IGPParameterEdit3)
                            gpParameter.Enabled = False
                            gpParameter = DirectCast(paramvalues.Element(9), IGPParameterEdit3)
                            gpParameter.Enabled = False
                            gpParameter = DirectCast(paramvalues.Element(10), IGPParameterEdit3)
                            gpParameter.Enabled = False
                        End If
                    ElseIf index = 6 Then
                    ElseIf index = 7 Then
                    ElseIf index = 8 Then
                    ElseIf index = 9 Then
                    ElseIf index = 10 Then
                    ElseIf index = 11 Then
                    ElseIf index = 12 Then
                    ElseIf index = 13 Then
                    ElseIf index = 14 Then
                        ' Parameter 14 is defined as a GPBoolean, so its value converts directly.
                        ' Its true or false state decides whether 15 and 16 are enabled.
                        Dim xyLabelValue As IGPBoolean = output
                        Dim boolValue As Boolean = xyLabelValue.Value
                        If boolValue Then
                            Dim gpParameter As IGPParameterEdit3 = DirectCast(paramvalues.Element(15), IGPParameterEdit3)
                            gpParameter.Enabled = True
                            gpParameter = DirectCast(paramvalues.Element(16), IGPParameterEdit3)
                            gpParameter.Enabled = True
                        Else
                            Dim gpParameter As IGPParameterEdit3 = DirectCast(paramvalues.Element(15), IGPParameterEdit3)
                            gpParameter.Enabled = False
                            gpParameter = DirectCast(paramvalues.Element(16), IGPParameterEdit3)
                            gpParameter.Enabled = False
                        End If
                    ElseIf index = 15 Then
                    ElseIf index = 16 Then
                    ElseIf index = 17 Then
                    End If
                Else
                    ' An empty parameter 6 is an error only when parameter 5 is 63496. Parameter 5
                    ' is unpacked afresh here because output now holds parameter 6's value.
                    If index = 6 Then
                        Dim zFromValue As IGPParameter = DirectCast(paramvalues.Element(5), IGPParameter)
                        Dim zfromValueText As IGPValue = etUtilities.UnpackGPValue(zFromValue)
                        Dim zValueText As String = zfromValueText.GetAsText
                        If zValueText = StringTable.GetString(63496) Then
                            _gpMessages.ReplaceError(index, 2, _gpParameter.DisplayName & StringTable.GetString(155970))
                        End If
                    ElseIf index = 7 Then
                        Dim zFromValue As IGPParameter = DirectCast(paramvalues.Element(5), IGPParameter)
                        Dim zfromValueText As IGPValue = etUtilities.UnpackGPValue(zFromValue)
                        Dim zValueText As String = zfromValueText.GetAsText
                        If zValueText = StringTable.GetString(154651) Then
                            _gpMessages.ReplaceError(index, 2, _gpParameter.DisplayName & StringTable.GetString(155970))
                        End If
                    End If
                End If
            Next
            Return _gpMessages
        Catch ex As Exception
            ' Any exception in the pass is added as one general error after the messages already
            ' collected, and those partial messages are returned.
            _gpMessages.AddError(2, StringTable.GetString(138329) & Err.Description & StringTable.GetString(138336))
            Return _gpMessages
        End Try
    End Function

    ''' <summary>
    ''' Reads all 18 parameters by index and applies defaults to empty ones. It then packs them,
    ''' together with the layer's fields, spatial reference handling and colour style, into a
    ''' KmlLayerSettings for ExportToGoogle. Every early exit returns before a new file is written,
    ''' but an existing output is deleted before the spatial reference and license checks run.
    ''' </summary>
    Private Sub GPFunction_Execute(paramvalues As IArray, trackcancel As ITrackCancel, envMgr As IGPEnvironmentManager, message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        ' Stays 0 unless the transformation lookup changes it. It is stored as transDirection only
        ' when a transformation is needed.
        Dim directionTransParam As Integer
        Dim _inputFeatureClass As IFeatureClass = Nothing
        Try

            ' Replaces the stored array with this run's values; a later Validate on the same
            ' instance walks these.
            _arraySet = paramvalues

            Dim gpParameter As IGPParameter = DirectCast(paramvalues.Element(0), IGPParameter)
            output = gpParameter.Value
            ' Every parameter read below repeats this pattern: take Value and, when it is a
            ' variable, unpack it so the text and casts work on the underlying value.
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            Dim queryFilter As IQueryFilter = Nothing
            etUtilities.DecodeFeatureLayer(output, _inputFeatureClass, queryFilter)

            gpParameter = DirectCast(paramvalues.Element(1), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            Dim outputFormatPlusFile As String = output.GetAsText

            Dim gpSettings As IGeoProcessorSettings = DirectCast(envMgr, IGeoProcessorSettings)
            ' Existing output is handled first. With overwrite on, it is deleted with a warning,
            ' so a failure later in this run leaves neither the old nor a new file. With overwrite
            ' off, the run ends with an error.
            If etUtilities.Exists(output) Then
                If gpSettings.OverwriteOutput Then
                    message.AddWarning(outputFormatPlusFile & StringTable.GetString(138355))
                    etUtilities.Delete(output)
                Else
                    message.AddError(2, outputFormatPlusFile & StringTable.GetString(138418))
                    Exit Sub
                End If
            End If

            gpParameter = DirectCast(paramvalues.Element(2), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            Dim strLayerName As String = output.GetAsText

            gpParameter = DirectCast(paramvalues.Element(3), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            Dim strLayerNameField As String = output.GetAsText

            gpParameter = DirectCast(paramvalues.Element(4), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If

            ' Empty or non-numeric text becomes 0, and numeric text such as 40 becomes 40.
            Dim strLayerTransparency As Integer
            If IsNumeric(output.GetAsText) Then
                strLayerTransparency = CInt(output.GetAsText)
            Else
                strLayerTransparency = 0
            End If

            gpParameter = DirectCast(paramvalues.Element(5), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' Kept as text and compared later with the four coded Z source values.
            Dim strLayerZFrom As String = output.GetAsText

            gpParameter = DirectCast(paramvalues.Element(6), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            Dim strLayerZField As String = output.GetAsText

            gpParameter = DirectCast(paramvalues.Element(7), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' Zero when empty or non-numeric. Only the 154651 Z source uses it.
            Dim strLayerZSpecific As Double
            If IsNumeric(output.GetAsText) Then
                strLayerZSpecific = CDbl(output.GetAsText)
            Else
                strLayerZSpecific = 0
            End If

            gpParameter = DirectCast(paramvalues.Element(8), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' An empty value defaults to 150680, one of parameter 8's two codes.
            Dim strLayerAlti As String = output.GetAsText
            If strLayerAlti = String.Empty Then
                strLayerAlti = StringTable.GetString(150680)
            End If

            gpParameter = DirectCast(paramvalues.Element(9), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' An empty value defaults to 154934, which ExportToGoogle maps to altitude mode
            ' 156484.
            Dim strLayerZUnits As String = output.GetAsText
            If strLayerZUnits = String.Empty Then
                strLayerZUnits = StringTable.GetString(154934)
            End If

            gpParameter = DirectCast(paramvalues.Element(10), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' Parameter 10 is defined as a GPBoolean, so the value converts directly to
            ' IGPBoolean.
            Dim gpBooleanValue As IGPBoolean = output
            Dim boolLayerExtrusion As Boolean = gpBooleanValue.Value

            gpParameter = DirectCast(paramvalues.Element(11), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' An empty value defaults to 155106, which GetRGBColorFromString turns into RGB(0, 0,
            ' 255).
            Dim strLineColor As String = output.GetAsText
            If strLineColor = String.Empty Then
                strLineColor = StringTable.GetString(155106)
            End If

            gpParameter = DirectCast(paramvalues.Element(12), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' An empty value defaults to 155159, which maps to grey RGB(128, 128, 128).
            Dim strFillColor As String = output.GetAsText
            If strFillColor = String.Empty Then
                strFillColor = StringTable.GetString(155159)
            End If


            gpParameter = DirectCast(paramvalues.Element(13), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' The label scale defaults to 1 when the text is empty or non-numeric.
            Dim dblLayerLabelScale As Double
            If IsNumeric(output.GetAsText) Then
                dblLayerLabelScale = CDbl(output.GetAsText)
            Else
                dblLayerLabelScale = 1
            End If

            gpParameter = DirectCast(paramvalues.Element(14), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            gpBooleanValue = output
            Dim boolLayerXYLabel As Boolean = gpBooleanValue.Value

            gpParameter = DirectCast(paramvalues.Element(15), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' An empty value defaults to 64992, one of the twelve codes in parameter 15's domain.
            Dim strLayerLXYLabelCoord As String = output.GetAsText
            If strLayerLXYLabelCoord = String.Empty Then
                strLayerLXYLabelCoord = StringTable.GetString(64992)
            End If

            gpParameter = DirectCast(paramvalues.Element(16), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' The XY label scale defaults to 1 in the same way.
            Dim dblLayerLXYLabelCoord As Double
            If IsNumeric(output.GetAsText) Then
                dblLayerLXYLabelCoord = CDbl(output.GetAsText)
            Else
                dblLayerLXYLabelCoord = 1
            End If

            gpParameter = DirectCast(paramvalues.Element(17), IGPParameter)
            output = gpParameter.Value
            If TypeOf output Is IGPVariable Then
                output = etUtilities.UnpackGPValue(output)
            End If
            ' An empty line width becomes 6. Any other text goes straight to CInt, which relies on
            ' the 0 to 15 domain for sensible values.
            Dim intLineWidth As Integer
            If Len(output.GetAsText) = 0 Then
                intLineWidth = 6
            Else
                intLineWidth = CInt(output.GetAsText)
            End If

            ' Collects every setting that ExportToGoogle and the ErrorReporter KML helpers read,
            ' so the export receives one object.
            Dim stylePopupArray As New ErrorReporter.KmlLayerSettings

            Dim layerType As String = String.Empty
            ' An empty layer name falls back to the feature class alias.
            stylePopupArray.layerName = If(strLayerName = String.Empty, _inputFeatureClass.AliasName, strLayerName)
            ' Each of the four geometry types gets its own type string. Any other geometry leaves
            ' layerType empty, which matches no style branch below.
            If _inputFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                layerType = StringTable.GetString(8814)
            ElseIf _inputFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then
                layerType = StringTable.GetString(8981)
            ElseIf _inputFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint Then
                layerType = StringTable.GetString(53988)
            ElseIf _inputFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Then
                layerType = StringTable.GetString(16102)
            End If
            stylePopupArray.layerType = layerType
            stylePopupArray.layerFC = _inputFeatureClass
            Dim deGeoDataset As IGeoDataset = _inputFeatureClass
            ' The layer's spatial reference decides whether features need a transformation into
            ' the 4326 system built just below.
            Dim pSpatRef As ISpatialReference2 = deGeoDataset.SpatialReference
            stylePopupArray.spatialReference = pSpatRef
            Dim _environment As ISpatialReferenceEnvironment = New SpatialReferenceEnvironment
            Dim _GeoSRWGS84 As IGeographicCoordinateSystem = _environment.CreateGeographicCoordinateSystem(4326)
            Dim _GeoCoordSysWGS84 As ISpatialReference2 = _GeoSRWGS84
            ' A false origin at -180, -90 with 1,000,000 units per degree gives an XY resolution
            ' of 0.000001 degrees over the full longitude and latitude range.
            _GeoCoordSysWGS84.SetFalseOriginAndUnits(-180.0, -90.0, 1000000.0)
            ' Both exits come after any existing output was deleted. A layer with no spatial
            ' reference, or an unknown one, ends the run with no file and an error.
            If pSpatRef Is Nothing Then message.AddError(2, StringTable.GetString(156009)) : Exit Sub
            If TypeOf pSpatRef Is IUnknownCoordinateSystem Then message.AddError(2, StringTable.GetString(156009)) : Exit Sub

            ' The FactoryCode match skips AreSpatialReferencesEqual. A layer already in 4326 needs
            ' no transformation, so transParam stays Nothing.
            If pSpatRef.FactoryCode = _GeoCoordSysWGS84.FactoryCode Then
                stylePopupArray.transParam = Nothing
                stylePopupArray.projectionType = StringTable.GetString(63295)
            ElseIf ErrorReporter.AreSpatialReferencesEqual(pSpatRef, _GeoCoordSysWGS84) = False Then
                stylePopupArray.transParam = ErrorReporter.GetTransformation(pSpatRef, _GeoCoordSysWGS84, directionTransParam)
                stylePopupArray.projectionType = StringTable.GetString(63359)
                stylePopupArray.transDirection = directionTransParam
            Else
                stylePopupArray.transParam = Nothing
                stylePopupArray.projectionType = StringTable.GetString(63069)
            End If

            ' hasZ comes from the shape field's geometry definition, not from the features
            ' themselves.
            Dim shapeFieldName As String = _inputFeatureClass.ShapeFieldName
            Dim gpFields As IFields
            gpFields = _inputFeatureClass.Fields
            Dim fieldIndex As Integer = gpFields.FindField(shapeFieldName)
            Dim fieldGeometryDef As IGeometryDef
            Dim field As IField = gpFields.Field(fieldIndex)
            fieldGeometryDef = field.GeometryDef
            If fieldGeometryDef.HasZ Then
                stylePopupArray.hasZ = True
            Else
                stylePopupArray.hasZ = False
            End If
            ' layerFields gets every field except blob, geometry and date fields. numFields keeps
            ' those whose type is at or below esriFieldTypeDouble in the enumeration, which means
            ' small integer, integer, single and double.
            stylePopupArray.layerFields = New List(Of String)
            stylePopupArray.numFields = New List(Of String)
            For index As Integer = 0 To gpFields.FieldCount - 1
                Dim currentField As IField = gpFields.Field(index)
                If currentField.Type <> esriFieldType.esriFieldTypeBlob And currentField.Type <> esriFieldType.esriFieldTypeGeometry And currentField.Type <> esriFieldType.esriFieldTypeDate Then
                    stylePopupArray.layerFields.Add(currentField.Name)
                    If currentField.Type <= esriFieldType.esriFieldTypeDouble Then
                        stylePopupArray.numFields.Add(currentField.Name)
                    End If
                End If
            Next

            stylePopupArray.layerNameField = strLayerNameField
            stylePopupArray.layerTransparency = strLayerTransparency
            stylePopupArray.layerZFrom = strLayerZFrom
            ' layerZValue holds either the fixed number as text (12.5 becomes "12.5") or the
            ' chosen field name; for the other two Z sources it is left unset. ExportToGoogle
            ' turns the text back into a Double with CDbl only for the fixed-number source.
            If strLayerZFrom = StringTable.GetString(154651) Then
                stylePopupArray.layerZValue = strLayerZSpecific.ToString()
            ElseIf strLayerZFrom = StringTable.GetString(63496) Then
                stylePopupArray.layerZValue = strLayerZField
            End If
            ' Parameter 8's value goes into layerZUnits and parameter 9's into settingAltitude.
            ' ExportToGoogle reads settingAltitude to choose the altitude mode.
            stylePopupArray.layerZUnits = strLayerAlti
            stylePopupArray.settingAltitude = strLayerZUnits
            stylePopupArray.bExtrude = boolLayerExtrusion
            stylePopupArray.bLabel = boolLayerXYLabel
            stylePopupArray.labelSymbol = strLayerLXYLabelCoord
            stylePopupArray.labelScale = dblLayerLXYLabelCoord
            ' The style dictionary always holds key 63026. Key 63069 is added only for the three
            ' geometry types handled below.
            Dim kmlStyleDictionary As New Dictionary(Of String, String)
            kmlStyleDictionary.Add(StringTable.GetString(63026), StringTable.GetString(63069))
            ' Both colours are converted to hex with the same transparency value.
            Dim lineColorRGB As IColor = GetRGBColorFromString(strLineColor)
            Dim fillColorRGB As IColor = GetRGBColorFromString(strFillColor)
            Dim lineColorHex As String = ErrorReporter.ConvertRgbColorToHex(lineColorRGB, strLayerTransparency)
            Dim fillColorHex As String = ErrorReporter.ConvertRgbColorToHex(fillColorRGB, strLayerTransparency)
            ' The stored value is fill colour hex, separator, line colour hex, separator, scale.
            ' Polyline and polygon layers use the label scale (parameter 13) and point layers use
            ' the XY label scale (parameter 16). Multipoint layers (53988) match no branch, so
            ' they get no entry under key 63069.
            If layerType = StringTable.GetString(8981) Then
                Dim scaleString As String = CStr(dblLayerLabelScale)
                kmlStyleDictionary.Add(StringTable.GetString(63069), fillColorHex & StringTable.GetString(52233) & lineColorHex & StringTable.GetString(52233) & scaleString)
            ElseIf layerType = StringTable.GetString(16102) Then
                Dim scaleString As String = CStr(dblLayerLXYLabelCoord)
                kmlStyleDictionary.Add(StringTable.GetString(63069), fillColorHex & StringTable.GetString(52233) & lineColorHex & StringTable.GetString(52233) & scaleString)
            ElseIf layerType = StringTable.GetString(8814) Then
                Dim scaleString As String = CStr(dblLayerLabelScale)
                kmlStyleDictionary.Add(StringTable.GetString(63069), fillColorHex & StringTable.GetString(52233) & lineColorHex & StringTable.GetString(52233) & scaleString)
            End If
            stylePopupArray.styleDictionary = kmlStyleDictionary

            ' Two gates run after the settings are built and before the export. Each reports
            ' through ErrorReporter.ShowError and returns with no file written, adding nothing to
            ' the tool's message list.
            If Not (2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) = 10) Then
                ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If

            If Not LicenseChecker.IsLicenseValid(LicenseChecker.GetLicenseKey()) Then
                ErrorReporter.ShowError(StringTable.GetString(148))
                Exit Sub
            End If


            Dim transType As String = String.Empty
            ' ExportToGoogle returns False after a cancellation as well as after an exception, and
            ' either case adds this error. transType is still empty here, so the message is the
            ' string-table text alone.
            Dim successfulGPProcess As Boolean = ExportToGoogle(_inputFeatureClass, outputFormatPlusFile, stylePopupArray, intLineWidth)
            If successfulGPProcess = False Then
                message.AddError(2, StringTable.GetString(156009) & transType)
                Exit Sub
            End If
        Catch ex As Exception
            ' Any exception while reading parameters or building settings ends the run with one
            ' error that carries the exception description.
            message.AddError(2, StringTable.GetString(156108) & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the whole layer with an XmlTextWriter: a document header and styles from the
    ''' ErrorReporter helpers, then one element per feature via CreateKMLFeature, using the 4326
    ''' system built here. When the output's last three characters, upper-cased, equal 156169, the
    ''' XML goes to a fresh temporary folder, is zipped into the requested path, and the folder is
    ''' deleted. Returns True when the loop finished, and False when the user cancelled or an
    ''' exception occurred.
    ''' </summary>
    Friend Function ExportToGoogle(ByRef currentFC As IFeatureClass, kmlLayerPath As String, ByRef kmlArrays As ErrorReporter.KmlLayerSettings, intLineWidth As Integer) As Boolean
        Dim _progressDialog As IProgressDialog2 = Nothing
        Dim kmlXMLTextWriter As XmlTextWriter = Nothing
        Dim kmlFeatures As IFeatureCursor = Nothing
        Try
            Dim workspacePath As String = String.Empty
            ' Three characters and no dot: a path ending in a.Txt gives TXT, whereas Validate
            ' compares four characters.
            Dim kmlExt As String = UCase(Right(kmlLayerPath, 3))

            Dim kmlXMLPath As String
            If kmlExt = StringTable.GetString(156169) Then
                Dim ETTempFolder = TempPathHelpers.GetTemporaryResultsFolder()
                Dim kmlInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(kmlLayerPath)
                ' The folder name is the output's file name minus its last four characters, so
                ' roads.xyz gives roads, placed under the temporary results folder and joined with
                ' string 54098.
                workspacePath = ETTempFolder & StringTable.GetString(54098) & Left(kmlInfo.Name, Len(kmlInfo.Name) - 4)

                ' If that folder exists, numeric suffixes are tried from 1 upward until one is
                ' free: with roads and roads1 present, roads2 is created. The export therefore
                ' always writes into a folder it has just created.
                Dim newFolderIndex As Integer = 1
                If My.Computer.FileSystem.DirectoryExists(workspacePath) Then
                    Dim folderPath As String = workspacePath & newFolderIndex.ToString
                    Do While My.Computer.FileSystem.DirectoryExists(folderPath)
                        newFolderIndex = newFolderIndex + 1
                        folderPath = workspacePath & newFolderIndex.ToString
                    Loop
                    My.Computer.FileSystem.CreateDirectory(folderPath)
                    workspacePath = folderPath
                Else
                    My.Computer.FileSystem.CreateDirectory(workspacePath)
                End If
                ' The XML file inside the temporary folder gets a fixed name from string 156176,
                ' and only this file goes into the archive.
                kmlXMLPath = workspacePath & StringTable.GetString(156176)
            Else
                ' Any other ending writes the XML straight to the requested path, with no archive
                ' step.
                kmlXMLPath = kmlLayerPath
            End If


            ' This is the same 4326 system with the same precision that Execute builds, and it is
            ' passed to CreateKMLFeature for every feature.
            Dim pEnvironment As ISpatialReferenceEnvironment = New SpatialReferenceEnvironment
            Dim pGeoSRWGS84 As IGeographicCoordinateSystem = pEnvironment.CreateGeographicCoordinateSystem(4326)
            Dim pGeoCoordSysWGS84 As ISpatialReference2 = pGeoSRWGS84
            pGeoCoordSysWGS84.SetFalseOriginAndUnits(-180.0, -90.0, 1000000.0)

            'Set up progress bar
            Dim _trackCancel As ITrackCancel = New CancelTracker
            ' CheckTime sets how often, in milliseconds, Continue actually checks for
            ' cancellation.
            _trackCancel.CheckTime = 10
            Dim dialogFactory As IProgressDialogFactory = New ProgressDialogFactory
            _progressDialog = dialogFactory.Create(_trackCancel, 0)
            Dim caption As String = StringTable.GetString(156193)
            With _progressDialog
                .CancelEnabled = True
                .Title = caption
                .Description = StringTable.GetString(85332)
                .Animation = ESRI.ArcGIS.Framework.esriProgressAnimationTypes.esriProgressSpiral
            End With

            Dim exportSuccessful As Boolean = True
            ' The writer produces UTF-8 with indented formatting. The root element gets one
            ' attribute, and the element opened after it holds the name, flag and description
            ' elements, the styles, and the feature container.
            kmlXMLTextWriter = New XmlTextWriter(kmlXMLPath, System.Text.Encoding.UTF8)
            kmlXMLTextWriter.Formatting = Formatting.Indented
            kmlXMLTextWriter.WriteStartDocument()
            kmlXMLTextWriter.WriteStartElement(StringTable.GetString(156274))
            kmlXMLTextWriter.WriteAttributeString(StringTable.GetString(156281), StringTable.GetString(156292))
            kmlXMLTextWriter.WriteStartElement(StringTable.GetString(156353))

            kmlXMLTextWriter.WriteElementString(StringTable.GetString(63286), StringTable.GetString(156370))
            kmlXMLTextWriter.WriteElementString(StringTable.GetString(156397), StringTable.GetString(51090))
            kmlXMLTextWriter.WriteElementString(StringTable.GetString(156406), StringTable.GetString(156429))
            ' The style lookup from CreateKMLStyleArray goes to AddKMLStyle, so every style
            ' element is written before any feature.
            Dim styleArray As Dictionary(Of String, String) = ErrorReporter.CreateKMLStyleArray()

            'AddStyle
            ErrorReporter.AddKMLStyle(kmlArrays, kmlXMLTextWriter, styleArray)
            ErrorReporter.CreateLayerStyleName(kmlArrays, kmlXMLTextWriter)

            ' Altitude settings are decided once for the whole layer, and zFromValue is nonzero
            ' only for the fixed-number Z source. The 115555 source, or a settingAltitude other
            ' than its two codes, selects mode 156534 and switches zFromAlti to 51090. Otherwise
            ' 154934 selects 156484 and 154951 selects 156501, and only in those two cases does
            ' extrusion switch zExtrudeMode to 51090.
            Dim zFromValue As Double = 0
            Dim zAltiMode As String = String.Empty
            Dim zExtrudeMode As String = StringTable.GetString(61621)
            Dim zFromAlti As String = StringTable.GetString(61621)
            If kmlArrays.layerZFrom = StringTable.GetString(154651) Then
                zFromValue = CDbl(kmlArrays.layerZValue)
            End If
            If kmlArrays.layerZFrom <> StringTable.GetString(115555) Then
                If kmlArrays.settingAltitude = StringTable.GetString(154934) Then
                    zAltiMode = StringTable.GetString(156484)
                    If kmlArrays.bExtrude Then
                        zExtrudeMode = StringTable.GetString(51090)
                    End If
                ElseIf kmlArrays.settingAltitude = StringTable.GetString(154951) Then
                    zAltiMode = StringTable.GetString(156501)
                    If kmlArrays.bExtrude Then
                        zExtrudeMode = StringTable.GetString(51090)
                    End If
                Else
                    zAltiMode = StringTable.GetString(156534)
                    zFromAlti = StringTable.GetString(51090)
                End If
            Else
                zAltiMode = StringTable.GetString(156534)
                zFromAlti = StringTable.GetString(51090)
            End If

            Dim shapeFeatureIndex As Integer = 0
            ' The cursor is non-recycling, so each IFeature it returns is a separate object. It is
            ' released in Finally on every path.
            kmlFeatures = currentFC.Search(Nothing, False)

            ' Container element for the features, named after the layer. It is closed by the first
            ' WriteEndElement after the loop.
            kmlXMLTextWriter.WriteStartElement(StringTable.GetString(113092))
            kmlXMLTextWriter.WriteElementString(StringTable.GetString(63286), kmlArrays.layerName)
            kmlXMLTextWriter.WriteElementString(StringTable.GetString(156397), StringTable.GetString(61621))

            ' FeatureCount with no filter sets the progress range. For 3 features the message
            ' shows 0, 1 and 2 against 3, because the index is incremented after each feature is
            ' written.
            Dim _featureCount As Integer = currentFC.FeatureCount(Nothing)
            Dim _progressor As IStepProgressor = _progressDialog
            With _progressor
                .MinRange = 0
                .MaxRange = _featureCount
                .StepValue = 1
            End With

            Dim featureType As String = kmlArrays.layerName
            Dim catFeature As IFeature = kmlFeatures.NextFeature()
            Do While Not (catFeature Is Nothing)
                _progressor.Message = CStr(shapeFeatureIndex) & StringTable.GetString(55739) & CStr(_featureCount) & StringTable.GetString(156561)
                ' Continue is checked before each feature. Once it returns False the loop stops
                ' without writing the feature in hand, and exportSuccessful stays False; the
                ' method still closes the file and, if needed, zips the partial result before
                ' returning False.
                exportSuccessful = _trackCancel.Continue()
                _progressor.Step()
                If exportSuccessful = False Then Exit Do

                ' featureType holds the layer name, not the geometry type string.
                ErrorReporter.CreateKMLFeature(catFeature, kmlArrays, kmlXMLTextWriter, intLineWidth, zFromValue, zAltiMode, zExtrudeMode, zFromAlti, featureType, pGeoCoordSysWGS84)
                catFeature = kmlFeatures.NextFeature()

                shapeFeatureIndex = shapeFeatureIndex + 1
            Loop

            ' These two calls close the feature container and then the element opened right after
            ' the root. Flush and Close then release the file so it can be added to the archive.
            kmlXMLTextWriter.WriteEndElement() 'end of KML Document
            kmlXMLTextWriter.WriteEndElement() 'end of KML folder
            kmlXMLTextWriter.Flush()
            kmlXMLTextWriter.Close()

            Dim zipFile As IZipArchive
            ' The archive step runs only for the 156169 ending. The archive is created at the
            ' requested output path and holds the single XML file, after which the temporary
            ' folder is deleted with all its contents.
            If kmlExt = StringTable.GetString(156169) Then
                zipFile = New ZipArchive
                zipFile.CreateArchive(kmlLayerPath)
                zipFile.AddFile(kmlXMLPath)
                zipFile.CloseArchive()
                My.Computer.FileSystem.DeleteDirectory(workspacePath, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If

            ' The dialog is hidden after a cancellation as well as after a full export.
            _progressDialog.HideDialog()
            Return exportSuccessful
        Catch ex As Exception
            ' Errors here are shown through ErrorReporter.ShowError, and the writer and dialog are
            ' closed if they were created. Returning False makes Execute add its own error message
            ' as well.
            ErrorReporter.ShowError(StringTable.GetString(156108) & Err.Description)
            If kmlXMLTextWriter IsNot Nothing Then kmlXMLTextWriter.Close()
            If _progressDialog IsNot Nothing Then _progressDialog.HideDialog()
            Return False
        Finally
            ' Runs on every path, including after a cancellation or an exception, so the cursor's
            ' COM object is released.
            ErrorReporter.ReleaseComObject(kmlFeatures)
        End Try

    End Function

    ''' <summary>
    ''' Maps the nine colour codes to fixed RGB values, and anything else, including an empty
    ''' string, becomes grey 128,128,128, the same as 155159. The VB RGB function packs red into the
    ''' low byte, so RGB(0, 0, 255) is 16711680 and RGB(255, 0, 0) is 255.
    ''' </summary>
    Private Function GetRGBColorFromString(colorcoded As String) As IColor
        Dim newRgbColor As IColor = New RgbColor
        If colorcoded = StringTable.GetString(155084) Then
            newRgbColor.RGB = RGB(255, 255, 255)
        ElseIf colorcoded = StringTable.GetString(155115) Then
            newRgbColor.RGB = RGB(255, 0, 0)
        ElseIf colorcoded = StringTable.GetString(155095) Then
            newRgbColor.RGB = RGB(0, 255, 0)
        ElseIf colorcoded = StringTable.GetString(155106) Then
            newRgbColor.RGB = RGB(0, 0, 255)
        ElseIf colorcoded = StringTable.GetString(155122) Then
            newRgbColor.RGB = RGB(0, 255, 255)
        ElseIf colorcoded = StringTable.GetString(155131) Then
            newRgbColor.RGB = RGB(255, 0, 255)
        ElseIf colorcoded = StringTable.GetString(155146) Then
            newRgbColor.RGB = RGB(255, 255, 0)
        ElseIf colorcoded = StringTable.GetString(155168) Then
            newRgbColor.RGB = RGB(0, 0, 0)
        ElseIf colorcoded = StringTable.GetString(155159) Then
            newRgbColor.RGB = RGB(128, 128, 128)
        Else
            newRgbColor.RGB = RGB(128, 128, 128)
        End If
        Return newRgbColor
    End Function

#End Region

End Class
End Namespace
