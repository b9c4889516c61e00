Namespace App

Partial Public Module AppGlobals
    ''' <summary>The administrator's licence while one is held; Nothing otherwise, as here.</summary>
    Public ArcGISAdmin As QuavaTec.AdminLicense = Nothing
End Module

End Namespace

Namespace QuavaTec

''' <summary>An administrator's licence held by the plug-in.</summary>
Public Class AdminLicense
    ''' <summary>Gives the licence up: the plug-in leaves the admin state.</summary>
    Public Function ReleaseLicense() As Boolean
        App.AppGlobals.ArcGISAdmin = Nothing
        App.AppGlobals.ApplicationAdm = False
        Return True
    End Function
End Class

End Namespace
