' Keeps a name, an ArcGIS geometry point and a numeric position together as one mutable record,
' read and written through properties that do no checking.
Imports ESRI.ArcGIS.Geometry


Namespace QuavaTec

Public Class ButPoint
  Protected _name As String
  Protected _point As ESRI.ArcGIS.Geometry.IPoint
  Protected _pos As Double
  ''' <summary>
  ''' Leaves the name and point as Nothing and the position at 0 until the properties are set.
  ''' </summary>
  Public Sub New()
  End Sub
  Public Sub New(ByVal name As String, ByVal point As IPoint, ByVal pos As Double)
    Me._name = name
    Me._point = point
    Me._pos = pos
  End Sub

  Public Property Name() As String
    Get
      Return Me._name
    End Get
    Set(ByVal Value As String)
      Me._name = Value
    End Set
  End Property

  Public Property point() As IPoint
    Get
      Return Me._point
    End Get
    Set(ByVal Value As IPoint)
      Me._point = Value
    End Set
  End Property

  Public Property Position() As Double
    Get
      Return Me._pos
    End Get
    Set(ByVal Value As Double)
      Me._pos = Value
    End Set
  End Property

End Class

End Namespace
