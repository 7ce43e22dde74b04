' An exception type with one constructor that leaves the message unset and one that sets it.
Namespace Eccezioni
Public Class B1MissingLicenseException
    Inherits Exception

    Sub New()
    End Sub

    Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
End Namespace
