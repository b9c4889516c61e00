' Stand-in for the host GIS's API: ESRI.ArcGIS.esriSystem (arrays, names, UIDs, cloning).
Namespace ESRI.ArcGIS.esriSystem

    ''' <summary>
    ''' ArcObjects' IArray also offers Insert, Remove and RemoveAll; this stub declares only Count,
    ''' Element and Add.
    ''' </summary>
    Public Interface IArray
        ReadOnly Property Count() As Integer
        ReadOnly Property Element(ByVal index As Integer) As Object
        Sub Add(ByVal item As Object)
    End Interface

    Public Class Array
        Implements IArray
        Private ReadOnly m_items As New List(Of Object)

        Public ReadOnly Property Count() As Integer Implements IArray.Count
            Get
                Return m_items.Count
            End Get
        End Property

        Public ReadOnly Property Element(ByVal index As Integer) As Object Implements IArray.Element
            Get
                Return m_items(index)
            End Get
        End Property

        Public Sub Add(ByVal item As Object) Implements IArray.Add
            m_items.Add(item)
        End Sub
    End Class

    Public Class ArrayClass
        Inherits Array
    End Class

    Public Interface IName
        ReadOnly Property NameString() As String
    End Interface

    Public Interface IUID
        Property Value() As Object
    End Interface

    Public Class UID
        Implements IUID
        Public Property Value() As Object Implements IUID.Value
    End Class

    Public Class UIDClass
        Inherits UID
    End Class

    Public Interface IClone
        Function Clone() As IClone
    End Interface

End Namespace
