Namespace Core
''' <summary>
''' Both type parameters are constrained to Structure, so Tipo and Oggetto are value types and are
''' never Nothing. An enum fits TTipoTransazione. Stato defaults to NonProcessata and Errore to an
''' empty string. ValoriChiave stays Nothing until set.
''' </summary>
Public MustInherit Class TransazioneBase(Of TTipoOggetto As Structure, TTipoTransazione As Structure)

    ''' <summary>
    ''' Identificativo unico della transazione.
    ''' </summary>
    ''' <returns></returns>
    Property ID As String

    ''' <summary>
    ''' Tipo di transazione eseguita.
    ''' </summary>
    ''' <returns></returns>
    Property Tipo As TTipoTransazione

    ''' <summary>
    ''' Elenco dei valori delle chiavi per l'entità associata alla transazione. L'elenco può essere lungo uno (nel caso in cui la chiave sia semplice) oppure più di uno (nel caso in cui la chiave sia composita). 
    ''' </summary>
    ''' <returns></returns>
    Property ValoriChiave As IList(Of String)

    ''' <summary>
    ''' Stato della transazione.
    ''' </summary>
    ''' <returns></returns>
    Property Stato As EnumStatoTransazione = EnumStatoTransazione.NonProcessata

    ''' <summary>
    ''' Data e ora in cui è stata processata la transazione.
    ''' </summary>
    ''' <returns></returns>
    Property DataOraProcesso As DateTime

    ''' <summary>
    ''' Eventuale errore rilevato durante il processo della transazione.
    ''' </summary>
    ''' <returns></returns>
    Property Errore As String = ""

    ''' <summary>
    ''' Oggetto incapsulato dalla transazione.
    ''' </summary>
    ''' <returns></returns>
    Property Oggetto As TTipoOggetto

End Class
End Namespace
