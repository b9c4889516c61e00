Namespace QuavaTec
''' <summary>
''' Holds an XY point with two position values. The parameterless constructor leaves all four at 0.
''' </summary>
Public Class ETPointPos
    ' parameters
    Protected _X As Double
    Protected _Y As Double
    ''' <summary>
    ''' Pos1 and Pos2 are stored alongside the coordinates but are never derived from or checked
    ''' against X and Y.
    ''' </summary>
    Protected _Pos1 As Double
    Protected _Pos2 As Double
    ' constructor
    Sub New()

    End Sub
    ''' <summary>
    ''' Arguments are assigned in order x, y, Pos1, Pos2 with no validation, so NaN, infinity or
    ''' negative values are kept as given.
    ''' </summary>
    Sub New(ByVal x As Double, ByVal y As Double, ByVal Pos1 As Double, ByVal Pos2 As Double)
        _X = x
        _Y = y
        _Pos1 = Pos1
        _Pos2 = Pos2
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
    Public Property Pos1() As Double
        Get
            Return _Pos1
        End Get
        Set(ByVal value As Double)
            _Pos1 = value
        End Set
    End Property
    ''' <summary>
    ''' Each property reads and writes its own field directly, so a setter has no side effect on the
    ''' other three values.
    ''' </summary>
    Public Property Pos2() As Double
        Get
            Return _Pos2
        End Get
        Set(ByVal value As Double)
            _Pos2 = value
        End Set
    End Property
End Class
End Namespace
