Namespace App

''' <summary>The merge of lines at pseudo nodes, for the clean tool and the clean wizard.</summary>
Partial Public Module FeatureClassBuilder
    ''' <summary>The tool's merge: pair rules as code, string 52233, partner. Nothing when outPath exists.</summary>
    Public Function CleanToolStr(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal matchFields As List(Of String), ByVal rules As Dictionary(Of String, String)) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Return MergeAtPseudoNodes(input, outPath, matchFields, rules, StringTable.GetString(52233), False)
    End Function

    ''' <summary>The wizard's merge: pair rules as code, "+|+", partner. An existing class at outPath, which the user chose to replace, is deleted first.</summary>
    Public Function CleanPseudoTable(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal matchFields As List(Of String), ByVal rules As Dictionary(Of String, String)) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Return MergeAtPseudoNodes(input, outPath, matchFields, rules, "+|+", True)
    End Function

    ''' <summary>
    ''' Writes the lines to a new class at outPath, each chain of lines that meet two by two at
    ''' pseudo nodes merged into one line: a node where the ends of exactly two different
    ''' single-path lines meet that agree on every match field. A chain takes the direction of its
    ''' line of lowest OID, which the id field 54859 holds; its attributes follow the rules.
    ''' Multipart lines and the others are copied. Nothing on failure.
    ''' </summary>
    Private Function MergeAtPseudoNodes(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal matchFields As List(Of String), ByVal rules As Dictionary(Of String, String), ByVal separator As String, ByVal replace As Boolean) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            If input.ShapeType <> ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then Return Nothing
            If replace Then
                Dim pOut As ESRI.ArcGIS.Geodatabase.IGPValue = New ESRI.ArcGIS.Geodatabase.DEFeatureClass
                pOut.SetAsText(outPath)
                Dim pUtilities As New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass
                If pUtilities.Exists(pOut) Then pUtilities.Delete(pOut)
            End If
            Dim pRules As QuavaTec.AttributeRules = QuavaTec.AttributeRules.Create(input, outPath, StringTable.GetString(54859), rules, separator, matchFields)
            If pRules Is Nothing Then Return Nothing
            Dim pLines As New List(Of ESRI.ArcGIS.Geodatabase.IFeature)
            Dim pNodes As New Dictionary(Of String, List(Of QuavaTec.ETPlAtNode))
            Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = input.Search(Nothing, False)
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                If pFeature.Shape IsNot Nothing Then
                    If IsSinglePath(pFeature) Then
                        For Each pEnd As Short In {0S, 1S}
                            Dim pKey As String = NodeKey(pFeature, pEnd)
                            If Not pNodes.ContainsKey(pKey) Then pNodes(pKey) = New List(Of QuavaTec.ETPlAtNode)
                            pNodes(pKey).Add(New QuavaTec.ETPlAtNode(CStr(pLines.Count), pEnd, 0))
                        Next
                    End If
                    pLines.Add(pFeature)
                End If
                pFeature = pCursor.NextFeature
            Loop
            Dim pFields As List(Of Integer) = matchFields.Select(Function(f) input.FindField(f)).ToList()
            ' The other line's end at the pseudo node where the line's end lies, Nothing where none is.
            Dim pAcross As Func(Of Integer, Short, QuavaTec.ETPlAtNode) = Function(i, atEnd)
                Dim pAt As List(Of QuavaTec.ETPlAtNode) = pNodes(NodeKey(pLines(i), atEnd))
                Dim pOther As QuavaTec.ETPlAtNode = pAt.Find(Function(n) n.plID <> CStr(i))
                If pAt.Count <> 2 OrElse pOther Is Nothing Then Return Nothing
                If Not pFields.All(Function(k) Equals(pLines(i).Value(k), pLines(CInt(pOther.plID)).Value(k))) Then Return Nothing
                Return pOther
            End Function
            Dim pInsert As ESRI.ArcGIS.Geodatabase.IFeatureCursor = pRules.Output.Insert(True)
            Dim pDone(pLines.Count - 1) As Boolean
            For s As Integer = 0 To pLines.Count - 1
                If pDone(s) Then Continue For
                pDone(s) = True
                Dim pChain As New List(Of (Line As ESRI.ArcGIS.Geodatabase.IFeature, Back As Boolean)) From {(pLines(s), False)}
                ' Walk on from the line's end, then from its start; a line met at the end it is
                ' left by runs backwards in the chain.
                For Each pExit As Short In If(IsSinglePath(pLines(s)), {1S, 0S}, New Short() {})
                    Dim pNext As QuavaTec.ETPlAtNode = pAcross(s, pExit)
                    Do While pNext IsNot Nothing AndAlso Not pDone(CInt(pNext.plID))
                        Dim i As Integer = CInt(pNext.plID)
                        pDone(i) = True
                        pChain.Insert(If(pExit = 1S, pChain.Count, 0), (pLines(i), pNext.nodeType = pExit))
                        pNext = pAcross(i, CShort(1 - pNext.nodeType))
                    Loop
                Next
                Dim pShape As ESRI.ArcGIS.Geometry.IGeometry = pChain(0).Line.ShapeCopy
                If pChain.Count > 1 Then
                    pShape.SetEmpty()
                    For c As Integer = 0 To pChain.Count - 1
                        Dim pPoints As ESRI.ArcGIS.Geometry.IPointCollection = pChain(c).Line.Shape
                        For j As Integer = If(c = 0, 0, 1) To pPoints.PointCount - 1
                            CType(pShape, ESRI.ArcGIS.Geometry.IPointCollection).AddPoint(pPoints.Point(If(pChain(c).Back, pPoints.PointCount - 1 - j, j)))
                        Next
                    Next
                End If
                Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = pRules.NewFeature(pChain(0).Line, pShape, pLines(s).OID)
                SetChainValues(pRules, pBuffer, pChain)
                pInsert.InsertFeature(pBuffer)
            Next
            pInsert.Flush()
            Return pRules.Output
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), outPath, False)
            Return Nothing
        End Try
    End Function

    Private Function IsSinglePath(ByVal line As ESRI.ArcGIS.Geodatabase.IFeature) As Boolean
        Return Not line.Shape.IsEmpty AndAlso CType(line.Shape, ESRI.ArcGIS.Geometry.IGeometryCollection).GeometryCount = 1
    End Function

    ''' <summary>The node of the line's start (0) or end (1): its XY rounded to six decimals.</summary>
    Private Function NodeKey(ByVal line As ESRI.ArcGIS.Geodatabase.IFeature, ByVal atEnd As Short) As String
        Dim pCurve As ESRI.ArcGIS.Geometry.ICurve = line.Shape
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = If(atEnd = 0, pCurve.FromPoint, pCurve.ToPoint)
        Return Math.Round(pPoint.X, 6) & " " & Math.Round(pPoint.Y, 6)
    End Function

    ''' <summary>
    ''' The rules' values on a chain (lines in order, Back for those run backwards): 101140 the last
    ''' line's value; 102051 the longest line's; 101179 / 101164 / 101149 the sum / minimum / maximum
    ''' of the numbers; a pair the first line's start value and the last line's end value. Other
    ''' fields keep the first line's value.
    ''' </summary>
    Private Sub SetChainValues(ByVal rules As QuavaTec.AttributeRules, ByVal buffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer, ByVal chain As List(Of (Line As ESRI.ArcGIS.Geodatabase.IFeature, Back As Boolean)))
        For Each pRule As QuavaTec.AttributeRules.FieldRule In rules.Fields
            Dim pNumbers As List(Of Double) = chain.Select(Function(c) c.Line.Value(pRule.Source)).Where(Function(v) IsNumeric(v)).Select(Function(v) CDbl(v)).ToList()
            Select Case pRule.Code
                Case StringTable.GetString(101140)
                    rules.SetValue(buffer, pRule, chain.Last().Line.Value(pRule.Source))
                Case StringTable.GetString(102051)
                    rules.SetValue(buffer, pRule, chain.OrderByDescending(Function(c) CType(c.Line.Shape, ESRI.ArcGIS.Geometry.ICurve).Length).First().Line.Value(pRule.Source))
                Case StringTable.GetString(101179), StringTable.GetString(101164), StringTable.GetString(101149)
                    If pNumbers.Count > 0 Then rules.SetValue(buffer, pRule, If(pRule.Code = StringTable.GetString(101179), pNumbers.Sum(), If(pRule.Code = StringTable.GetString(101164), pNumbers.Min(), pNumbers.Max())))
                Case StringTable.GetString(171461), StringTable.GetString(102070)
                    rules.SetValue(buffer, pRule.StartSide, chain(0).Line.Value(If(chain(0).Back, pRule.EndSide, pRule.StartSide).Source))
                    rules.SetValue(buffer, pRule.EndSide, chain.Last().Line.Value(If(chain.Last().Back, pRule.StartSide, pRule.EndSide).Source))
            End Select
        Next
    End Sub
End Module

End Namespace
