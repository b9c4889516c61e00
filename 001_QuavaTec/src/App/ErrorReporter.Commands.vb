Namespace App

Partial Public Module ErrorReporter
    ''' <summary>
    ''' The top-left corner that centres a dialog of the given size on the screen's working area.
    ''' False when no screen can be read; the caller then keeps the designer position.
    ''' </summary>
    Public Function CalculateCenterForm(ByRef x As Integer, ByRef y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
        Try
            Dim pArea As Rectangle = Screen.PrimaryScreen.WorkingArea
            x = pArea.Left + (pArea.Width - width) \ 2
            y = pArea.Top + (pArea.Height - height) \ 2
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The program that opens the maker's web pages: the stored setting Browser, else the system's
    ''' URL opener.
    ''' </summary>
    Public Function GetHomepage() As String
        Dim pBrowser As String = TempPathHelpers.GetReg("Browser")
        If pBrowser = "" Then pBrowser = "sensible-browser"
        Return pBrowser
    End Function
End Module

End Namespace
