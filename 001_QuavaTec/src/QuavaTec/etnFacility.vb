' Holds one mutable record: X, Y and Z as Doubles, an Integer OID, and three Byte values named
' Candidate, Center and Fixed, exposed through pass-through properties.
Namespace QuavaTec
Public Class ETNFacility
    ' parameters
    Protected _X As Double
    Protected _Y As Double
    Protected _Z As Double
    Protected _OID As Integer
    ''' <summary>
    ''' The three Byte fields each hold 0 to 255; a caller converting a larger Integer gets an
    ''' OverflowException unless overflow checks are off.
    ''' </summary>
    Protected _Candidate As Byte
    ''' <summary>
    ''' Center here is a Byte while ETNCustomer.Center is an Integer, so copying a customer's value
    ''' above 255 into it overflows.
    ''' </summary>
    Protected _Center As Byte
    Protected _Fixed As Byte

    ' constructor
    Sub New(ByVal xVal As Double, ByVal yVal As Double, ByVal zVal As Double, _
           ByVal OIDVal As Integer, ByVal CandVal As Byte, ByVal CenterVal As Byte, ByVal FixedVal As Byte)
        ' There is no parameterless constructor, so all seven values must be supplied; they are
        ' stored unchanged.
        _X = xVal
        _Y = yVal
        _Z = zVal
        _OID = OIDVal
        _Candidate = CandVal
        _Center = CenterVal
        _Fixed = FixedVal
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
    Public Property OID() As Integer
        Get
            Return _OID
        End Get
        Set(ByVal value As Integer)
            _OID = value
        End Set
    End Property
    Public Property Candidate() As Byte
        Get
            Return _Candidate
        End Get
        Set(ByVal value As Byte)
            _Candidate = value
        End Set
    End Property
    Public Property Center() As Byte
        Get
            Return _Center
        End Get
        Set(ByVal value As Byte)
            _Center = value
        End Set
    End Property
    Public Property Fixed() As Byte
        Get
            Return _Fixed
        End Get
        Set(ByVal value As Byte)
            _Fixed = value
        End Set
    End Property
End Class
End Namespace
