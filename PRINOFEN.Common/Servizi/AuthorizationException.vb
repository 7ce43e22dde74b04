' Exception type built only from a message, passed to ApplicationException.
Namespace Servizi
Public Class AuthorizationException
    Inherits ApplicationException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
End Namespace
