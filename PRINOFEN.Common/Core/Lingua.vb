Namespace Core
    ''' <summary>
    ''' A language that field translations can be written in: its code and description.
    ''' </summary>
    Public Class Lingua
        Public Property Codice As String = ""
        Public Property Descrizione As String = ""
    End Class
End Namespace
