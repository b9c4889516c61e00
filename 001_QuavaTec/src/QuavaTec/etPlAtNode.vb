' Holds a mutable triple of a String plID, a Short nodeType and a Double ang, settable through the
' constructor or the properties without validation.
Namespace QuavaTec
Public Class ETPlAtNode
    ' parameters
    Protected _plID As String
    Protected _nodeType As Short
    Protected _ang As Double

    ''' <summary>
    ''' The parameterless constructor leaves plID as Nothing and nodeType and ang at 0.
    ''' </summary>
    Sub New()

    End Sub
    Sub New(ByVal plID As String, ByVal nodeType As Short, ByVal ang As Double)
        _plID = plID
        _nodeType = nodeType
        _ang = ang
    End Sub

#Region "Properties"
    Public Property plID() As String
        Get
            Return _plID
        End Get
        Set(ByVal value As String)
            _plID = value
        End Set
    End Property
    Public Property nodeType() As Short
        Get
            Return _nodeType
        End Get
        Set(ByVal value As Short)
            _nodeType = value
        End Set
    End Property
    Public Property ang() As Double
        Get
            Return _ang
        End Get
        Set(ByVal value As Double)
            _ang = value
        End Set
    End Property
#End Region
End Class
End Namespace
