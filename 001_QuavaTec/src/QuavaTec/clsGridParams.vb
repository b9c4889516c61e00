' Derives the layout of a raster grid from an ArcGIS envelope and a cell size. Column and row
' counts are rounded up so that the grid covers the whole envelope, and the upper-right corner is
' rebuilt from those counts instead of being copied from the envelope. The grid is anchored at the
' envelope's lower-left corner. Each property writes only its own field and nothing is recomputed,
' so a caller that changes cellSize or a corner afterwards must update the counts and corners
' itself.
Imports ESRI.ArcGIS.Geometry

Namespace QuavaTec
Public Class clsGridParams
    Protected _lowerLeftX As Double
    Protected _lowerLeftY As Double
    Protected _upperRightX As Double
    Protected _upperRightY As Double
    Protected _width As Integer
    Protected _height As Integer
    Protected _cellsize As Double

    Public Sub New(ByVal pEnv As IEnvelope, ByVal dCellSize As Double)
        Try
            Dim h, w As Double
            _cellsize = dCellSize
            _lowerLeftX = pEnv.XMin
            _lowerLeftY = pEnv.YMin
            w = pEnv.Width
            h = pEnv.Height
            ' Rounds up to whole cells: a width of 105 with cell size 10 gives 10.5, so there are
            ' 11 columns. CInt is exact here because Ceiling already returns an integral value.
            _width = CInt(Math.Ceiling(w / _cellsize))
            ' A zero cell size makes the quotient infinite or NaN, which CInt rejects with an
            ' exception. The Catch block then rethrows that exception unchanged.
            _height = CInt(Math.Ceiling(h / _cellsize))
            ' Because the corner is computed from whole cells, it can lie past the envelope: in
            ' the example above, XMin plus 110 overshoots XMax by 5.
            _upperRightX = _lowerLeftX + _width * _cellsize
            _upperRightY = _lowerLeftY + _height * _cellsize
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Property LowerLeftX() As Double
        Get
            Return _lowerLeftX
        End Get
        Set(ByVal Value As Double)
            _lowerLeftX = Value
        End Set
    End Property

    Public Property LowerLeftY() As Double
        Get
            Return _lowerLeftY
        End Get
        Set(ByVal Value As Double)
            _lowerLeftY = Value
        End Set
    End Property

    Public Property UpperRightX() As Double
        Get
            Return _upperRightX
        End Get
        Set(ByVal Value As Double)
            _upperRightX = Value
        End Set
    End Property

    Public Property UpperRightY() As Double
        Get
            Return _upperRightY
        End Get
        Set(ByVal Value As Double)
            _upperRightY = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the number of columns, not a width in map units.
    ''' </summary>
    Public Property iWidth() As Integer
        Get
            Return _width
        End Get
        Set(ByVal Value As Integer)
            _width = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the number of rows, not a height in map units.
    ''' </summary>
    Public Property iHeight() As Integer
        Get
            Return _height
        End Get
        Set(ByVal Value As Integer)
            _height = Value
        End Set
    End Property

    Public Property cellSize() As Double
        Get
            Return _cellsize
        End Get
        Set(ByVal Value As Double)
            _cellsize = Value
        End Set
    End Property
End Class
End Namespace
