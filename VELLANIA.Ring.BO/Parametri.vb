''' <summary>
''' Collects the program's configuration in one object, with one nested class per functional area,
''' such as archiving, mail, document checks, VAT settlement, payments and scanning. Each area is
''' reached through a property of the outer class whose backing field is created together with the
''' instance. A newly built Parametri therefore already holds every area with its defaults, and
''' callers fill it by setting the inner properties. Only Plafond and AlertPlafond also have
''' setters, so only those two areas can be swapped for another object. Strings start as empty text
''' rather than Nothing, and other fields keep the language defaults unless an initializer says
''' otherwise.
''' </summary>
Public Class Parametri

    ''' <summary>
    ''' The getter returns this same instance on every call, so values set through Archiviazione
    ''' stay on this Parametri object. The other read-only areas below work the same way.
    ''' </summary>
    Private _Archiviazione As New ParametriArchiviazione
    Public ReadOnly Property Archiviazione As ParametriArchiviazione
        Get
            Return _Archiviazione
        End Get
    End Property
    Public Class ParametriArchiviazione
        Public Property CartellaArchiviazioneDocumenti As String = ""
        Public Property CodiceAttributoDefault As String = ""
        Public Property AbilitaRichiestaArchiviazioneDopoAggiunta As Boolean
    End Class

    Private _InvioRiepilogoFatturato As New ParametriInvioRiepilogoFatturato
    Public ReadOnly Property InvioRiepilogoFatturato As ParametriInvioRiepilogoFatturato
        Get
            Return _InvioRiepilogoFatturato
        End Get
    End Property
    Public Class ParametriInvioRiepilogoFatturato
        Public Property OggettoMail As String = ""
        Public Property CorpoMail As String = ""
        Public Property Ccn As String = ""

        ''' <summary>
        ''' Defaults to -1 rather than the Integer default of 0, so an activity type that was never
        ''' set can be told apart from a real value of 0.
        ''' </summary>
        Public Property TipoAttivita As Integer = -1
        Public Property CodiceAttributo As String = ""
    End Class

    Private _ServerSmtp As New ParametriServerSmtp
    Public ReadOnly Property ServerSmtp As ParametriServerSmtp
        Get
            Return _ServerSmtp
        End Get
    End Property
    Public Class ParametriServerSmtp
        Public Property Server As String = ""
        Public Property Utente As String = ""
        Public Property Password As String = ""
        ''' <summary>
        ''' Has no initializer, so the port reads 0 until it is set.
        ''' </summary>
        Public Property Porta As Integer
    End Class

    Private _Controlli As New ParametriControlli
    Public ReadOnly Property Controlli As ParametriControlli
        Get
            Return _Controlli
        End Get
    End Property
    Public Class ParametriControlli

        Public Property BloccaPrimaNotaPerGruppoSerie As Boolean
        Public Property GruppoSeriePrimaNota As Short

        Public Property BloccaFattAcqDataPrecedente As Boolean
        Public Property BloccaFattAcqNumAtCard As Boolean

        ''' <summary>
        ''' Each date range pairs an enabling flag with two nullable bounds. A bound left as Nothing
        ''' has no value even when the flag is True, and reading Value on it throws, so check
        ''' HasValue first.
        ''' </summary>
        Public Property AbilitaRangeDateDocAcq As Boolean
        Public Property DataAcqInizio As DateTime?
        Public Property DataAcqFine As DateTime?

        Public Property AbilitaRangeDateDocVen As Boolean
        Public Property DataVenInizio As DateTime?
        Public Property DataVenFine As DateTime?

        Public Property LimiteFuturoGG As Integer
        Public Property BloccaFattureCheSuperanoPlafondDichiarazioneIntento As Boolean

    End Class

    Private _AutorizzazioniBp As New ParametriAutorizzazioniBp
    Public ReadOnly Property AutorizzazioniBp As ParametriAutorizzazioniBp
        Get
            Return _AutorizzazioniBp
        End Get
    End Property
    Public Class ParametriAutorizzazioniBp
        Public Property Abilitate As Boolean
    End Class

    Private _OneriBancari As New ParametriOneriBancari
    Public ReadOnly Property OneriBancari As ParametriOneriBancari
        Get
            Return _OneriBancari
        End Get
    End Property
    Public Class ParametriOneriBancari
        Public Property AbilitaPerPagamentiEntrata As Boolean
        Public Property AbilitaPerPagamentiUscita As Boolean
        Public Property CausalePrimaNota As String = ""
    End Class

    Private _ConnessioneDb As New ParametriConnessioneDb
    Public ReadOnly Property ConnessioneDb As ParametriConnessioneDb
        Get
            Return _ConnessioneDb
        End Get
    End Property
    Public Class ParametriConnessioneDb

        ''' <summary>
        ''' CredenzialiOStringaConnessioneImpostati does not read IntegratedSecurity, so setting
        ''' only this flag leaves that property False.
        ''' </summary>
        Public Property IntegratedSecurity As Boolean
        Public Property Utente As String = ""
        Public Property Password As String = ""
        Public Property StringaConnessione As String = ""

        ''' <summary>
        ''' Returns True as soon as Utente, Password or StringaConnessione, checked in that order,
        ''' holds a non-blank character. Nothing, empty text and spaces all count as unset. Example:
        ''' Utente "   ", Password "" and a non-empty StringaConnessione give False, then False,
        ''' then True. If all three are blank, the result is False.
        ''' </summary>
        Public ReadOnly Property CredenzialiOStringaConnessioneImpostati As Boolean
            Get
                If Not String.IsNullOrWhiteSpace(Utente) Then Return True
                If Not String.IsNullOrWhiteSpace(Password) Then Return True
                If Not String.IsNullOrWhiteSpace(StringaConnessione) Then Return True
                Return False
            End Get
        End Property

    End Class

    Private _StampeFiscali As New ParametriStampeFiscali
    Public ReadOnly Property StampeFiscali As ParametriStampeFiscali
        Get
            Return _StampeFiscali
        End Get
    End Property
    Public Class ParametriStampeFiscali
        Public Property PeriodoInizio As String = ""
        Public Property AnnoInizio As Integer
        ''' <summary>
        ''' Defaults to True, unlike the Boolean fields that have no initializer.
        ''' </summary>
        Public Property AnteprimaDiStampaInPDF As Boolean = True
    End Class

    Private _RegistriIVA As New ParametriRegistriIVA
    Public ReadOnly Property RegistriIVA As ParametriRegistriIVA
        Get
            Return _RegistriIVA
        End Get
    End Property
    Public Class ParametriRegistriIVA

        Public Property Report As String = ""

    End Class

    Private _LiquidazioneIVA As New ParametriLiquidazioneIVA
    Public ReadOnly Property LiquidazioneIVA As ParametriLiquidazioneIVA
        Get
            Return _LiquidazioneIVA
        End Get
    End Property
    Public Class ParametriLiquidazioneIVA
        ''' <summary>
        ''' The first three members take the implicit values 0, 1 and 2. Each later member is
        ''' assigned from one of them and is an alias with the same value: SceltaUtente, Utente and
        ''' DataUltimaRegistrazione are 0; DataRegistrazione, Registrazione and
        ''' DataPrimaRegistrazione are 1; and the DataAllocazioneIVA group is 2.
        ''' </summary>
        Public Enum EnumTipoData
            SceltaUtente
            DataRegistrazione
            DataAllocazioneIVA

            ' Stored as "U" (the user chooses), "P" (posting date) and "V" (VAT allocation date).
            Utente = SceltaUtente
            ''' <summary>
            ''' Because aliases share a value, comparisons and Select Case cannot tell them apart,
            ''' and turning a value back into text may give any name bound to it.
            ''' </summary>
            DataUltimaRegistrazione = SceltaUtente
            Registrazione = DataRegistrazione
            DataPrimaRegistrazione = DataRegistrazione
            AllocazioneIVA = DataAllocazioneIVA
            DataValuta = DataAllocazioneIVA
        End Enum

        Public Property Modalita As EnumModalitaIVA = EnumModalitaIVA.None

        Public Property PercentualeInteressiTrimestrale As Decimal
        Public Property CreditoAnnoPrecedente As Decimal
        Public Property UltimaPaginaPrecedente As Integer
        Public Property StampaSoloCodiciIvaAttivi As Boolean
        Public Property StampaSoloCodiciIvaConRegistrazioni As Boolean
        Public Property SoloSerieDefiniteNeiRegistriIva As Boolean
        Public Property SuddividiRiepilogoPerRegistro As Boolean
        ''' <summary>
        ''' SceltaUtente is 0, which is also the enum's default value, so a TipoData that was never
        ''' assigned still reads as the user's choice.
        ''' </summary>
        Public Property TipoData As EnumTipoData = EnumTipoData.SceltaUtente

        Public Property CodiceContoSaldoPrimaNotaGirocontoIVA As String = ""
        Public Property SuddividiContoSaldoPrimaNotaGirocontoIVA As Boolean

    End Class

    Private _Plafond As New ParametriPlafond
    ''' <summary>
    ''' Unlike most areas, this property can be assigned, which replaces the held object. Nothing is
    ''' not rejected, so after assigning it the getter returns Nothing.
    ''' </summary>
    Public Property Plafond As ParametriPlafond
        Get
            Return _Plafond
        End Get
        Set(value As ParametriPlafond)
            _Plafond = value
        End Set
    End Property
    Public Class ParametriPlafond
        Public Property PlafondIniziale As Decimal
    End Class

    Private _AlertPlafond As New ParametriAlertPlafond
    ''' <summary>
    ''' Can be replaced in the same way as Plafond. DataInizio and DataFine stay Nothing until set,
    ''' and PercentualeSoglia starts at 0.
    ''' </summary>
    Public Property AlertPlafond As ParametriAlertPlafond
        Get
            Return _AlertPlafond
        End Get
        Set(value As ParametriAlertPlafond)
            _AlertPlafond = value
        End Set
    End Property
    Public Class ParametriAlertPlafond
        Public Property DataInizio As DateTime?
        Public Property DataFine As DateTime?
        Public Property PercentualeSoglia As Integer
        Public Property ImportoOrdiniFornitoreAperti As Decimal
    End Class

    Private _Servizi As New ParametriServizi
    Public ReadOnly Property Servizi As ParametriServizi
        Get
            Return _Servizi
        End Get
    End Property
    Public Class ParametriServizi
        Public Property LeggiBloccoPagamentoDaBpInFattureAcquisto As Boolean
        Public Property CreaPrimaNotaCompensazioneContiAcquisti As Boolean
        ''' <summary>
        ''' Both series numbers start at 0, whether or not CreaPrimaNotaCompensazioneContiAcquisti
        ''' is enabled.
        ''' </summary>
        Public Property PrimaNotaCompensazioneContiAcquistiSeriePeriodoPrecedente As Integer
        Public Property PrimaNotaCompensazioneContiAcquistiSeriePeriodoCorrente As Integer
    End Class

    Private _GiornaleBollato As New ParametriGiornaleBollato
    Public ReadOnly Property GiornaleBollato As ParametriGiornaleBollato
        Get
            Return _GiornaleBollato
        End Get
    End Property
    Public Class ParametriGiornaleBollato
        Public Property StampaNumeroTransazione As Boolean = True
        Public Property PercorsoCompletoFileReport As String = ""
    End Class

    Private _RateiRisconti As New ParametriRateiRisconti
    Public ReadOnly Property RateiRisconti As ParametriRateiRisconti
        Get
            Return _RateiRisconti
        End Get
    End Property
    Public Class ParametriRateiRisconti
        Public Property CreaRegistrazioniDistinteAttiviPassivi As Boolean
        Public Property NumeroMassimoLineePrimaNota As Integer
        ''' <summary>
        ''' The default value is a template of bracketed tokens joined by literal text. This class
        ''' stores it as a plain string and replaces none of the tokens.
        ''' </summary>
        Public Property PatternDicituraOsservazioni As String = "[RateoRisconto] [TipoDoc] [NumDoc] del [DataDoc]"
        Public Property ConsentiPeriodoCompetenzaSenzaFlagRateo As Boolean
        Public Property BloccaCreazioneDocSenzaInfo As Boolean
        ''' <summary>
        ''' Defaults to True, like StampaNumeroTransazione and AnteprimaDiStampaInPDF. The other
        ''' flags in this class start False.
        ''' </summary>
        Public Property ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto As Boolean = True
    End Class

    Private _PagamentiMassiviUscita As New ParametriPagamentiMassiviUscita
    Public ReadOnly Property PagamentiMassiviUscita As ParametriPagamentiMassiviUscita
        Get
            Return _PagamentiMassiviUscita
        End Get
    End Property
    Public Class ParametriPagamentiMassiviUscita

        ''' <summary>
        ''' As in EnumTipoData, the later members are aliases: Nessuno, NoRaggruppamento and
        ''' BPeDivisaeDoc are 0; Documento, RaggruppamentoSoloPerData and BPeDivisa are 1; and
        ''' Fornitore, RaggruppamentoFullDD and UnicoBPeDivisa are 2. For example, assigning
        ''' BPeDivisa and reading the property back compares equal to Documento.
        ''' </summary>
        Public Enum EnRaggruppamentoFileSEPA
            Nessuno
            Documento
            Fornitore

            ' Stored as "N", "D" and "F": one payment per instalment, per document, per supplier and currency.
            NoRaggruppamento = Nessuno
            BPeDivisaeDoc = Nessuno
            RaggruppamentoSoloPerData = Documento
            BPeDivisa = Documento
            RaggruppamentoFullDD = Fornitore
            UnicoBPeDivisa = Fornitore
        End Enum

        ''' <summary>
        ''' The outgoing and incoming payment areas each keep their own copy of this flag, so
        ''' setting one does not change the other.
        ''' </summary>
        Public Property CreaUnPagamentoPerOgniRata As Boolean

        ''' <summary>
        ''' Nessuno is 0, the same as the enum's default value.
        ''' </summary>
        Public Property RaggruppamentoFileSEPA As EnRaggruppamentoFileSEPA = EnRaggruppamentoFileSEPA.Nessuno

    End Class

    Private _PagamentiMassiviEntrata As New ParametriPagamentiMassiviEntrata
    Public ReadOnly Property PagamentiMassiviEntrata As ParametriPagamentiMassiviEntrata
        Get
            Return _PagamentiMassiviEntrata
        End Get
    End Property
    Public Class ParametriPagamentiMassiviEntrata
        Public Property CreaUnPagamentoPerOgniRata As Boolean
    End Class

    Private _MastriniContabili As New ParametriMastriniContabili
    Public ReadOnly Property MastriniContabili As ParametriMastriniContabili
        Get
            Return _MastriniContabili
        End Get
    End Property
    Public Class ParametriMastriniContabili
        Public Property PercorsoCompletoFileReport As String = ""
    End Class

    Private _ServiceLayer As New ParametriServiceLayer
    ''' <summary>
    ''' Where the ERP's Service Layer answers; the group VAT settlement reads the subsidiaries' data
    ''' through it.
    ''' </summary>
    Public ReadOnly Property ServiceLayer As ParametriServiceLayer
        Get
            Return _ServiceLayer
        End Get
    End Property
    Public Class ParametriServiceLayer
        ''' <summary>
        ''' Stored as given; this class neither checks nor normalises the address.
        ''' </summary>
        Public Property BaseUrl As String = ""
        Public Property IgnoraValidazioneCertificatoSSL As Boolean
    End Class

    Private _Scansione As New ParametriScansione
    Public ReadOnly Property Scansione As ParametriScansione
        Get
            Return _Scansione
        End Get
    End Property
    Public Class ParametriScansione
        Public Property CaricatoreAutomaticoFogli As Boolean
        ''' <summary>
        ''' Both resolutions are Decimal and read 0 until set.
        ''' </summary>
        Public Property RisoluzioneX As Decimal
        Public Property RisoluzioneY As Decimal
        ''' <summary>
        ''' 0 black and white, 1 greyscale, 2 colour.
        ''' </summary>
        Public Property TipoDocumento As Integer
        Public Property VisualizzaInterfaccia As Boolean
    End Class

End Class
