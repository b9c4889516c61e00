Namespace App

''' <summary>Writes coordinates, or azimuth and distance, of features into fields of their own class.</summary>
Partial Public Module CoordinateWriter
    ''' <summary>The units of the polyline tool: azimuth and distance, decimal X and Y, or X and Y as degrees, minutes and seconds.</summary>
    Public Const ET_Angles As String = "ANGLES"
    Public Const ET_DD As String = "DD"
    Public Const ET_DMS As String = "DMS"

    ''' <summary>
    ''' The start of the polyline tool's field names: the interval rounded to 0 (the start of the
    ''' line) or 1 (its end), as Math.Round gives it.
    ''' </summary>
    Public Function IntervalFieldPrefix(ByVal interval As Double) As String
        Return "P" & CStr(Math.Round(interval))
    End Function

    ''' <summary>
    ''' Writes one coordinate pair per polygon, of its centroid, into fields named after the unit
    ''' ("Km" when isKm, else "M"): "D°" gives the coordinates in the unit (metres, or kilometres)
    ''' in &lt;unit&gt;_x and &lt;unit&gt;_y; "DM°" gives Y and X read as degrees in &lt;unit&gt;_latD and
    ''' &lt;unit&gt;_lonD as degrees + minutes / 100; "DMS°" the same as text d°m's". Values are rounded to
    ''' the decimals (of the minutes or seconds for DM° and DMS°), upwards when roundUp.
    ''' </summary>
    Public Function WritePolygonCoordinates(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal isKm As Boolean, ByVal format As String, ByVal roundUp As Boolean, ByVal decimals As Integer, ByRef errMsg As String) As Boolean
        Try
            Dim pUnit As String = If(isKm, "Km", "M")
            Dim pDegrees As Boolean = format <> "D°"
            Dim pType As ESRI.ArcGIS.Geodatabase.esriFieldType = If(format = "DMS°", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)
            Dim iFirst As Integer = FieldHelper.EnsureField(fc, pUnit & If(pDegrees, "_latD", "_x"), pType)
            Dim iSecond As Integer = FieldHelper.EnsureField(fc, pUnit & If(pDegrees, "_lonD", "_y"), pType)
            FieldHelper.UpdateEachFeature(fc, Sub(pFeature)
                Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = CType(pFeature.Shape, ESRI.ArcGIS.Geometry.IArea).Centroid
                Select Case format
                    Case "D°"
                        Dim pScale As Double = If(isKm, 1000, 1)
                        pFeature.Value(iFirst) = Rounded(pPoint.X / pScale, decimals, roundUp)
                        pFeature.Value(iSecond) = Rounded(pPoint.Y / pScale, decimals, roundUp)
                    Case "DM°"
                        pFeature.Value(iFirst) = DegreesMinutes(pPoint.Y, decimals, roundUp)
                        pFeature.Value(iSecond) = DegreesMinutes(pPoint.X, decimals, roundUp)
                    Case Else
                        pFeature.Value(iFirst) = DegreesMinutesSeconds(pPoint.Y, decimals, roundUp)
                        pFeature.Value(iSecond) = DegreesMinutesSeconds(pPoint.X, decimals, roundUp)
                End Select
            End Sub)
            Return True
        Catch ex As Exception
            errMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes, per polyline, the point at the interval (a ratio of its length from its start;
    ''' rounded to its start or end when endPointsOnly) into fields named from IntervalFieldPrefix:
    ''' ET_Angles gives _AZTH, the azimuth of the line there (degrees clockwise from north), and
    ''' _DIST, the distance along the line to it; ET_DD gives _X and _Y; ET_DMS gives _X_DMS and
    ''' _Y_DMS as text d°m's". Values are rounded to the precision (of the seconds for ET_DMS).
    ''' </summary>
    Public Function CalculatePolylineVerticesCoordinates(ByVal fc As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal interval As Double, ByVal unit As String, ByVal endPointsOnly As Boolean, ByVal precision As Integer, ByRef message As String) As Boolean
        Try
            Dim pPrefix As String = IntervalFieldPrefix(interval)
            Dim pRatio As Double = If(endPointsOnly, Math.Round(interval), interval)
            Dim pType As ESRI.ArcGIS.Geodatabase.esriFieldType = If(unit = ET_DMS, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble)
            Dim pNames As String() = If(unit = ET_Angles, {"_AZTH", "_DIST"}, If(unit = ET_DMS, {"_X_DMS", "_Y_DMS"}, {"_X", "_Y"}))
            Dim iFirst As Integer = FieldHelper.EnsureField(fc, pPrefix & pNames(0), pType)
            Dim iSecond As Integer = FieldHelper.EnsureField(fc, pPrefix & pNames(1), pType)
            FieldHelper.UpdateEachFeature(fc, Sub(pFeature)
                Dim pCurve As ESRI.ArcGIS.Geometry.ICurve = pFeature.Shape
                Dim pDistance As Double = pRatio * pCurve.Length
                Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = PointAlong(pCurve, pDistance)
                Select Case unit
                    Case ET_Angles
                        Dim pBefore As ESRI.ArcGIS.Geometry.IPoint = PointAlong(pCurve, pDistance - pCurve.Length / 1000000.0)
                        Dim pAfter As ESRI.ArcGIS.Geometry.IPoint = PointAlong(pCurve, pDistance + pCurve.Length / 1000000.0)
                        Dim pAzimuth As Double = Math.Atan2(pAfter.X - pBefore.X, pAfter.Y - pBefore.Y) * 180 / Math.PI
                        pFeature.Value(iFirst) = Rounded(If(pAzimuth < 0, pAzimuth + 360, pAzimuth), precision, False)
                        pFeature.Value(iSecond) = Rounded(pDistance, precision, False)
                    Case ET_DMS
                        pFeature.Value(iFirst) = DegreesMinutesSeconds(pPoint.X, precision, False)
                        pFeature.Value(iSecond) = DegreesMinutesSeconds(pPoint.Y, precision, False)
                    Case Else
                        pFeature.Value(iFirst) = Rounded(pPoint.X, precision, False)
                        pFeature.Value(iSecond) = Rounded(pPoint.Y, precision, False)
                End Select
            End Sub)
            Return True
        Catch ex As Exception
            message = ex.Message
            Return False
        End Try
    End Function

    Private Function PointAlong(ByVal curve As ESRI.ArcGIS.Geometry.ICurve, ByVal distance As Double) As ESRI.ArcGIS.Geometry.IPoint
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = New ESRI.ArcGIS.Geometry.Point
        curve.QueryPoint(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, distance, False, pPoint)
        Return pPoint
    End Function

    Private Function Rounded(ByVal value As Double, ByVal decimals As Integer, ByVal up As Boolean) As Double
        If Not up Then Return Math.Round(value, decimals, MidpointRounding.AwayFromZero)
        Return Math.Round(Math.Ceiling(value * 10 ^ decimals) / 10 ^ decimals, decimals)
    End Function

    ''' <summary>Degrees + minutes / 100, the minutes rounded to the decimals.</summary>
    Private Function DegreesMinutes(ByVal value As Double, ByVal decimals As Integer, ByVal up As Boolean) As Double
        Dim pMinutes As Double = Rounded(Math.Abs(value) * 60, decimals, up)
        Dim pDegrees As Double = Math.Floor(pMinutes / 60)
        Return Math.Sign(value) * Math.Round(pDegrees + (pMinutes - pDegrees * 60) / 100, decimals + 2)
    End Function

    ''' <summary>The value as text d°m's", the seconds rounded to the decimals.</summary>
    Private Function DegreesMinutesSeconds(ByVal value As Double, ByVal decimals As Integer, ByVal up As Boolean) As String
        Dim pSeconds As Double = Rounded(Math.Abs(value) * 3600, decimals, up)
        Dim pDegrees As Double = Math.Floor(pSeconds / 3600)
        Dim pMinutes As Double = Math.Floor((pSeconds - pDegrees * 3600) / 60)
        Dim pRest As Double = pSeconds - pDegrees * 3600 - pMinutes * 60
        Return If(value < 0, "-", "") & pDegrees & "°" & pMinutes & "'" & pRest.ToString("F" & decimals, Globalization.CultureInfo.InvariantCulture) & """"
    End Function
End Module

End Namespace
