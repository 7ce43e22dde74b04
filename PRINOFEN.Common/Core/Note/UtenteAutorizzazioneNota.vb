' Authorization level a user has for notes of one object type and category. It ranges from not
' visible through read-only to full, with None as the default.
Namespace Core.Note
    Public Class UtenteAutorizzazioneNota(Of TOggetto As Structure, TCategoria As Structure)
        Public Enum EnAutorizzazione
            None
            NonVisibile
            SolaLettura
            Piena
        End Enum

        Public Property TipoOggetto As TOggetto
        Public Property Categoria As TCategoria
        Public Property Autorizzazione As EnAutorizzazione = EnAutorizzazione.None

    End Class
End Namespace
