''' <summary>
''' Holds the options for a provisional ledger run: whether to analyse partners and accounts, a
''' partner code range, group filters, an account list, three date filters each with an on/off flag
''' and a nullable range, and opening-balance settings. Each flag is stored apart from its bounds,
''' so a flag can be true while its bounds are Nothing.
''' </summary>
Public Class FiltriOpzioniMastriniProvvisori

#Region "Public Property"

    Public Property AnalizzaBP As Boolean
    Public Property AnalizzaConti As Boolean


    Public Property DaCodiceBP As String = ""
    Public Property ACodiceBP As String = ""
    ''' <summary>
    ''' Nothing means no group was chosen.
    ''' </summary>
    Public Property GruppoClienti As Integer?
    Public Property GruppoFornitori As Integer?


    Public Property Conti As IList(Of String) = New List(Of String)

    Public Property FiltroDataRegistrazione As Boolean
    Public Property DataRegistrazioneDa As DateTime?
    Public Property DataRegistrazioneA As DateTime?

    Public Property FiltroDataScadenza As Boolean
    Public Property DataScadenzaDa As DateTime?
    Public Property DataScadenzaA As DateTime?

    Public Property FiltroDataDocumento As Boolean
    Public Property DataDocumentoDa As DateTime?
    Public Property DataDocumentoA As DateTime?

    Public Property MostraSaldoDiApertura As Boolean
    ''' <summary>
    ''' None is also the enum's zero value.
    ''' </summary>
    Public Property TipoCalcoloSaldoApertura As EnTipoCalcoloSaldoApertura = EnTipoCalcoloSaldoApertura.None
#End Region

#Region "Enumeratori"

    ''' <summary>
    ''' SaldiContabiliBP shares the value of InizioAttivita, and both aliases share InizioEsercizio,
    ''' so the stored value alone can't say which name was picked.
    ''' </summary>
    Public Enum EnTipoCalcoloSaldoApertura
        None
        InizioAttivita
        InizioEsercizio

        ' The partner's accounting balance counts every posting before the start date, as InizioAttivita.
        SaldiContabiliBP = InizioAttivita
        AllInizioEsercizio = InizioEsercizio
        ProgressivoAdInizioEsercizio = InizioEsercizio
    End Enum
#End Region

End Class
