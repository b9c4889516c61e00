Namespace App

''' <summary>Text and key helpers of the generate wizard, and its coordinate system choice.</summary>
Partial Public Module ErrorReporter
    ''' <summary>The decimal separator of the user's number format.</summary>
    Public Function EcSeparator() As String
        Return Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Function

    ''' <summary>The text without white space at either end ("" for Nothing).</summary>
    Public Function EcTrimAll(ByVal text As String) As String
        Return If(text, "").Trim()
    End Function

    ''' <summary>True (the key is refused) for what a field name cannot hold: letters, digits, _ and control keys pass.</summary>
    Public Function InpOnly(ByVal box As TextBox, ByVal key As Char) As Boolean
        Return Not (Char.IsLetterOrDigit(key) OrElse key = "_"c OrElse Char.IsControl(key))
    End Function

    ''' <summary>True (the key is refused) for anything but digits and control keys.</summary>
    Public Function DecimalOnly(ByVal box As TextBox, ByVal key As Char) As Boolean
        Return Not (Char.IsDigit(key) OrElse Char.IsControl(key))
    End Function

    ''' <summary>As DecimalOnly, but one decimal separator passes, and with allowNegative a leading minus.</summary>
    Public Function NumberOnly(ByVal box As TextBox, ByVal key As Char, ByVal allowNegative As Boolean) As Boolean
        If key.ToString() = EcSeparator() Then Return box.Text.Contains(key)
        If allowNegative AndAlso key = "-"c Then Return box.SelectionStart > 0 OrElse box.Text.Contains(key)
        Return DecimalOnly(box, key)
    End Function

    ''' <summary>
    ''' The coordinate system of a projection file (.prj) the user chooses, in a dialog owned by hWnd
    ''' and titled with the current system's name; Nothing on cancel.
    ''' </summary>
    Public Function EcSelectMapCoord(ByVal current As ESRI.ArcGIS.Geometry.ISpatialReference, ByVal hasXY As Boolean, ByVal hasZ As Boolean, ByVal hasM As Boolean, ByVal hWnd As Integer) As ESRI.ArcGIS.Geometry.ISpatialReference
        Using pDialog As New OpenFileDialog With {.Filter = "*.prj|*.prj", .Title = current.Name}
            If pDialog.ShowDialog(Control.FromHandle(New IntPtr(hWnd))) <> DialogResult.OK Then Return Nothing
            Return New ESRI.ArcGIS.Geometry.SpatialReferenceEnvironment().CreateESRISpatialReferenceFromPRJFile(pDialog.FileName)
        End Using
    End Function
End Module

End Namespace
