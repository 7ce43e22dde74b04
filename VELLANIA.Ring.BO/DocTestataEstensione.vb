Public Class DocTestataEstensione

    ''' <summary>
    ''' Fills the auto-property backing fields; both properties stay settable afterwards.
    ''' </summary>
    Public Sub New(objectType As String, docEntry As Integer)
        _ObjectType = objectType
        _DocEntry = docEntry
    End Sub

    Public Property ObjectType As String
    Public Property DocEntry As Integer
    Public Property Conai As Boolean
End Class
