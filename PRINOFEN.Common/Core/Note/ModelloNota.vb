' Note template for an object type given by a structure type parameter, with translatable text and
' a shortcut key.
Namespace Core.Note
    Public Class ModelloNota(Of TOggetto As Structure)
        Public Property Id As Integer = -1
        Public Property Testo As New CampoTraducibile
        Public Property TipoOggetto As TOggetto
        Public Property TastoSceltaRapida As String = ""
    End Class
End Namespace
