Namespace App

Partial Module AppPaths
    ''' <summary>
    ''' Makes and shows a progress dialog with its step progressor (range 0 to max) and cancel
    ''' tracker, handing all three back. False when they could not be set up.
    ''' </summary>
    Public Function ShowProgressDialog(ByRef dlg As ESRI.ArcGIS.Framework.IProgressDialog2, ByRef stepProg As ESRI.ArcGIS.esriSystem.IStepProgressor, ByRef track As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal max As Integer, ByVal stepSize As Integer, ByVal title As String, ByVal label As String, ByVal cancelEnabled As Boolean) As Boolean
        Try
            track = New ESRI.ArcGIS.Display.CancelTracker
            dlg = New ESRI.ArcGIS.Framework.ProgressDialogFactory().Create(track, 0)
            dlg.CancelEnabled = cancelEnabled
            dlg.Title = title
            dlg.Description = label
            stepProg = CType(dlg, ESRI.ArcGIS.esriSystem.IStepProgressor)
            stepProg.MinRange = 0
            stepProg.MaxRange = max
            stepProg.StepValue = stepSize
            dlg.ShowDialog()
            Return True
        Catch ex As Exception
            MessageHelper.LogAction(ex.Message & ErrorReporter.GetErrorLocation(), title, False)
            Return False
        End Try
    End Function

    ''' <summary>Hides the progress dialog of ShowProgressDialog and lets go of the three objects (any may be Nothing).</summary>
    Public Function HideProgressDialog(ByRef dlg As ESRI.ArcGIS.Framework.IProgressDialog2, ByRef stepProg As ESRI.ArcGIS.esriSystem.IStepProgressor, ByRef track As ESRI.ArcGIS.esriSystem.ITrackCancel) As Boolean
        If dlg IsNot Nothing Then dlg.HideDialog()
        dlg = Nothing
        stepProg = Nothing
        track = Nothing
        Return True
    End Function
End Module

End Namespace
