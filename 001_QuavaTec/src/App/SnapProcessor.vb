Namespace App

''' <summary>Snaps the end points of polylines onto the features of a second class.</summary>
Public Module SnapProcessor
    ''' <summary>
    ''' Copies the input lines into a new class at outPath, with the fields the tool previews (Integer
    ''' field 54859 holding the source OID), moving the end points of each path onto the nearest
    ''' snap-to feature within the tolerance (ties: lower OID; a self-snap skips the line itself). The
    ''' options: snapType 71596 snaps to vertices only, any other to the nearest point anywhere (on a polygon's
    ''' boundary); snapUnjoinedOnly moves only ends where no other input line has a vertex;
    ''' moveConnected moves the other input lines' vertices at a moved end's place with it, so they
    ''' stay joined; oneSide moves at most one end per line, the one nearest its target;
    ''' traceIntersections inserts each snap location as a vertex into the snap-to line or polygon.
    ''' Nothing on failure, also when outPath exists.
    ''' </summary>
    Public Function SnapPolylines(ByVal inputLines As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal snapTo As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String, ByVal tolerance As Double, ByVal snapUnjoinedOnly As Boolean, ByVal moveConnected As Boolean, ByVal oneSide As Boolean, ByVal snapType As String, ByVal traceIntersections As Boolean) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Try
            Dim pOutput As ESRI.ArcGIS.Geodatabase.IFeatureClass = CreateOutput(inputLines, outPath)
            Dim pLines As New Dictionary(Of Integer, ESRI.ArcGIS.Geodatabase.IFeature)
            Dim pShapes As New Dictionary(Of Integer, ESRI.ArcGIS.Geometry.IPointCollection)
            Dim pNodes As New Dictionary(Of Tuple(Of Double, Double), List(Of Tuple(Of Integer, Integer)))
            Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = inputLines.Search(Nothing, False)
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                pLines(pFeature.OID) = pFeature
                If pFeature.Shape IsNot Nothing AndAlso Not pFeature.Shape.IsEmpty Then
                    pShapes(pFeature.OID) = pFeature.ShapeCopy
                    For i As Integer = 0 To pShapes(pFeature.OID).PointCount - 1
                        Dim pKey As Tuple(Of Double, Double) = XY(pShapes(pFeature.OID).Point(i))
                        If Not pNodes.ContainsKey(pKey) Then pNodes(pKey) = New List(Of Tuple(Of Integer, Integer))
                        pNodes(pKey).Add(Tuple.Create(pFeature.OID, i))
                    Next
                End If
                pFeature = pCursor.NextFeature
            Loop

            Dim pTargets As New List(Of ESRI.ArcGIS.Geodatabase.IFeature)
            pCursor = snapTo.Search(Nothing, False)
            pFeature = pCursor.NextFeature
            Do While pFeature IsNot Nothing
                If pFeature.Shape IsNot Nothing AndAlso Not pFeature.Shape.IsEmpty Then pTargets.Add(pFeature)
                pFeature = pCursor.NextFeature
            Loop

            ' Each line's own end moves first, keyed by (line OID, vertex index); then the connected vertices.
            Dim pMoves As New Dictionary(Of Tuple(Of Integer, Integer), SnapMove)
            For Each pLineId As Integer In pShapes.Keys
                Dim pEnds As New List(Of SnapMove)
                Dim pParts As ESRI.ArcGIS.Geometry.IGeometryCollection = pShapes(pLineId)
                Dim pFirst As Integer = 0
                For k As Integer = 0 To pParts.GeometryCount - 1
                    Dim pCount As Integer = CType(pParts.Geometry(k), ESRI.ArcGIS.Geometry.IPointCollection).PointCount
                    For Each i As Integer In If(pCount > 0, {pFirst, pFirst + pCount - 1}, New Integer() {})
                        Dim pEnd As ESRI.ArcGIS.Geometry.IPoint = pShapes(pLineId).Point(i)
                        If snapUnjoinedOnly AndAlso pNodes(XY(pEnd)).Exists(Function(v) v.Item1 <> pLineId) Then Continue For
                        Dim pBest As SnapMove = Nothing
                        For Each pTarget As ESRI.ArcGIS.Geodatabase.IFeature In pTargets
                            If snapTo Is inputLines AndAlso pTarget.OID = pLineId Then Continue For
                            Dim pAt As ESRI.ArcGIS.Geometry.IPoint = SnapPoint(pTarget.ShapeCopy, pEnd, snapType = StringTable.GetString(71596))
                            Dim d As Double = Math.Sqrt((pAt.X - pEnd.X) ^ 2 + (pAt.Y - pEnd.Y) ^ 2)
                            If d <= tolerance AndAlso (pBest Is Nothing OrElse d < pBest.Distance) Then pBest = New SnapMove With {.Vertex = i, .Target = pAt, .SnapOID = pTarget.OID, .Distance = d}
                        Next
                        If pBest IsNot Nothing Then pEnds.Add(pBest)
                    Next
                    pFirst += pCount
                Next
                For Each pEnd As SnapMove In pEnds
                    If Not oneSide OrElse Not pEnds.Exists(Function(e) e.Distance < pEnd.Distance) Then
                        pMoves(Tuple.Create(pLineId, pEnd.Vertex)) = pEnd
                        If oneSide Then Exit For
                    End If
                Next
            Next
            If moveConnected Then
                For Each pKey As Tuple(Of Integer, Integer) In New List(Of Tuple(Of Integer, Integer))(pMoves.Keys)
                    For Each pVertex As Tuple(Of Integer, Integer) In pNodes(XY(pShapes(pKey.Item1).Point(pKey.Item2)))
                        If Not pMoves.ContainsKey(pVertex) Then pMoves(pVertex) = pMoves(pKey)
                    Next
                Next
            End If

            For Each pMove As KeyValuePair(Of Tuple(Of Integer, Integer), SnapMove) In pMoves
                ' The moved point keeps the Z and M of the old one.
                Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = pShapes(pMove.Key.Item1).Point(pMove.Key.Item2)
                pPoint.PutCoords(pMove.Value.Target.X, pMove.Value.Target.Y)
                pShapes(pMove.Key.Item1).UpdatePoint(pMove.Key.Item2, pPoint)
                If traceIntersections Then
                    Dim pSnapFeature As ESRI.ArcGIS.Geodatabase.IFeature = snapTo.GetFeature(pMove.Value.SnapOID)
                    Dim pCurve As ESRI.ArcGIS.Geometry.IPolycurve2 = TryCast(pSnapFeature.ShapeCopy, ESRI.ArcGIS.Geometry.IPolycurve2)
                    Dim bSplit As Boolean, iPart As Integer, iSegment As Integer
                    If pCurve IsNot Nothing Then pCurve.SplitAtPoint(pMove.Value.Target, False, False, bSplit, iPart, iSegment)
                    If bSplit Then
                        pSnapFeature.Shape = pCurve
                        pSnapFeature.Store()
                    End If
                End If
            Next

            Dim pInsert As ESRI.ArcGIS.Geodatabase.IFeatureCursor = pOutput.Insert(True)
            Dim pBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = pOutput.CreateFeatureBuffer()
            For Each pLine As ESRI.ArcGIS.Geodatabase.IFeature In pLines.Values
                For j As Integer = 0 To pOutput.Fields.FieldCount - 1
                    Dim i As Integer = inputLines.FindField(pOutput.Fields.Field(j).Name)
                    If i >= 0 AndAlso pOutput.Fields.Field(j).Type < ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID Then pBuffer.Value(j) = pLine.Value(i)
                Next
                pBuffer.Value(pOutput.FindField(StringTable.GetString(54859))) = pLine.OID
                pBuffer.Shape = pLine.ShapeCopy
                If pShapes.ContainsKey(pLine.OID) Then
                    CType(pShapes(pLine.OID), ESRI.ArcGIS.Geometry.ITopologicalOperator).Simplify()
                    pBuffer.Shape = pShapes(pLine.OID)
                End If
                pInsert.InsertFeature(pBuffer)
            Next
            pInsert.Flush()
            Return pOutput
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), StringTable.GetString(139729), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>The new class at the path: the input's fields as the output's kind of location holds them, plus field 54859.</summary>
    Private Function CreateOutput(ByVal inputLines As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal outPath As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pKind As String = FieldHelper.ValidateOutputFilePaths(outPath)
        Dim pFields As ESRI.ArcGIS.Geodatabase.IFields = CType(inputLines.Fields, ESRI.ArcGIS.esriSystem.IClone).Clone()
        If pKind = StringTable.GetString(53541) Then
            pFields = FieldHelper.GetFeatureClassFields(pFields, Nothing)
        ElseIf pKind = StringTable.GetString(53651) Or pKind = StringTable.GetString(53743) Then
            pFields = FieldHelper.PrepareFields(pFields)
        End If
        If pFields.FindField(StringTable.GetString(54859)) = -1 Then CType(pFields, ESRI.ArcGIS.Geodatabase.IFieldsEdit).AddField(New ESRI.ArcGIS.Geodatabase.FieldClass With {.Name = StringTable.GetString(54859), .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger})
        Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace = FieldHelper.OpenOutputWorkspace(outPath)
        Return pWorkspace.CreateFeatureClass(IO.Path.GetFileName(outPath), pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, inputLines.ShapeFieldName, "")
    End Function

    ''' <summary>The point of the geometry an end at p snaps to: its nearest vertex, or its nearest point anywhere.</summary>
    Private Function SnapPoint(ByVal shape As ESRI.ArcGIS.Geometry.IGeometry, ByVal p As ESRI.ArcGIS.Geometry.IPoint, ByVal vertexOnly As Boolean) As ESRI.ArcGIS.Geometry.IPoint
        If TypeOf shape Is ESRI.ArcGIS.Geometry.IPoint Then Return shape
        If TypeOf shape Is ESRI.ArcGIS.Geometry.IPolygon Then shape = CType(shape, ESRI.ArcGIS.Geometry.ITopologicalOperator).Boundary
        If Not vertexOnly Then Return CType(shape, ESRI.ArcGIS.Geometry.IProximityOperator).ReturnNearestPoint(p, ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension)
        Dim pVertices As ESRI.ArcGIS.Geometry.IPointCollection = shape
        Dim pBest As ESRI.ArcGIS.Geometry.IPoint = pVertices.Point(0)
        For i As Integer = 1 To pVertices.PointCount - 1
            If (pVertices.Point(i).X - p.X) ^ 2 + (pVertices.Point(i).Y - p.Y) ^ 2 < (pBest.X - p.X) ^ 2 + (pBest.Y - p.Y) ^ 2 Then pBest = pVertices.Point(i)
        Next
        Return pBest
    End Function

    ''' <summary>A vertex of an input line moving to a point of a snap-to feature.</summary>
    Private Class SnapMove
        Public Vertex As Integer, Target As ESRI.ArcGIS.Geometry.IPoint, SnapOID As Integer, Distance As Double
    End Class

    Private Function XY(ByVal p As ESRI.ArcGIS.Geometry.IPoint) As Tuple(Of Double, Double)
        Return Tuple.Create(p.X, p.Y)
    End Function
End Module

End Namespace
