Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace App
Module PointBinaryExport

    'Declarations
    Public Structure pointTypeStruct
        Dim X As Double 'x coordinate
        Dim Y As Double 'y coordinate
        Dim TypeCode As Short   'type
    End Structure

    Private Const dZero As Double = 0
    Private Const sngNoZ As Single = 2147483647.0
    Private dPi As Double = 4.0 * Math.Atan(1.0)
    Public Structure pointStruct
        Dim X As Double 'x coordinate
        Dim Y As Double 'y coordinate
        Dim Z As Single 'height Value
    End Structure
    Public Structure point2dStruct
        Dim X As Double 'x coordinate
        Dim Y As Double 'y coordinate
    End Structure
    ''' <summary>
    ''' The error handler below reports the exception and rethrows it, so the caller's export ends
    ''' with -99.
    ''' </summary>
    Public Sub ETM_WritePointColl(ByRef pColl As IPointCollection, ByVal bZZ As Boolean, ByVal bZzero As Boolean, ByVal zVal As Single, ByRef binWriter As System.IO.BinaryWriter)
        'writes X, Y and a third value for each point of a point collection into a binary file
        'bZZ defines, whether the third value is the Z-value of the point
        'bZzero defines, whether a featureClass with ZZ should define all Z-values with Zero
        'zVal holds the third value if not bZZ is defined
        Dim pPoint As IPoint
        Dim numPoints As Integer
        Dim i As Integer
        Try
            numPoints = pColl.PointCount
            For i = 0 To numPoints - 1
                pPoint = pColl.Point(i)
                If bZZ Then
                    If bZzero Then
                        ' bZzero takes effect only together with bZZ. The caller sets both for the
                        ' ZZ keyword.
                        zVal = 0
                    ElseIf GeometryChecks.HasZValue(pPoint, True) Then
                        zVal = CSng(pPoint.Z)
                    Else
                        zVal = 0
                    End If
                End If
                'write coordinates
                binWriter.Write(pPoint.X)
                binWriter.Write(pPoint.Y)
                ' zVal is passed ByVal, so the values set above never reach the caller.
                binWriter.Write(zVal)
            Next
        Catch ex As Exception
            MessageHelper.LogAction(Err.Description & ErrorReporter.GetErrorLocation(), StringTable.GetString(116378), False)
            Throw
        End Try
    End Sub

    Public Function ETM_WritePointCoords(ByVal pInFeatureClass As IFeatureClass, ByVal outFName As String, ByVal elfN As String, ByRef tSpRef As ISpatialReference, ByVal dDensify As Double, ByVal aP As Long, ByVal sTit As String, _
                                         ByRef sMessage As String) As Integer

        '********************************************************************************************************************
        'Purpose:    Writes the coordinates of the supported geometries (Points, Polylines, Polygons) to a binary file,
        '            preceded by the extent of the feature class
        'Parameters: 1) pInFeatureClass: the input featureClass
        '            2) outFName: the path and filename of the binary file
        '            3) elfN: the field name whose value is written as third value of each node,
        '               or a keyword selecting the Z-values of the geometries (optionally all set to zero)
        '            4) tSpRef: the target spatial reference (for projection)
        '            5) dDensify: the densify distance (no densification if not greater than 0)
        '            6) aP: the maximum allowed number of points to be exported (checked only if the limit applies)
        '            7) sTit: the caption of the progress dialog, 8) sMessage: a message returned if the limit was exceeded
        'Returns:    -99 if error or if the limit was exceeded, -1 if cancelled, 0 if the field was not found,
        '            otherwise the number of written points
        '********************************************************************************************************************
        Dim ok As Boolean
        Dim bBBOK As Boolean
        Dim sTasklabel As String
        Dim pProgressDlg As IProgressDialog2 = Nothing
        Dim pStepProgressor As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim bZzero As Boolean
        Dim bZZ As Boolean
        Dim zVal As Single
        Dim elfIndex As Integer
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pFeature As IFeature
        Dim pPointColl As IPointCollection
        Dim pPoint As IPoint
        Dim pPolycurve As IPolycurve2
        Dim pPolygon As IPolygon
        Dim binWriter As System.IO.BinaryWriter
        Dim pGeom As IGeometry
        Dim pGeomColl As IGeometryCollection = Nothing
        Dim numFeatures As Integer
        Dim numParts As Integer
        Dim currentParts As Integer
        Dim currentPoint As Integer
        Dim totalPoints As Integer
        Dim numPoints As Integer
        Dim sFType As String
        Dim pGeoDS As IGeoDataset
        Dim pFCEnv As IEnvelope
        Dim p_A As IPoint
        Dim p_B As IPoint
        Dim iSize As Integer
        Dim c As Integer
        Dim xMin As Double
        Dim yMin As Double
        Dim zMin As Single
        Dim xMax As Double
        Dim yMax As Double
        Dim zMax As Single
        Dim oCursor As Object
        Try
            'get input feature class extents
            totalPoints = 0
            pGeoDS = CType(pInFeatureClass, IGeoDataset)
            pFCEnv = pGeoDS.Extent
            p_A = pFCEnv.LowerLeft
            p_B = pFCEnv.UpperRight
            ' The extent corners are projected like the geometries, so the header uses the same
            ' spatial reference as the coordinates.
            If Not tSpRef Is Nothing Then
                p_A.Project(tSpRef)
                p_B.Project(tSpRef)
            End If
            xMin = p_A.X
            yMin = p_A.Y
            zMin = CSng(p_A.Z)
            xMax = p_B.X
            yMax = p_B.Y
            zMax = CSng(p_B.Z)
            ' The first keyword takes the Z-values of the geometries. The second (ZZ) writes zero
            ' for every third value. Any other text is used as a field name.
            If elfN = StringTable.GetString(116415) Then
                bZZ = True
            ElseIf elfN = StringTable.GetString(66002) Then 'ZZ
                bZZ = True
                bZzero = True
                zVal = 0
            Else
                bZZ = False
            End If
            If Not bZZ Then
                elfIndex = pInFeatureClass.FindField(elfN)
                ' This check runs before the progressor and the output file are set up, so no file
                ' is created. The Finally block still runs on Exit Function.
                If elfIndex < 0 Then
                    MessageHelper.LogAction(StringTable.GetString(116450), StringTable.GetString(116511), False)
                    ETM_WritePointCoords = 0
                    Exit Function
                End If
            End If
            numFeatures = pInFeatureClass.FeatureCount(Nothing)
            iSize = ErrorReporter.ProgressStepSize(numFeatures)
            bBBOK = True
            ' The point limit aP is enforced only when this check returns False.
            bBBOK = LicenseChecker.IsLicensed()
            'setup the progressor
            sTasklabel = StringTable.GetString(116552)
            ' ok starts out as the progressor setup result, and only the cancel checks change it
            ' later. If the setup reports failure, the function returns -1 just as it does for a
            ' cancel.
            ok = AppPaths.ShowProgressDialog(pProgressDlg, pStepProgressor, pTrackCancel, numFeatures, iSize, sTit, sTasklabel, True)
            'open output binary file for writing
            binWriter = New System.IO.BinaryWriter(System.IO.File.Open(outFName, System.IO.FileMode.Create))
            'write the extent to the output file
            binWriter.Write(xMin)
            binWriter.Write(yMin)
            binWriter.Write(zMin)
            binWriter.Write(xMax)
            binWriter.Write(yMax)
            binWriter.Write(zMax)
            c = 0
            currentPoint = 0
            currentParts = 0

            sFType = ErrorReporter.GetGeometryTypeName(pInFeatureClass)
            ' Only the four feature types tested below are exported. For any other type only the
            ' header is written and the function returns 0, the same value as for a missing field.
            If sFType = StringTable.GetString(8814) Then
                pFeatureCursor = pInFeatureClass.Search(Nothing, False)
                pFeature = pFeatureCursor.NextFeature()
                Do While Not pFeature Is Nothing
                    ' c starts at 0, so the first feature always checks for cancel. iSize must not
                    ' be 0, or the Mod throws and the function returns -99.
                    If (c Mod iSize) = 0 Then 'so as not to check the cancel too often
                        If Not pTrackCancel.Continue() Then
                            ok = False
                            Exit Do
                        End If
                        'update the progressor
                        pStepProgressor.Message = c & StringTable.GetString(55739) & numFeatures & StringTable.GetString(55748)
                        pStepProgressor.Position = c
                    End If
                    pPolygon = CType(pFeature.Shape, IPolygon)
                    If pPolygon.IsEmpty Then
                        pPointColl = Nothing
                        pGeomColl = Nothing
                    Else
                        ' The projection and densification act on the shape that pFeature.Shape
                        ' returns. The feature is never stored here.
                        If Not tSpRef Is Nothing Then pPolygon.Project(tSpRef)
                        pPolycurve = CType(pPolygon, IPolycurve2)
                        ' The very large maximum segment length means straight segments are not
                        ' split. Curved segments are replaced by straight ones that deviate at
                        ' most 1 degree. This runs before distance densification, so the later
                        ' split works on straight segments.
                        pPolycurve.DensifyByAngle(1000000000.0#, 1.0# * Math.PI / 180)
                        ' Splits every segment longer than dDensify. For example, with dDensify 30
                        ' a 100-unit segment becomes at least 4 pieces. Densification adds to the
                        ' point count that the limit is checked against.
                        If dDensify > 0.0# Then pPolycurve.Densify(dDensify, 0) ' dDensify = 0 if no value has been specified
                        pGeomColl = pPolycurve
                    End If
                    ' An attribute that is Nothing or DBNull is written as 0. A value that CSng
                    ' cannot convert raises an exception and the function returns -99.
                    If Not bZZ Then
                        If pFeature.Value(elfIndex) Is Nothing Then
                            zVal = 0
                        ElseIf IsDBNull(pFeature.Value(elfIndex)) Then
                            zVal = 0
                        Else
                            zVal = CSng(pFeature.Value(elfIndex))
                        End If
                    End If
                    If Not pGeomColl Is Nothing Then
                        numParts = pGeomColl.GeometryCount
                        'the number of points within the collection
                        For currentParts = 0 To numParts - 1
                            pPointColl = pGeomColl.Geometry(currentParts)
                            numPoints = pPointColl.PointCount
                            ' All parts of a feature are counted before any are written. A feature
                            ' that would pass the limit is therefore never written partly.
                            totalPoints = totalPoints + numPoints
                        Next
                        If Not bBBOK Then
                            If totalPoints > aP Then
                                sMessage = StringTable.GetString(116589)
                                ' -99 is the return value for an exceeded limit. It goes out
                                ' through the normal return because ok is still True. The file
                                ' keeps the header and the features written so far.
                                totalPoints = -99
                                Exit Do
                            End If
                        End If
                        For currentParts = 0 To numParts - 1
                            pPointColl = pGeomColl.Geometry(currentParts)
                            ETM_WritePointColl(pPointColl, bZZ, bZzero, zVal, binWriter)
                        Next
                    End If
                    pFeature = pFeatureCursor.NextFeature()
                    c = c + 1
                Loop
            ElseIf sFType = StringTable.GetString(8981) Then
                pFeatureCursor = pInFeatureClass.Search(Nothing, False)
                pFeature = pFeatureCursor.NextFeature()
                Do While Not pFeature Is Nothing
                    If (c Mod iSize) = 0 Then 'so as not to check the cancel too often
                        If Not pTrackCancel.Continue() Then
                            ok = False
                            Exit Do
                        End If
                        'update the progressor
                        pStepProgressor.Message = c & StringTable.GetString(55739) & numFeatures & StringTable.GetString(55748)
                        pStepProgressor.Position = c
                    End If
                    pPolycurve = CType(pFeature.Shape, IPolycurve2)
                    If pPolycurve.IsEmpty Then
                        pPointColl = Nothing
                        pGeomColl = Nothing
                    Else
                        If Not tSpRef Is Nothing Then
                            pPolycurve.Project(tSpRef)
                        End If
                        pPolycurve.DensifyByAngle(1000000000.0#, 1.0# * Math.PI / 180)
                        If dDensify > 0.0# Then pPolycurve.Densify(dDensify, 0) ' dDensify = 0 if no value has been specified
                        pGeomColl = pPolycurve
                    End If
                    If Not bZZ Then
                        If pFeature.Value(elfIndex) Is Nothing Then
                            zVal = 0
                        ElseIf IsDBNull(pFeature.Value(elfIndex)) Then
                            zVal = 0
                        Else
                            zVal = CSng(pFeature.Value(elfIndex))
                        End If
                    End If
                    If Not pGeomColl Is Nothing Then
                        numParts = pGeomColl.GeometryCount
                        'the number of points within the collection
                        For currentParts = 0 To numParts - 1
                            pPointColl = pGeomColl.Geometry(currentParts)
                            numPoints = pPointColl.PointCount
                            totalPoints = totalPoints + numPoints
                        Next
                        If Not bBBOK Then
                            If totalPoints > aP Then
                                sMessage = StringTable.GetString(116589)
                                totalPoints = -99
                                Exit Do
                            End If
                        End If
                        For currentParts = 0 To numParts - 1
                            pPointColl = pGeomColl.Geometry(currentParts)
                            ETM_WritePointColl(pPointColl, bZZ, bZzero, zVal, binWriter)
                        Next
                    End If
                    pFeature = pFeatureCursor.NextFeature()
                    c = c + 1
                Loop
            ElseIf sFType = StringTable.GetString(53988) Then
                pFeatureCursor = pInFeatureClass.Search(Nothing, False)
                pFeature = pFeatureCursor.NextFeature()
                Do While Not pFeature Is Nothing
                    If (c Mod iSize) = 0 Then 'so as not to check the cancel too often
                        If Not pTrackCancel.Continue() Then
                            ok = False
                            Exit Do
                        End If
                        'update the progressor
                        pStepProgressor.Message = c & StringTable.GetString(55739) & numFeatures & StringTable.GetString(55748)
                        pStepProgressor.Position = c
                    End If
                    pGeom = pFeature.Shape
                    If pGeom.IsEmpty Then
                        pPointColl = Nothing
                    Else
                        If Not tSpRef Is Nothing Then
                            pGeom.Project(tSpRef)
                        End If
                        pPointColl = pGeom
                    End If
                    If Not bZZ Then
                        If pFeature.Value(elfIndex) Is Nothing Then
                            zVal = 0
                        ElseIf IsDBNull(pFeature.Value(elfIndex)) Then
                            zVal = 0
                        Else
                            zVal = CSng(pFeature.Value(elfIndex))
                        End If
                    End If
                    If Not pPointColl Is Nothing Then
                        numPoints = pPointColl.PointCount
                        totalPoints = totalPoints + numPoints
                        If Not bBBOK Then
                            If totalPoints > aP Then
                                sMessage = StringTable.GetString(116589)
                                totalPoints = -99
                                Exit Do
                            End If
                        End If
                        ' currentParts is reused here as the point index.
                        For currentParts = 0 To numPoints - 1
                            pPoint = pPointColl.Point(currentParts)
                            If bZZ Then
                                ' When this check fails, zero is written instead of the point's Z.
                                If Not bZzero AndAlso GeometryChecks.HasZValue(pPoint, True) Then
                                    zVal = CSng(pPoint.Z)
                                Else
                                    zVal = 0
                                End If
                            ElseIf pFeature.Value(elfIndex) Is Nothing Then
                                zVal = 0
                            ElseIf IsDBNull(pFeature.Value(elfIndex)) Then
                                zVal = 0
                            Else
                                zVal = CSng(pFeature.Value(elfIndex))
                            End If
                            'write coordinates
                            binWriter.Write(pPoint.X)
                            binWriter.Write(pPoint.Y)
                            binWriter.Write(zVal)
                        Next currentParts
                    End If
                    pFeature = pFeatureCursor.NextFeature()
                    c = c + 1
                Loop
            ElseIf sFType = StringTable.GetString(16102) Then
                pFeatureCursor = pInFeatureClass.Search(Nothing, False)
                pFeature = pFeatureCursor.NextFeature()
                Do While Not pFeature Is Nothing
                    If (c Mod iSize) = 0 Then 'so as not to check the cancel too often
                        If Not pTrackCancel.Continue() Then
                            ok = False
                            Exit Do
                        End If
                        'update the progressor
                        pStepProgressor.Message = c & StringTable.GetString(55739) & numFeatures & StringTable.GetString(55748)
                        pStepProgressor.Position = c
                    End If
                    ' ShapeCopy is used here, so projecting the point does not touch the feature's
                    ' shape. The limit is checked before the projection.
                    pPoint = CType(pFeature.ShapeCopy, IPoint)
                    If Not pPoint.IsEmpty Then
                        totalPoints = totalPoints + 1
                        If Not bBBOK Then
                            If totalPoints > aP Then
                                sMessage = StringTable.GetString(116589)
                                totalPoints = -99
                                Exit Do
                            End If
                        End If
                        If Not tSpRef Is Nothing Then pPoint.Project(tSpRef)
                        If bZzero Then
                            zVal = 0
                        ElseIf bZZ Then
                            If GeometryChecks.HasZValue(pPoint, True) Then
                                zVal = CSng(pPoint.Z)
                            Else
                                zVal = 0
                            End If
                        ElseIf pFeature.Value(elfIndex) Is Nothing Then
                            zVal = 0
                        ElseIf IsDBNull(pFeature.Value(elfIndex)) Then
                            zVal = 0
                        Else
                            zVal = CSng(pFeature.Value(elfIndex))
                        End If
                        'write coordinates
                        binWriter.Write(pPoint.X)
                        binWriter.Write(pPoint.Y)
                        binWriter.Write(zVal)
                    End If
                    pFeature = pFeatureCursor.NextFeature()
                    c = c + 1
                Loop
            End If
            ' The file is closed before any message is shown. After a cancel or an exceeded limit,
            ' the partial file stays on disk.
            binWriter.Close()
            If Not ok Then
                MessageHelper.LogAction(StringTable.GetString(55787), StringTable.GetString(116511), False)
                ' -1 tells a cancel apart from an error or an exceeded limit, which both return
                ' -99.
                ETM_WritePointCoords = -1
            Else
                'return total number of points written or -99
                ETM_WritePointCoords = totalPoints
            End If
        Catch ex As Exception
            MessageHelper.LogAction(Err.Description & ErrorReporter.GetErrorLocation(), StringTable.GetString(116511), False)
            ETM_WritePointCoords = -99
            ' The file is closed here too, keeping what was written. A flush that fails again (a
            ' full disk) still releases the file and was reported above.
            If Not binWriter Is Nothing Then
                Try
                    binWriter.Close()
                Catch
                End Try
            End If
        Finally
            ' Runs on every exit path, including the early exit for a missing field, so the cursor
            ' and the progressor are always released.
            oCursor = pFeatureCursor
            ErrorReporter.ReleaseComObject(oCursor)
            'clean up the progressor
            ok = AppPaths.HideProgressDialog(pProgressDlg, pStepProgressor, pTrackCancel)
        End Try
    End Function

End Module
End Namespace
