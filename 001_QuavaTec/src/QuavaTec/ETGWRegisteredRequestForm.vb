Namespace QuavaTec
''' <summary>
''' The request dialog of a registered user: the same request, carrying the registered serial. It
''' has no controls of its own, hence no designer file.
''' </summary>
Public Class ETGWRegisteredRequestForm
    Inherits ETGWRequestForm
End Class
End Namespace
