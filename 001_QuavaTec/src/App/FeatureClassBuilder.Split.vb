Namespace App

''' <summary>The split tools' builders: each input line cut at positions along it, the parts written to a new class.</summary>
Partial Public Module FeatureClassBuilder
    ''' <summary>
    ''' Splits each line at the position pointSource and value give on each of its paths: 71596
    ''' every interior vertex; 104976 / 105007 value map units / percent of the length from the
    ''' start; 105034 / 104930 the same from the end. Nothing on failure.
    ''' </summary>
    Public Function ET_SplitPolyline(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal pointSource As String, ByVal value As Double, ByVal rules As Dictionary(Of String, String), ByVal partners As Dictionary(Of String, String)) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Return SplitLines(input, outPath, "FID_flannel", rules, partners, 0, Function(pPath)
            Dim pLength As Double = pPath.Length
            Select Case pointSource
                Case StringTable.GetString(71596) : Return VertexPositions(pPath)
                Case StringTable.GetString(104976) : Return {value}
                Case StringTable.GetString(105007) : Return {value / 100 * pLength}
                Case StringTable.GetString(105034) : Return {pLength - value}
                Case StringTable.GetString(104930) : Return {pLength - value / 100 * pLength}
                Case Else : Return {}
            End Select
        End Function)
    End Function

    ''' <summary>
    ''' Splits each line where the splitter's features meet it: at the points of a point layer
    ''' within distance of the line (projected onto it); at the crossing and touching points of a
    ''' line layer or of a polygon layer's boundaries, where distance merges positions closer than
    ''' it to each other or to a line end. Nothing on failure.
    ''' </summary>
    Public Function SplitPolylinesWithFeatureClass(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal splitter As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal distance As Double, ByVal rules As Dictionary(Of String, String), ByVal partners As Dictionary(Of String, String)) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pPoints As Boolean = splitter.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint OrElse splitter.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint
            Dim pShapes As New List(Of ESRI.ArcGIS.Geometry.IGeometry)
            Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = splitter.Search(Nothing, False)
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                Dim pShape As ESRI.ArcGIS.Geometry.IGeometry = pFeature.ShapeCopy
                If TypeOf pShape Is ESRI.ArcGIS.Geometry.IPoint Then
                    pShape = New ESRI.ArcGIS.Geometry.MultipointClass
                    CType(pShape, ESRI.ArcGIS.Geometry.IPointCollection).AddPoint(pFeature.ShapeCopy)
                ElseIf TypeOf pShape Is ESRI.ArcGIS.Geometry.IPolygon Then
                    pShape = CType(pShape, ESRI.ArcGIS.Geometry.ITopologicalOperator).Boundary
                End If
                If pShape IsNot Nothing AndAlso Not pShape.IsEmpty Then pShapes.Add(pShape)
                pFeature = pCursor.NextFeature
            Loop
            Return SplitLines(input, outPath, StringTable.GetString(54859), rules, partners, If(pPoints, 0, distance), Function(pPath)
                Dim pAlong As New List(Of Double)
                For Each pShape As ESRI.ArcGIS.Geometry.IGeometry In pShapes
                    Dim pMeet As ESRI.ArcGIS.Geometry.IPointCollection = If(pPoints, pShape, CType(pPath, ESRI.ArcGIS.Geometry.ITopologicalOperator).Intersect(pShape, ESRI.ArcGIS.Geometry.esriGeometryDimension.esriGeometry0Dimension))
                    For i As Integer = 0 To pMeet.PointCount - 1
                        Dim pAt As Double, pOff As Double, pRight As Boolean
                        pPath.QueryPointAndDistance(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, pMeet.Point(i), False, New ESRI.ArcGIS.Geometry.PointClass, pAt, pOff, pRight)
                        If Not pPoints OrElse pOff <= distance Then pAlong.Add(pAt)
                    Next
                Next
                Return pAlong
            End Function)
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), outPath, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>The distances along the path of its interior vertices.</summary>
    Private Function VertexPositions(ByVal path As ESRI.ArcGIS.Geometry.IPolycurve) As List(Of Double)
        Dim pPoints As ESRI.ArcGIS.Geometry.IPointCollection = path
        Dim pAlong As New List(Of Double)
        Dim pSum As Double = 0
        For i As Integer = 1 To pPoints.PointCount - 2
            pSum += Math.Sqrt((pPoints.Point(i).X - pPoints.Point(i - 1).X) ^ 2 + (pPoints.Point(i).Y - pPoints.Point(i - 1).Y) ^ 2)
            pAlong.Add(pSum)
        Next
        Return pAlong
    End Function

    ''' <summary>
    ''' Writes the parts of each input line to a new class at outPath with the schema the tools
    ''' preview, idField holding the source OID and the other attributes set by the rules.
    ''' </summary>
    Private Function SplitLines(ByVal input As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal idField As String, ByVal rules As Dictionary(Of String, String), ByVal partners As Dictionary(Of String, String), ByVal tolerance As Double, ByVal positions As Func(Of ESRI.ArcGIS.Geometry.IPolycurve, IEnumerable(Of Double))) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            If input.ShapeType <> ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then Return Nothing
            Dim pRules As QuavaTec.AttributeRules = QuavaTec.AttributeRules.Create(input, outPath, idField, rules, StringTable.GetString(52233), partners.Keys)
            If pRules Is Nothing Then Return Nothing
            Dim pInsert As ESRI.ArcGIS.Geodatabase.IFeatureCursor = pRules.Output.Insert(True)
            Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = input.Search(Nothing, False)
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                If pFeature.Shape IsNot Nothing Then
                    For Each pPart In Parts(pFeature.ShapeCopy, tolerance, positions)
                        Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = pRules.NewFeature(pFeature, pPart.Shape, pFeature.OID)
                        SetPartValues(pRules, pBuffer, pFeature, pPart.T0, pPart.T1)
                        pInsert.InsertFeature(pBuffer)
                    Next
                End If
                pFeature = pCursor.NextFeature
            Loop
            pInsert.Flush()
            Return pRules.Output
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), outPath, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The parts of a line, each path cut at its positions (those within tolerance of each other
    ''' or of an end left out), with their start and end as ratios of the line's length. A line
    ''' with no cut is one part, unchanged.
    ''' </summary>
    Private Function Parts(ByVal line As ESRI.ArcGIS.Geometry.IGeometry, ByVal tolerance As Double, ByVal positions As Func(Of ESRI.ArcGIS.Geometry.IPolycurve, IEnumerable(Of Double))) As List(Of (Shape As ESRI.ArcGIS.Geometry.IGeometry, T0 As Double, T1 As Double))
        Dim pParts As New List(Of (Shape As ESRI.ArcGIS.Geometry.IGeometry, T0 As Double, T1 As Double))
        Dim pPaths As ESRI.ArcGIS.Geometry.IGeometryCollection = line
        Dim pLength As Double = CType(line, ESRI.ArcGIS.Geometry.ICurve).Length
        Dim pOffset As Double = 0, pCut As Boolean = False
        For k As Integer = 0 To pPaths.GeometryCount - 1
            Dim pPath As ESRI.ArcGIS.Geometry.IPolycurve = New ESRI.ArcGIS.Geometry.PolylineClass
            CType(pPath, ESRI.ArcGIS.Geometry.IGeometryCollection).AddGeometry(CType(pPaths.Geometry(k), ESRI.ArcGIS.esriSystem.IClone).Clone())
            pPath.SpatialReference = line.SpatialReference
            Dim pEnd As Double = pPath.Length, pTol As Double = Math.Max(tolerance, pEnd * 0.000000001)
            Dim pCuts As New List(Of Double) From {0}
            For Each d As Double In positions(pPath).OrderBy(Function(x) x)
                If d - pCuts.Last() > pTol AndAlso pEnd - d > pTol Then pCuts.Add(d)
            Next
            pCut = pCut OrElse pCuts.Count > 1
            pCuts.Add(pEnd)
            For c As Integer = 1 To pCuts.Count - 1
                Dim pSub As ESRI.ArcGIS.Geometry.ICurve = Nothing
                pPath.GetSubcurve(pCuts(c - 1), pCuts(c), False, pSub)
                If pCuts(c) > pCuts(c - 1) Then pParts.Add((pSub, (pOffset + pCuts(c - 1)) / pLength, (pOffset + pCuts(c)) / pLength))
            Next
            pOffset += pEnd
        Next
        If Not pCut Then Return New List(Of (Shape As ESRI.ArcGIS.Geometry.IGeometry, T0 As Double, T1 As Double)) From {(line, 0, 1)}
        Return pParts
    End Function

    ''' <summary>
    ''' The rules' values on a part running from t0 to t1 (ratios of the source's length): 55426
    ''' the source value times t1 - t0; 55447 no value; a pair the values at t0 and t1 between the
    ''' source's start and end values. Other fields keep the source's value.
    ''' </summary>
    Private Sub SetPartValues(ByVal rules As QuavaTec.AttributeRules, ByVal buffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer, ByVal source As ESRI.ArcGIS.Geodatabase.IFeature, ByVal t0 As Double, ByVal t1 As Double)
        For Each pRule As QuavaTec.AttributeRules.FieldRule In rules.Fields
            Select Case pRule.Code
                Case StringTable.GetString(55426)
                    If IsNumeric(source.Value(pRule.Source)) Then rules.SetValue(buffer, pRule, CDbl(source.Value(pRule.Source)) * (t1 - t0))
                Case StringTable.GetString(55447)
                    rules.SetValue(buffer, pRule, DBNull.Value)
                Case StringTable.GetString(171461), StringTable.GetString(102070)
                    Dim pFrom As Object = source.Value(pRule.StartSide.Source), pTo As Object = source.Value(pRule.EndSide.Source)
                    If IsNumeric(pFrom) AndAlso IsNumeric(pTo) Then
                        rules.SetValue(buffer, pRule.StartSide, CDbl(pFrom) + (CDbl(pTo) - CDbl(pFrom)) * t0)
                        rules.SetValue(buffer, pRule.EndSide, CDbl(pFrom) + (CDbl(pTo) - CDbl(pFrom)) * t1)
                    End If
            End Select
        Next
    End Sub
End Module

End Namespace
