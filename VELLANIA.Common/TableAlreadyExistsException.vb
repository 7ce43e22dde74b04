''' <summary>
''' Raised by DbUtil.AddUserTable when the user table already exists.
''' </summary>
<Serializable()> Public Class TableAlreadyExistsException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New()
    End Sub

End Class
