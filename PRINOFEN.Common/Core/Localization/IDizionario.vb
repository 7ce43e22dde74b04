' Contract to translate a key per culture, check culture support and raise ChiaveNonTrovata.
Namespace Core.Localization

    Public Interface IDizionario

        Event ChiaveNonTrovata(chiave As String)

        Function GetTraduzione(chiave As String, culture As String) As String

        Function IsCultureGestita(culture As String) As Boolean

    End Interface

End Namespace
