' Holds a line segment as start and end coordinates stored as doubles. Each coordinate can be read
' and written on its own, so a caller can move one endpoint without touching the other.
Namespace QuavaTec
Public Class clsSegment
    Protected _startX As Double
    Protected _startY As Double
    Protected _endX As Double
    Protected _endY As Double

    ''' <summary>
    ''' Arguments run x, y for the start and then x, y for the end. This differs from clsRange,
    ''' whose constructor takes the row first. Start and end may coincide, because nothing rejects a
    ''' zero-length segment.
    ''' </summary>
    Public Sub New(ByVal xCoor1 As Double, ByVal yCoor1 As Double, ByVal xCoor2 As Double, ByVal yCoor2 As Double)
        _startX = xCoor1
        _startY = yCoor1
        _endX = xCoor2
        _endY = yCoor2
    End Sub

    Public Property StartX() As Double
        Get
            Return _startX
        End Get
        Set(ByVal Value As Double)
            _startX = Value
        End Set
    End Property

    Public Property StartY() As Double
        Get
            Return _startY
        End Get
        Set(ByVal Value As Double)
            _startY = Value
        End Set
    End Property

    Public Property EndX() As Double
        Get
            Return _endX
        End Get
        Set(ByVal Value As Double)
            _endX = Value
        End Set
    End Property

    Public Property EndY() As Double
        Get
            Return _endY
        End Get
        Set(ByVal Value As Double)
            _endY = Value
        End Set
    End Property
End Class
End Namespace
