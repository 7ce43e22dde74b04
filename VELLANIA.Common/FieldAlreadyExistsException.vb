''' <summary>
''' Raised by DbUtil field operations when the user field already exists.
''' </summary>
<Serializable()> Public Class FieldAlreadyExistsException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New()
    End Sub

End Class
