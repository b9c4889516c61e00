' Describes a run of columns within a single grid row as a plain mutable record of one row index
' and a start and end column.
Namespace QuavaTec
Public Class clsRange
    Protected _row As Integer
    Protected _startColumn As Integer
    Protected _endColumn As Integer

    ''' <summary>
    ''' Takes the row (y) first and then the two columns (x1, x2). It does no bounds or ordering
    ''' check, so StartColumn may exceed EndColumn if the caller passes them that way.
    ''' </summary>
    Public Sub New(ByVal y As Integer, ByVal x1 As Integer, ByVal x2 As Integer)
        _row = y
        _startColumn = x1
        _endColumn = x2
    End Sub

    Public Property Row() As Integer
        Get
            Return _row
        End Get
        Set(ByVal Value As Integer)
            _row = Value
        End Set
    End Property

    Public Property StartColumn() As Integer
        Get
            Return _startColumn
        End Get
        Set(ByVal Value As Integer)
            _startColumn = Value
        End Set
    End Property

    Public Property EndColumn() As Integer
        Get
            Return _endColumn
        End Get
        Set(ByVal Value As Integer)
            _endColumn = Value
        End Set
    End Property
End Class
End Namespace
