Namespace Servizi
''' <summary>
''' Data refused by a check; the message says why and is shown to the user as it is.
''' </summary>
Public Class ValidationException
    Inherits ApplicationException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
End Namespace
