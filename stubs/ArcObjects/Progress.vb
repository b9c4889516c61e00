' Stand-in for the host GIS's API: the progress dialog (Framework) and its step progressor (esriSystem).
' Nothing is shown here; the dialog keeps what it is told and counts its steps.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface IStepProgressor
        Property MinRange() As Integer
        Property MaxRange() As Integer
        Property StepValue() As Integer
        Property Message() As String
        Sub [Step]()
        Sub Hide()
    End Interface

End Namespace

Namespace ESRI.ArcGIS.Framework

    Public Enum esriProgressAnimationTypes
        esriProgressSpiral = 0
    End Enum

    Public Interface IProgressDialog2
        Property CancelEnabled() As Boolean
        Property Title() As String
        Property Description() As String
        Property Animation() As esriProgressAnimationTypes
        Sub HideDialog()
    End Interface

    Public Interface IProgressDialogFactory
        Function Create(ByVal trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal hWnd As Integer) As ESRI.ArcGIS.esriSystem.IStepProgressor
    End Interface

    Public Class ProgressDialog
        Implements IProgressDialog2, ESRI.ArcGIS.esriSystem.IStepProgressor
        Public Property CancelEnabled() As Boolean Implements IProgressDialog2.CancelEnabled
        Public Property Title() As String Implements IProgressDialog2.Title
        Public Property Description() As String Implements IProgressDialog2.Description
        Public Property Animation() As esriProgressAnimationTypes Implements IProgressDialog2.Animation
        Public Property MinRange() As Integer Implements ESRI.ArcGIS.esriSystem.IStepProgressor.MinRange
        Public Property MaxRange() As Integer Implements ESRI.ArcGIS.esriSystem.IStepProgressor.MaxRange
        Public Property StepValue() As Integer Implements ESRI.ArcGIS.esriSystem.IStepProgressor.StepValue
        Public Property Message() As String Implements ESRI.ArcGIS.esriSystem.IStepProgressor.Message
        Public Property Position() As Integer

        Public Sub [Step]() Implements ESRI.ArcGIS.esriSystem.IStepProgressor.Step
            Position += StepValue
        End Sub

        Public Sub Hide() Implements ESRI.ArcGIS.esriSystem.IStepProgressor.Hide
        End Sub

        Public Sub HideDialog() Implements IProgressDialog2.HideDialog
        End Sub
    End Class

    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory

        Public Function Create(ByVal trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal hWnd As Integer) As ESRI.ArcGIS.esriSystem.IStepProgressor Implements IProgressDialogFactory.Create
            Return New ProgressDialog
        End Function
    End Class

    Public Class ProgressDialogFactoryClass
        Inherits ProgressDialogFactory
    End Class

End Namespace
