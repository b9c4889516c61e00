Namespace QuavaTec
''' <summary>
''' Models a segment between two points; the parameterless constructor leaves P1 and P2 at their
''' default values until the properties are set.
''' </summary>
Public Class ETLine
    ' parameters
    Protected _P1 As ETPoint
    Protected _P2 As ETPoint

    ' constructors
    Sub New()

    End Sub

    ''' <summary>
    ''' Endpoints are stored without any checks, so they may coincide.
    ''' </summary>
    Sub New(ByVal p1 As ETPoint, ByVal p2 As ETPoint)
        _P1 = p1
        _P2 = p2
    End Sub

    ' properties
    Public Property P1() As ETPoint
        Get
            Return _P1
        End Get
        Set(ByVal value As ETPoint)
            _P1 = value
        End Set
    End Property
    Public Property P2() As ETPoint
        Get
            Return _P2
        End Get
        Set(ByVal value As ETPoint)
            _P2 = value
        End Set
    End Property
End Class
End Namespace
