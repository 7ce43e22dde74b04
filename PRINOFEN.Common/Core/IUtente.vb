' Contract for a user exposing a settable Codice and a read-only NomeCompleto.
Namespace Core
    Public Interface IUtente

        Property Codice As String

        ReadOnly Property NomeCompleto As String

    End Interface
End Namespace
