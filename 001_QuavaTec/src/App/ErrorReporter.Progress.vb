Namespace App

Partial Public Module ErrorReporter
    ''' <summary>How many of n features go between two cancel checks and progress updates (at least 1).</summary>
    Public Function ProgressStepSize(ByVal n As Integer) As Integer
        Return Math.Max(1, n \ 100)
    End Function
End Module

End Namespace
