' Holds ten mutable values for one item: X, Y, Z, X1 and Y1 as Doubles, OID and Center as
' Integers, and Cost, WCost and CutOff as Doubles. The properties read and write the Protected
' fields directly, with no validation and no links between them.
Namespace QuavaTec
Public Class ETNCustomer
    ' parameters
    Protected _X As Double
    Protected _Y As Double
    Protected _Z As Double
    Protected _X1 As Double
    Protected _Y1 As Double
    ''' <summary>
    ''' OID and Center are Integer here, while ETNFacility stores Center as a Byte, so converting a
    ''' value above 255 between them overflows.
    ''' </summary>
    Protected _OID As Integer
    Protected _Center As Integer
    ''' <summary>
    ''' Cost, WCost and CutOff are independent Doubles; no setter keeps one in step with another.
    ''' </summary>
    Protected _Cost As Double
    Protected _WCost As Double
    Protected _CutOff As Double

    ' constructor
    Sub New(ByVal xVal As Double, ByVal yVal As Double, ByVal zVal As Double, _
          ByVal x1Val As Double, ByVal y1Val As Double, ByVal OIDVal As Integer, _
          ByVal CenterVal As Integer, ByVal CostVal As Double, ByVal WCostVal As Double, _
          ByVal CutOffVal As Double)
        ' This ten-argument constructor is the only one, so every instance needs all values up
        ' front; the arguments are stored unchanged, in parameter order.
        _X = xVal
        _Y = yVal
        _Z = zVal
        _X1 = x1Val
        _Y1 = y1Val
        _OID = OIDVal
        _Center = CenterVal
        _Cost = CostVal
        _WCost = WCostVal
        _CutOff = CutOffVal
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
    Public Property X1() As Double
        Get
            Return _X1
        End Get
        Set(ByVal value As Double)
            _X1 = value
        End Set
    End Property
    Public Property Y1() As Double
        Get
            Return _Y1
        End Get
        Set(ByVal value As Double)
            _Y1 = value
        End Set
    End Property
    ''' <summary>
    ''' OID is stored as given; duplicates across instances are not detected here.
    ''' </summary>
    Public Property OID() As Integer
        Get
            Return _OID
        End Get
        Set(ByVal value As Integer)
            _OID = value
        End Set
    End Property
    Public Property Center() As Integer
        Get
            Return _Center
        End Get
        Set(ByVal value As Integer)
            _Center = value
        End Set
    End Property
    Public Property Cost() As Double
        Get
            Return _Cost
        End Get
        Set(ByVal value As Double)
            _Cost = value
        End Set
    End Property
    Public Property WCost() As Double
        Get
            Return _WCost
        End Get
        Set(ByVal value As Double)
            _WCost = value
        End Set
    End Property
    Public Property CutOff() As Double
        Get
            Return _CutOff
        End Get
        Set(ByVal value As Double)
            _CutOff = value
        End Set
    End Property

End Class
End Namespace
