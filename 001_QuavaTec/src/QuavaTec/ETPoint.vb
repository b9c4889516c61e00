' Holds a mutable pair of X and Y values with no validation; the parameterless constructor leaves
' both at 0.
Namespace QuavaTec
Public Class ETPoint
    ' parameters
    Protected _X As Double
    ''' <summary>
    ''' The fields are Protected, so derived classes can set them without going through the
    ''' properties.
    ''' </summary>
    Protected _Y As Double

    ' constructors
    Sub New()

    End Sub
    Sub New(ByVal x As Double, ByVal y As Double)
        _X = x
        _Y = y
    End Sub

    ' properties
    Public Property X() As Double
        Get
            Return _X
        End Get
        Set(ByVal value As Double)
            _X = value
        End Set
    End Property
    Public Property Y() As Double
        Get
            Return _Y
        End Get
        Set(ByVal value As Double)
            _Y = value
        End Set
    End Property
End Class
End Namespace
