' Stand-in for the host GIS's API: the cancel tracker (esriSystem, Display). Nothing cancels here.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface ITrackCancel
        Property CheckTime() As Integer
        Function [Continue]() As Boolean
    End Interface

End Namespace

Namespace ESRI.ArcGIS.Display

    Public Class CancelTracker
        Implements ESRI.ArcGIS.esriSystem.ITrackCancel
        Public Property CheckTime() As Integer Implements ESRI.ArcGIS.esriSystem.ITrackCancel.CheckTime

        Public Function [Continue]() As Boolean Implements ESRI.ArcGIS.esriSystem.ITrackCancel.Continue
            Return True
        End Function
    End Class

    Public Class CancelTrackerClass
        Inherits CancelTracker
    End Class

End Namespace
