' Holds one mutable record of X, Y, Z and Pos as Doubles plus a String XY, with pass-through
' properties and no validation.
Namespace QuavaTec
Public Class etVertex
    ' parameters
    Protected _X As Double
    Protected _Y As Double
    Protected _Z As Double
    Protected _Pos As Double
    ''' <summary>
    ''' XY is stored apart from X and Y; setting either number never updates it, so callers must
    ''' keep the two in step themselves.
    ''' </summary>
    Protected _XY As String

    ' constructor
    Sub New()

    End Sub
    ''' <summary>
    ''' The parameterless constructor leaves the numbers at 0 and XY as Nothing; this one stores all
    ''' five arguments unchanged.
    ''' </summary>
    Sub New(ByVal x As Double, ByVal y As Double, ByVal Z As Double, ByVal Pos As Double, ByVal XY As String)
        _X = x
        _Y = y
        _Z = Z
        _Pos = Pos
        _XY = XY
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
    Public Property Z() As Double
        Get
            Return _Z
        End Get
        Set(ByVal value As Double)
            _Z = value
        End Set
    End Property
    Public Property Pos() As Double
        Get
            Return _Pos
        End Get
        Set(ByVal value As Double)
            _Pos = value
        End Set
    End Property
    Public Property XY() As String
        Get
            Return _XY
        End Get
        Set(ByVal value As String)
            _XY = value
        End Set
    End Property

End Class
End Namespace
