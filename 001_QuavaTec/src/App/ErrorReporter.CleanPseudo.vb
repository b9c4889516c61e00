Namespace App

Partial Public Module ErrorReporter
    ''' <summary>The notice that a wizard's unregistered limit refused the layer: the gates' notice, naming the wizard.</summary>
    Public Function ShowLimitMessage(ByVal caption As String) As Boolean
        Return ShowError(caption)
    End Function
End Module

End Namespace
