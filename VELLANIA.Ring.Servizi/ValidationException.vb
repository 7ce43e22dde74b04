''' <summary>
''' Input or state that a service refuses; its message is meant for the user.
''' </summary>
Public Class ValidationException
    Inherits ApplicationException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
