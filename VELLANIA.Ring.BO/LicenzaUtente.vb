''' <summary>
''' Holds a user code that starts empty instead of Nothing.
''' </summary>
Public Class LicenzaUtente
    Public Sub New()
        CodiceUtente = ""
    End Sub
    Public Property CodiceUtente As String

End Class
