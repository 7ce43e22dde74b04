' Filter for notes by object type, category and object key. Both type criteria are nullable.
Namespace Core.Note
    Public Class NotaQuery(Of TOggetto As Structure, TCategoria As Structure)
        Public TipoOggetto As Nullable(Of TOggetto)
        Public Categoria As Nullable(Of TCategoria)
        Public ChiaveOggetto As String = ""
    End Class
End Namespace
