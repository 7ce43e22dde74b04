' Filter criteria for looking up grid authorizations. Id is nullable and the string fields default
' to empty.
Namespace Core
    Public Class AutorizzazioneUtentegrigliaQuery
        Public Id As Integer?
        Public IdForm As String = String.Empty
        Public IdGriglia As String = String.Empty
        Public IdVista As String = String.Empty
        Public CodiceUtente As String = String.Empty
    End Class
End Namespace
