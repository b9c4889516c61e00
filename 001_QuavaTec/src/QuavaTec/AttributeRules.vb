Namespace QuavaTec
''' <summary>
''' The per-field attribute rules of the tools that write new lines from input lines (split, merge
''' at pseudo nodes): the output class, made with the schema the tools preview, and for each
''' attribute field of the input the output field it feeds and its rule. A rule value is a code,
''' or for the two-field codes 171461 / 102070 the code, the caller's separator and a partner field:
''' 171461 keeps the value at the line's start in the field and at its end in the partner, 102070
''' the reverse. Fields without a rule, partners, and pairs on non-numeric fields are copied.
''' </summary>
Public Class AttributeRules
    ''' <summary>An input attribute field, the output field it feeds and its rule (Nothing: copied).</summary>
    Public Class FieldRule
        Public Source As Integer
        Public Target As Integer
        Public Code As String
        ''' <summary>For a pair rule, the members holding the value at the line's start and at its end.</summary>
        Public StartSide As FieldRule
        Public EndSide As FieldRule
    End Class

    Public ReadOnly Output As ESRI.ArcGIS.Geodatabase.IFeatureClass
    Public ReadOnly Fields As New List(Of FieldRule)
    Private ReadOnly m_id As Integer

    Private Sub New(ByVal output As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal idField As String)
        Me.Output = output
        m_id = output.FindField(idField)
        If m_id < 0 Then m_id = output.Fields.FieldCount - 1
    End Sub

    ''' <summary>
    ''' Creates the output class at outPath: the input's fields as the output location takes them
    ''' (FieldHelper), plus the Integer idField; and reads the rules. Nothing when a rule or partner
    ''' names a field the input lacks, outPath exists or its location is of no known kind.
    ''' </summary>
    Public Shared Function Create(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal idField As String, ByVal rules As Dictionary(Of String, String), ByVal separator As String, ByVal partners As IEnumerable(Of String)) As AttributeRules
        If rules.Keys.Concat(If(partners, New String() {})).Any(Function(f) input.FindField(f) < 0) Then Return Nothing
        Dim pKind As String = FieldHelper.ValidateOutputFilePaths(outPath)
        Dim pFields As ESRI.ArcGIS.Geodatabase.IFieldsEdit = CType(input.Fields, ESRI.ArcGIS.esriSystem.IClone).Clone()
        Select Case pKind
            Case StringTable.GetString(53541)
                pFields = FieldHelper.GetFeatureClassFields(pFields, Nothing)
            Case StringTable.GetString(53651), StringTable.GetString(53743)
                pFields = FieldHelper.PrepareFields(pFields)
            Case Else
                Return Nothing
        End Select
        If pFields.FindField(idField) < 0 Then pFields.AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = idField, .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger})
        Dim pWorkspace As Object = FieldHelper.OpenOutputWorkspace(outPath)
        Dim pName As String = IO.Path.GetFileNameWithoutExtension(outPath)
        If CType(pWorkspace, ESRI.ArcGIS.Geodatabase.IWorkspace2).NameExists(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass, pName) Then Return Nothing
        Dim pRules As New AttributeRules(CType(pWorkspace, ESRI.ArcGIS.Geodatabase.IFeatureWorkspace).CreateFeatureClass(pName, pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, input.ShapeFieldName, ""), idField)
        pRules.Read(input, rules, separator)
        Return pRules
    End Function

    ''' <summary>Pairs the input's attribute fields in order with the output's (a field the output dropped has a different type there) and reads each one's rule.</summary>
    Private Sub Read(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal rules As Dictionary(Of String, String), ByVal separator As String)
        Dim pTargets As List(Of Integer) = Enumerable.Range(0, Output.Fields.FieldCount).Where(Function(k) k <> m_id AndAlso IsAttribute(Output.Fields.Field(k))).ToList()
        Dim pPartners As New Dictionary(Of FieldRule, String)
        For i As Integer = 0 To input.Fields.FieldCount - 1
            Dim pField As ESRI.ArcGIS.Geodatabase.IField = input.Fields.Field(i)
            If Not IsAttribute(pField) OrElse Fields.Count >= pTargets.Count OrElse Output.Fields.Field(pTargets(Fields.Count)).Type <> pField.Type Then Continue For
            Dim pRule As New FieldRule With {.Source = i, .Target = pTargets(Fields.Count)}
            Fields.Add(pRule)
            If Not rules.TryGetValue(pField.Name, pRule.Code) Then Continue For
            For Each pPair As String In {StringTable.GetString(171461), StringTable.GetString(102070)}
                If pRule.Code.StartsWith(pPair & separator) Then pPartners(pRule) = pRule.Code.Substring((pPair & separator).Length) : pRule.Code = pPair
            Next
            ' A pair code without a partner keeps the first value, as a missing partner does.
            If IsPair(pRule) AndAlso Not pPartners.ContainsKey(pRule) Then pRule.Code = StringTable.GetString(99286)
        Next
        For Each pEntry As KeyValuePair(Of FieldRule, String) In pPartners
            Dim pRule As FieldRule = pEntry.Key
            Dim pPartner As FieldRule = Fields.Find(Function(r) r.Source = input.FindField(pEntry.Value))
            If pPartner Is Nothing OrElse Not IsNumber(input.Fields.Field(pRule.Source)) OrElse Not IsNumber(input.Fields.Field(pPartner.Source)) Then
                pRule.Code = Nothing
            ElseIf pRule.Code = StringTable.GetString(171461) Then
                pRule.StartSide = pRule : pRule.EndSide = pPartner
            Else
                pRule.StartSide = pPartner : pRule.EndSide = pRule
            End If
        Next
    End Sub

    Private Shared Function IsAttribute(ByVal f As ESRI.ArcGIS.Geodatabase.IField) As Boolean
        Return f.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID AndAlso f.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry
    End Function

    Private Shared Function IsNumber(ByVal f As ESRI.ArcGIS.Geodatabase.IField) As Boolean
        Return f.Type <= ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
    End Function

    Private Shared Function IsPair(ByVal r As FieldRule) As Boolean
        Return r.Code = StringTable.GetString(171461) OrElse r.Code = StringTable.GetString(102070)
    End Function

    ''' <summary>A new feature of the output: the shape, every attribute copied from the source, the id field set to id.</summary>
    Public Function NewFeature(ByVal source As ESRI.ArcGIS.Geodatabase.IFeature, ByVal shape As ESRI.ArcGIS.Geometry.IGeometry, ByVal id As Integer) As ESRI.ArcGIS.Geodatabase.IFeatureBuffer
        Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = Output.CreateFeatureBuffer()
        pBuffer.Shape = shape
        For Each pRule As FieldRule In Fields
            pBuffer.Value(pRule.Target) = source.Value(pRule.Source)
        Next
        pBuffer.Value(m_id) = id
        Return pBuffer
    End Function

    ''' <summary>Sets the rule's output field: a number rounded for an integer field, no value as "" where the field takes no null.</summary>
    Public Sub SetValue(ByVal buffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer, ByVal rule As FieldRule, ByVal value As Object)
        Dim pField As ESRI.ArcGIS.Geodatabase.IField = Output.Fields.Field(rule.Target)
        If TypeOf value Is Double AndAlso pField.Type <= ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger Then value = Math.Round(CDbl(value), MidpointRounding.AwayFromZero)
        If TypeOf value Is DBNull AndAlso Not pField.IsNullable Then value = ""
        buffer.Value(rule.Target) = value
    End Sub
End Class
End Namespace
