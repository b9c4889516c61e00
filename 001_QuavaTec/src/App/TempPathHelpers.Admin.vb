Namespace App

' The tool control and the Alternative command enable themselves from these two. GetAdmState is
' the admin state an administrator's install keeps with the plug-in's stored settings, so it is ""
' on an ordinary install. GetAdm, asked only when there is none, tells whether the host runs the
' plug-in's commands for this user; the host does so for every user once it has handed over its
' application. So an ordinary, unregistered install opens the panel and the wizards, and the
' wizards keep their unregistered limits.
Partial Module TempPathHelpers
    Public Function GetAdmState() As String
        Return GetReg("AdmState")
    End Function

    Public Function GetAdm() As Boolean
        Return ApplicationHost.MxApplication IsNot Nothing
    End Function
End Module

End Namespace
