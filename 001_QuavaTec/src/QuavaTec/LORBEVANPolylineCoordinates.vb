' Exposes a geoprocessing tool that takes a polyline feature layer and has CoordinateWriter
' compute coordinates for its lines. The settings are a distance interval, a unit choice, a
' precision and an end-points-only flag. ParameterInfo defines six parameters in a fixed order,
' and Validate and Execute both read them by position, so indexes 0 to 5 must stay in step across
' all three. Validate runs the framework's internal checks, then adds the fields a run would
' create to a copy of the input's schema and packs that copy into the derived output. Execute
' unpacks each value, fills defaults for empty optional ones, and passes everything to
' CoordinateWriter.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Carto

Namespace QuavaTec
Public Class LORBEVANPolylineCoordinates
    Implements IGPFunction
    ''' <summary>
    ''' Scratch holder for whichever parameter value is being read; Validate and Execute overwrite
    ''' it for each parameter in turn, so it carries nothing meaningful between calls.
    ''' </summary>
    Private m_value As IGPValue
    ''' <summary>
    ''' Reference parameter list. Validate fills it from ParameterInfo the first time it is still
    ''' Nothing. Execute replaces it with the run-time values, so a later Validate on the same
    ''' instance uses those as the reference for internal validation.
    ''' </summary>
    Private m_paramvalues As IArray
    ''' <summary>
    ''' One GPUtilities per tool instance, used to unpack, decode, pack and internally validate
    ''' parameter values.
    ''' </summary>
    Private m_gpUtilities As IGPUtilities = New GPUtilities

#Region "IGPFunction Members"

    Public ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            DisplayName = "Polyline Coordinates"
        End Get
    End Property

    Public ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName(44)
        End Get
    End Property

    Public ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 1143
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help file is looked up as Help.chm in the running application's directory.
            HelpFile = My.Application.Info.DirectoryPath & "\Help.chm"
        End Get
    End Property

    Public ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            MetadataFile = "ETGW_ET_PolylineCoordinates.xml"
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "LORBEVANPolylineCoordinates"
        End Get
    End Property

    Public ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing means no custom dialog is supplied, so the standard geoprocessing
            ' dialog is used.
            DialogCLSID = Nothing
        End Get
    End Property

    Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed

        ' Always reports licensed here; the check that can stop a run is in Execute.
        IsLicensed = True

    End Function

    ''' <summary>
    ''' The order in which parameters are added fixes their indexes: 0 layer, 1 interval, 2 units, 3
    ''' precision, 4 end-points flag and 5 output. Validate and Execute read by these indexes, so
    ''' inserting or reordering a parameter means changing both. Any exception while building the
    ''' list returns Nothing instead of a partial list.
    ''' </summary>
    Public ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try

                Dim paramarr As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim pGPfeltyp As IGPFeatureClassDomain
                Dim pGPParam As IGPParameterEdit = New GPParameter

                ' Input Polyline Layer 
                pGPfeltyp = New GPFeatureClassDomain
                ' Only polyline feature layers are accepted as input.
                pGPfeltyp.AddType(esriGeometryType.esriGeometryPolyline)
                pGPParam.DataType = New GPFeatureLayerType
                pGPParam.Domain = pGPfeltyp
                pGPParam.Value = New GPFeatureLayer
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = "Input Polyline Layer"
                pGPParam.Name = "in_plyLayer"
                pGPParam.Enabled = True
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paramarr.Add(pGPParam)

                ' Distance Interval
                pGPParam = New GPParameter
                pGPParam.DataType = New GPDoubleType
                pGPParam.Value = New GPDouble
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = "Distance Interval"
                pGPParam.Enabled = True
                pGPParam.Name = "in_distInterval"
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                Dim pGPNumDom As IGPNumericDomain
                pGPNumDom = New GPNumericDomain
                pGPNumDom.AllowEmpty = False
                pGPNumDom.LowLimit = 0
                pGPNumDom.LowLimitInclusive = True
                ' The interval must lie between 0 and 1 with both ends inclusive, and the domain
                ' does not allow it to be empty.
                pGPNumDom.SetHighLimit(True, 1)
                pGPParam.Domain = pGPNumDom
                paramarr.Add(pGPParam)

                ' Distance Units
                pGPParam = New GPParameter
                pGPParam.DataType = New GPStringType
                pGPParam.Value = New GPString
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = "Distance Units"
                pGPParam.Enabled = True
                pGPParam.Name = "in_distUnits"
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pGPParam.AddDependency("in_plyLayer")
                Dim pGPCVDom As IGPCodedValueDomain
                pGPCVDom = New GPCodedValueDomain
                pGPCVDom.AddStringCode(ET_Angles, ET_Angles)
                pGPCVDom.AddStringCode(ET_DD, ET_DD)
                pGPCVDom.AddStringCode(ET_DMS, ET_DMS)
                ' The empty code lets the optional unit be left blank; Execute treats blank as
                ' ET_DD, and Validate's field preview does the same.
                pGPCVDom.AddStringCode("", "")
                pGPParam.Domain = pGPCVDom
                paramarr.Add(pGPParam)

                ' Precision
                pGPParam = New GPParameter
                pGPParam.DataType = New GPDoubleType
                pGPParam.Value = New GPDouble
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = "Precision"
                pGPParam.Enabled = True
                pGPParam.Name = "in_Precision"
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pGPNumDom = New GPNumericDomain
                pGPNumDom.AllowEmpty = False
                pGPNumDom.LowLimit = 0
                pGPNumDom.LowLimitInclusive = True
                ' Precision is limited to 0 through 8 inclusive; Execute uses 2 when it is left
                ' empty.
                pGPNumDom.SetHighLimit(True, 8)
                pGPParam.Domain = pGPNumDom
                paramarr.Add(pGPParam)

                ' End Points Only
                pGPParam = New GPParameter
                pGPParam.DataType = New GPBooleanType
                pGPParam.Value = New GPBoolean
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGPParam.DisplayName = "End Points Only"
                pGPParam.Enabled = True
                pGPParam.Name = "in_endsOnly"
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                paramarr.Add(pGPParam)

                ' Output Point Features
                pGPParam = New GPParameter
                pGPParam.DataType = New GPFeatureLayerType
                pGPParam.Value = New GPFeatureLayer
                pGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pGPParam.DisplayName = "Output Point Features"
                pGPParam.Enabled = True
                pGPParam.Name = "out_ptFeatures"
                ' Derived, so the user never supplies it; Validate packs a copy of the input with
                ' the preview fields into it at index 5.
                pGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeDerived
                paramarr.Add(pGPParam)

                ParameterInfo = paramarr

            Catch ex As Exception
                ParameterInfo = Nothing
            End Try
        End Get
    End Property

    Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim GPMessages As IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessages
        Dim pGPParam As IGPParameter
        Dim pGPvalue As IGPValue = Nothing
        Dim pTestGPparam As IGPParameter
        Dim pOutGPParam As IGPParameter
        Dim pDEtable As IDETable = Nothing
        Dim strZ As String = String.Empty
        Dim pGpMsg As IGPMessage
        Dim pCloneGPValue As IClone = Nothing
        Dim pNewGPValue As IGPValue = Nothing
        Dim pNewDETab As IDETable = Nothing

        Try

            ErrorReporter.ClearErrors()

            If m_paramvalues Is Nothing Then m_paramvalues = Me.ParameterInfo

            ' Internal validation
            GPMessages = Me.m_gpUtilities.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            ' Index order matters here. Case 0 captures the input value and its table, case 1
            ' computes the field prefix, and case 2 uses both. pGPvalue and strZ are locals of
            ' this call, so they start empty on every validation.
            Dim idx As Integer
            For idx = 0 To m_paramvalues.Count - 1

                pGPParam = CType(m_paramvalues.Element(idx), IGPParameter)
                pTestGPparam = CType(paramvalues.Element(idx), IGPParameter)
                ' Each value is unpacked from the incoming array, so model variables resolve to
                ' their actual value before they are checked.
                m_value = Me.m_gpUtilities.UnpackGPValue(pTestGPparam)

                ' Get the Error Message
                pGpMsg = GPMessages.GetMessage(idx)

                Select Case idx
                    Case 0 ' in_plyLayer

                        ' Make sure a value has been set for input polyline feature layer.
                        If Not m_value.IsEmpty Then

                            ' The table is decoded only for an existing dataset; otherwise
                            ' pGPvalue stays Nothing and case 2 adds no fields.
                            If Me.m_gpUtilities.Exists(m_value) Then
                                Dim pStr As String = m_value.GetAsText()
                                If pStr.Contains(":") Then
                                    pStr = pStr.Substring(0, pStr.LastIndexOf(":"))
                                End If
                                pGPvalue = m_value
                                pDEtable = Me.m_gpUtilities.DecodeDETable(pGPvalue)
                            End If

                        End If

                    Case 1 ' in_distInterval
                        ' If the interval is empty, strZ keeps String.Empty and case 2 skips field
                        ' creation entirely.
                        If Not m_value.IsEmpty Then
                            If m_value.GetAsText.Length = 0 Then
                                strZ = String.Empty
                            Else
                                ' The interval is rounded with Math.Round, which rounds halves to
                                ' even, into a prefix the writer gives the same fields.
                                strZ = CoordinateWriter.IntervalFieldPrefix(CDbl(m_value.GetAsText))
                            End If
                        End If

                    Case 2 ' in_distUnits

                        ' Fields are previewed only when the input decoded and a prefix was
                        ' computed.
                        If pGPvalue IsNot Nothing AndAlso strZ <> String.Empty Then

                            ' Clone it to get a copy to work with.
                            pCloneGPValue = CType(pGPvalue, IClone)
                            ' Cloning puts the added fields into a copy, so the input parameter's
                            ' own schema is left untouched.
                            pNewGPValue = CType(pCloneGPValue.Clone, IGPValue)
                            pNewDETab = Me.m_gpUtilities.DecodeDETable(pNewGPValue)

                            ' Add fields
                            Dim strUnit As String = m_value.GetAsText
                            Dim pFieldsEdit As IFieldsEdit = CType(pNewDETab.Fields, IFieldsEdit)
                            Dim fldIdx As Integer
                            Dim pField As IFieldEdit

                            Select Case strUnit
                                Case ET_Angles
                                    ' Each field is added only when FindField returns -1, so
                                    ' repeated validation passes, or an input that already carries
                                    ' the field, do not create a duplicate name. For example, with
                                    ' ET_Angles a prefix P yields the double fields P_AZTH and
                                    ' P_DIST.
                                    fldIdx = pFieldsEdit.FindField(strZ & "_AZTH")
                                    If fldIdx = -1 Then
                                        pField = New Field
                                        pField.Name = strZ & "_AZTH"
                                        pField.Type = esriFieldType.esriFieldTypeDouble
                                        pFieldsEdit.AddField(pField)
                                    End If

                                    fldIdx = pFieldsEdit.FindField(strZ & "_DIST")
                                    If fldIdx = -1 Then
                                        pField = New Field
                                        pField.Name = strZ & "_DIST"
                                        pField.Type = esriFieldType.esriFieldTypeDouble
                                        pFieldsEdit.AddField(pField)
                                    End If

                                ' An empty unit runs as ET_DD, so it gets the same X and Y fields.
                                Case ET_DD, String.Empty
                                    fldIdx = pFieldsEdit.FindField(strZ & "_X")
                                    If fldIdx = -1 Then
                                        pField = New Field
                                        pField.Name = strZ & "_X"
                                        pField.Type = esriFieldType.esriFieldTypeDouble
                                        pFieldsEdit.AddField(pField)
                                    End If

                                    fldIdx = pFieldsEdit.FindField(strZ & "_Y")
                                    If fldIdx = -1 Then
                                        pField = New Field
                                        pField.Name = strZ & "_Y"
                                        pField.Type = esriFieldType.esriFieldTypeDouble
                                        pFieldsEdit.AddField(pField)
                                    End If


                                ' DMS values are text, so these two fields are string type, unlike
                                ' the double fields used for the other units.
                                Case ET_DMS

                                    fldIdx = pFieldsEdit.FindField(strZ & "_X_DMS")
                                    If fldIdx = -1 Then
                                        pField = New Field
                                        pField.Name = strZ & "_X_DMS"
                                        pField.Type = esriFieldType.esriFieldTypeString
                                        pFieldsEdit.AddField(pField)
                                    End If

                                    fldIdx = pFieldsEdit.FindField(strZ & "_Y_DMS")
                                    If fldIdx = -1 Then
                                        pField = New Field
                                        pField.Name = strZ & "_Y_DMS"
                                        pField.Type = esriFieldType.esriFieldTypeString
                                        pFieldsEdit.AddField(pField)
                                    End If

                            End Select

                            ' Index 5 is out_ptFeatures in ParameterInfo's order.
                            pOutGPParam = CType(paramvalues.Element(5), IGPParameter)

                            ' Writes the edited field collection back to the cloned table before
                            ' it is packed.
                            pNewDETab.Fields = pFieldsEdit

                            ' Packing the clone into the derived output lets the output carry the
                            ' new fields' schema before Execute runs.
                            Me.m_gpUtilities.PackGPValue(pNewGPValue, pOutGPParam)

                        End If

                    ' Precision, the end-points flag and the output get no checks beyond internal
                    ' validation.
                    Case 3 ' Precision

                    Case 4 ' End only end points

                    Case 5 ' out_ptFeatures

                End Select

            Next

            Validate = GPMessages

        Catch
            ' The failure text is appended to whatever messages exist so far, and those messages
            ' are still returned.
            GPMessages.AddError(2, "An error has occured during validation. " & Err.Description & ".")
            Validate = GPMessages
        End Try

    End Function

    Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim pFClass As IFeatureClass = Nothing
        Dim pGpBool As IGPBoolean
        Dim dblDist As Double
        Dim intPrec As Integer

        Try

            ' The run-time array is kept as m_paramvalues, which any later Validate on this
            ' instance reuses.
            m_paramvalues = paramvalues
            Dim pGpParam As IGPParameter = m_paramvalues.Element(0)
            m_value = pGpParam.Value
            ' Values may arrive wrapped as GP variables, for example from a model, so each one is
            ' unpacked before it is read.
            If TypeOf m_value Is IGPVariable Then m_value = Me.m_gpUtilities.UnpackGPValue(m_value)
            Dim pQFilter As IQueryFilter = Nothing
            ' Decoding yields the layer's feature class and a query filter; only pFClass is passed
            ' on to CoordinateWriter.
            Me.m_gpUtilities.DecodeFeatureLayer(m_value, pFClass, pQFilter)

            pGpParam = m_paramvalues.Element(1)
            m_value = pGpParam.Value
            If TypeOf m_value Is IGPVariable Then m_value = Me.m_gpUtilities.UnpackGPValue(m_value)
            ' An empty interval becomes 0; otherwise the text is converted with CDbl.
            If Len(m_value.GetAsText) = 0 Then
                dblDist = 0
            Else
                dblDist = CDbl(m_value.GetAsText)
            End If

            pGpParam = m_paramvalues.Element(2)
            m_value = pGpParam.Value
            If TypeOf m_value Is IGPVariable Then m_value = Me.m_gpUtilities.UnpackGPValue(m_value)
            Dim UnitType As String = m_value.GetAsText
            If Len(UnitType) = 0 Then
                ' A blank unit falls back to ET_DD, matching Validate's field preview for an empty
                ' unit.
                UnitType = ET_DD
            End If

            pGpParam = m_paramvalues.Element(3)
            m_value = pGpParam.Value
            If TypeOf m_value Is IGPVariable Then m_value = Me.m_gpUtilities.UnpackGPValue(m_value)
            If Len(m_value.GetAsText) = 0 Then
                ' A blank precision defaults to 2. Otherwise CInt rounds halves to even, so "2.5"
                ' gives 2 and "3.5" gives 4.
                intPrec = 2
            Else
                intPrec = CInt(m_value.GetAsText)
            End If

            pGpParam = m_paramvalues.Element(4)
            m_value = pGpParam.Value
            If TypeOf m_value Is IGPVariable Then m_value = Me.m_gpUtilities.UnpackGPValue(m_value)
            ' The flag is cast directly; a value that is not a GPBoolean throws and is reported by
            ' the catch below.
            pGpBool = CType(m_value, IGPBoolean)
            Dim blnOnly As Boolean = pGpBool.Value

            ' License check
            If 2 * ToolConfig.ShapeCodes(5) + ToolConfig.ShapeCodes(2) + ToolConfig.ShapeCodes(9) <> 10 Then

                Dim blnShown As Boolean = ErrorReporter.ShowError("This tool requires a valid license.") : Exit Sub

            End If

            Dim sMsg As String = String.Empty

            ' CoordinateWriter does the actual work; when it returns False, its sMsg text is
            ' appended to the error so the reason reaches the user.
            If Not CoordinateWriter.CalculatePolylineVerticesCoordinates(pFClass, dblDist, UnitType, blnOnly, intPrec, sMsg) Then
                message.AddError(2, "Failed to add coordinates. " & vbNewLine & sMsg)
                Exit Sub
            End If

        Catch
            ' Unexpected exceptions become a geoprocessing error carrying Err.Description instead
            ' of propagating to the framework.
            message.AddError(2, "An error has been occured during geoprocessing. " & Err.Description)
        End Try

    End Sub

#End Region

End Class
End Namespace
