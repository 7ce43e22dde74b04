' One line of a note, with a position for ordering, translatable text and a highlight flag. Id is
' left out of JSON.
Imports Newtonsoft.Json

Namespace Core.Note
    Public Class NotaDettaglio
        <JsonIgnore()>
        Public Property Id As Integer = -1
        Public Property Posizione As Integer

        Public Property Testo As New CampoTraducibile

        Public Property Evidenzia As Boolean

    End Class
End Namespace
