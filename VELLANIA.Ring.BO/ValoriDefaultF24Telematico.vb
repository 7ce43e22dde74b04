''' <summary>
''' Holds the default values used to fill an F24 telematic payment: header SIA codes, taxpayer
''' identifiers, tax domicile, the paying bank account with its signatory and payment holder, and
''' the data for the payment receipt and its print recipient. Each of the three enums keeps 0 for
''' "not set" and adds alias names for its values, some carrying the code the F24 file gets.
''' ValoriDefaultF24TelematicoSconosciuto supplies one shared instance whose properties start at
''' these defaults.
''' </summary>
Public Class ValoriDefaultF24Telematico

    ''' <summary>
    ''' The signatory of the payment. 0 means none given, and Nessuno and NonSpecificato are aliases
    ''' of it.
    ''' </summary>
    Public Enum EnFirmatario
        None = 0
        AltriCasi = 1
        Erede_Genitore_Tutore_CuratoreDelContribuente = 2

        ' Contribuente_AC and Gestore_DC name the F24 codes: altri casi, erede ... del contribuente.
        Nessuno = None
        NonSpecificato = None
        Contribuente_AC = AltriCasi
        EredeGenitoreTutoreCuratore = Erede_Genitore_Tutore_CuratoreDelContribuente
        Gestore_DC = Erede_Genitore_Tutore_CuratoreDelContribuente
    End Enum

    ''' <summary>
    ''' Who holds the payment: the taxpayer or the sending company. Nessuno and NonSpecificato are
    ''' aliases of 0.
    ''' </summary>
    Public Enum EnTitolarePagamento
        None = 0
        Contribuente = 1
        Mittente = 2

        ' The suffix is the code the F24 file gets: 0 the taxpayer, 1 the sender.
        Nessuno = None
        NonSpecificato = None
        Contribuente_0 = Contribuente
        AziendaMittente = Mittente
        Contribuente_1 = Mittente
    End Enum

    ''' <summary>
    ''' Who receives the printed payment receipt: the holder of the debited account, or the
    ''' recipient given in record 50_03.
    ''' </summary>
    Public Enum EnDestinatarioStampa
        None = 0
        TitolareContoCorrenteDiAddebito = 1
        IndicatoAlRecord_50_03 = 2

        ' The suffix is the F24 code: 0 the account holder, 1 the recipient given in record 50_03.
        Nessuno = None
        NonSpecificato = None
        TitolareContoAddebito = TitolareContoCorrenteDiAddebito
        Contribuente_0 = TitolareContoCorrenteDiAddebito
        IndicatoSeguito = IndicatoAlRecord_50_03
        Proponente_1 = IndicatoAlRecord_50_03
    End Enum

    Public Property Progressivo As Integer
    Public Property Intestazione_CodiceSiaMittente As String = ""
    Public Property Intestazione_CodiceSiaVeicolatore As String = ""
    Public Property Contribuente_SecondoCodiceFiscale As String = ""
    Public Property Contribuente_CodiceIdentificativo As String = ""
    Public Property Contribuente_PeriodoImpostaAnnoSolare As Boolean
    Public Property DomicilioFiscale_Comune As String = ""
    Public Property DomicilioFiscale_Provincia As String = ""
    Public Property DomicilioFiscale_Indirizzo As String = ""
    ''' <summary>
    ''' An integer bank account id, 0 until it is set.
    ''' </summary>
    Public Property Pagamento_IdContoBancaInternaPassiva As Integer
    ''' <summary>
    ''' These enum properties have no initializer, so they start at None (0).
    ''' </summary>
    Public Property Pagamento_Firmatario As EnFirmatario
    Public Property Pagamento_TitolarePagamento As EnTitolarePagamento
    Public Property Pagamento_CodiceFiscaleTitolare As String = ""
    Public Property AttestazionePagamento_CodiceFiscaleMittente As String = ""
    Public Property AttestazionePagamento_AbiMittente As String = ""
    Public Property AttestazionePagamento_CabMittente As String = ""
    Public Property AttestazionePagamento_DestinatarioStampa_Destinatario As EnDestinatarioStampa
    Public Property AttestazionePagamento_DestinatarioStampa_Denominazione As String = ""
    Public Property AttestazionePagamento_DestinatarioStampa_CAP As String = ""
    Public Property AttestazionePagamento_DestinatarioStampa_Comune As String = ""
    Public Property AttestazionePagamento_DestinatarioStampa_Provincia As String = ""
    Public Property AttestazionePagamento_DestinatarioStampa_Indirizzo As String = ""

End Class

Public Class ValoriDefaultF24TelematicoSconosciuto
    Inherits ValoriDefaultF24Telematico

    ''' <summary>
    ''' Starts as Nothing and is filled on the first GetInstance call.
    ''' </summary>
    Private Shared _Istanza As ValoriDefaultF24TelematicoSconosciuto = Nothing

    ''' <summary>
    ''' Being Protected, this stops code outside the class hierarchy from making further instances,
    ''' so they obtain it through GetInstance.
    ''' </summary>
    Protected Sub New()
    End Sub

    Public Shared Function GetInstance() As ValoriDefaultF24TelematicoSconosciuto
        ' Later calls return the same object, so a change to any of its properties is seen by
        ' every caller that uses it.
        If _Istanza Is Nothing Then _Istanza = New ValoriDefaultF24TelematicoSconosciuto()
        Return _Istanza
    End Function
End Class
