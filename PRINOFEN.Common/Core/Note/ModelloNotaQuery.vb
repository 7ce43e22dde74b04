' Filter for note templates. The object type is nullable, so it can be omitted.
Namespace Core.Note
    Public Class ModelloNotaQuery(Of TOggetto As Structure)
        Public TastoSceltaRapida As String = ""
        Public TipoOggetto As Nullable(Of TOggetto)
    End Class
End Namespace
