''' <summary>
''' Project-level exception that only passes its message to Servizi.ValidationException.
''' </summary>
Public Class ValidationException
    Inherits Servizi.ValidationException

    Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
