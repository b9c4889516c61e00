' Holds two integer indices together with a double distance as a plain mutable record. Each of the
' three fields has a read-write property, so a caller can create an empty instance and fill it in
' later, or pass all three values to the constructor at once.
Namespace QuavaTec
Public Class clsDist
    Protected _startIndex As Integer
    Protected _endIndex As Integer
    Protected _distance As Double

    ''' <summary>
    ''' The parameterless constructor zeroes every field, so an unset instance reads as indices 0
    ''' and 0 with distance 0.0.
    ''' </summary>
    Public Sub New()
        _startIndex = 0
        _endIndex = 0
        _distance = 0.0
    End Sub

    ''' <summary>
    ''' Stores the arguments as given, with no check on their order, their range or the sign of
    ''' Dist.
    ''' </summary>
    Public Sub New(ByVal i1 As Integer, ByVal i2 As Integer, ByVal Dist As Double)
        _startIndex = i1
        _endIndex = i2
        _distance = Dist
    End Sub

    Public Property StartIndex() As Integer
        Get
            Return _startIndex
        End Get
        Set(ByVal Value As Integer)
            _startIndex = Value
        End Set
    End Property

    Public Property EndIndex() As Integer
        Get
            Return _endIndex
        End Get
        Set(ByVal Value As Integer)
            _endIndex = Value
        End Set
    End Property

    Public Property distance() As Double
        Get
            Return _distance
        End Get
        Set(ByVal Value As Double)
            _distance = Value
        End Set
    End Property
End Class
End Namespace
