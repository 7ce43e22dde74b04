Imports System.Xml.Serialization

Namespace Servizi.ComunicazioniElettroniche

    ''' <summary>
    ''' Reader of the FatturaPA 1.2.3 schema, whose types (named as the schema names them) also serve the full
    ''' mapping in ServiziFatturazioneElettronica.LeggiDatiFatturaElettronica. Any document type of 1.2.3 is read.
    ''' </summary>
    Public Class ServiziFatturazioneElettronica1dot2dot3

        Public Const NAMESPACE_FATTURA As String = "http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v1.2"

        Public Shared Function LeggiDatiFatturaElettronicaDaXml(xmlContent As Byte()) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            Return LettoreFatturaPA.LeggiDati(xmlContent, [Enum].GetValues(GetType(TipoDocumentoType)).Cast(Of TipoDocumentoType)())
        End Function

        Public Shared Function GetAllegatiFromXml(file As String) As Dictionary(Of String, Byte())
            Return LettoreFatturaPA.GetAllegati(file)
        End Function

        Public Enum TipoDocumentoType
            TD01
            TD02
            TD03
            TD04
            TD05
            TD06
            TD16
            TD17
            TD18
            TD19
            TD20
            TD21
            TD22
            TD23
            TD24
            TD25
            TD26
            TD27
            TD28
            TD29
        End Enum

        Public Enum NaturaType
            N1
            N2
            <XmlEnum("N2.1")> N21
            <XmlEnum("N2.2")> N22
            N3
            <XmlEnum("N3.1")> N31
            <XmlEnum("N3.2")> N32
            <XmlEnum("N3.3")> N33
            <XmlEnum("N3.4")> N34
            <XmlEnum("N3.5")> N35
            <XmlEnum("N3.6")> N36
            N4
            N5
            N6
            <XmlEnum("N6.1")> N61
            <XmlEnum("N6.2")> N62
            <XmlEnum("N6.3")> N63
            <XmlEnum("N6.4")> N64
            <XmlEnum("N6.5")> N65
            <XmlEnum("N6.6")> N66
            <XmlEnum("N6.7")> N67
            <XmlEnum("N6.8")> N68
            <XmlEnum("N6.9")> N69
            N7
        End Enum

        Public Enum RegimeFiscaleType
            RF01
            RF02
            RF03
            RF04
            RF05
            RF06
            RF07
            RF08
            RF09
            RF10
            RF11
            RF12
            RF13
            RF14
            RF15
            RF16
            RF17
            RF18
            RF19
            RF20
        End Enum

        Public Enum TipoCassaType
            TC01
            TC02
            TC03
            TC04
            TC05
            TC06
            TC07
            TC08
            TC09
            TC10
            TC11
            TC12
            TC13
            TC14
            TC15
            TC16
            TC17
            TC18
            TC19
            TC20
            TC21
            TC22
        End Enum

        Public Enum ModalitaPagamentoType
            MP01
            MP02
            MP03
            MP04
            MP05
            MP06
            MP07
            MP08
            MP09
            MP10
            MP11
            MP12
            MP13
            MP14
            MP15
            MP16
            MP17
            MP18
            MP19
            MP20
            MP21
            MP22
            MP23
        End Enum

        Public Enum EsigibilitaIVAType
            D
            I
            S
        End Enum

        Public Enum RitenutaType
            SI
        End Enum

        Public Enum ItemsChoiceType
            Cognome
            Denominazione
            Nome
        End Enum

        Public Enum ItemsChoiceType1
            Cognome
            Denominazione
            Nome
        End Enum

        <XmlRoot("FatturaElettronica", [Namespace]:=NAMESPACE_FATTURA)>
        Public Class FatturaElettronicaType
            Public Property FatturaElettronicaHeader As FatturaElettronicaHeaderType
            <XmlElement("FatturaElettronicaBody")> Public Property FatturaElettronicaBody As FatturaElettronicaBodyType()
            <XmlAttribute> Public Property versione As String
        End Class

        Public Class FatturaElettronicaHeaderType
            Public Property DatiTrasmissione As DatiTrasmissioneType
            Public Property CedentePrestatore As CedentePrestatoreType
            Public Property RappresentanteFiscale As RappresentanteFiscaleType
            Public Property CessionarioCommittente As CessionarioCommittenteType
        End Class

        Public Class DatiTrasmissioneType
            Public Property FormatoTrasmissione As String
            Public Property CodiceDestinatario As String
            Public Property PECDestinatario As String
        End Class

        Public Class IdFiscaleType
            Public Property IdPaese As String
            Public Property IdCodice As String
        End Class

        Public Class AnagraficaType
            <XmlElement("Cognome", GetType(String)), XmlElement("Denominazione", GetType(String)), XmlElement("Nome", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
            Public Property Items As String()
            <XmlElement("ItemsElementName"), XmlIgnore> Public Property ItemsElementName As ItemsChoiceType()
            Public Property Titolo As String
        End Class

        Public Class DatiAnagraficiType
            Public Property IdFiscaleIVA As IdFiscaleType
            Public Property CodiceFiscale As String
            Public Property Anagrafica As AnagraficaType
            Public Property RegimeFiscale As RegimeFiscaleType
        End Class

        Public Class IndirizzoType
            Public Property Indirizzo As String
            Public Property NumeroCivico As String
            Public Property CAP As String
            Public Property Comune As String
            Public Property Provincia As String
            Public Property Nazione As String
        End Class

        Public Class ContattiType
            Public Property Telefono As String
            Public Property Fax As String
            Public Property Email As String
        End Class

        Public Class CedentePrestatoreType
            Public Property DatiAnagrafici As DatiAnagraficiType
            Public Property Sede As IndirizzoType
            Public Property StabileOrganizzazione As IndirizzoType
            Public Property Contatti As ContattiType
        End Class

        Public Class RappresentanteFiscaleType
            Public Property DatiAnagrafici As DatiAnagraficiType
        End Class

        Public Class RappresentanteFiscaleCessionarioType
            Public Property IdFiscaleIVA As IdFiscaleType
            <XmlElement("Cognome", GetType(String)), XmlElement("Denominazione", GetType(String)), XmlElement("Nome", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
            Public Property Items As String()
            <XmlElement("ItemsElementName"), XmlIgnore> Public Property ItemsElementName As ItemsChoiceType1()
        End Class

        Public Class CessionarioCommittenteType
            Public Property DatiAnagrafici As DatiAnagraficiType
            Public Property Sede As IndirizzoType
            Public Property StabileOrganizzazione As IndirizzoType
            Public Property RappresentanteFiscale As RappresentanteFiscaleCessionarioType
        End Class

        Public Class FatturaElettronicaBodyType
            Public Property DatiGenerali As DatiGeneraliType
            Public Property DatiBeniServizi As DatiBeniServiziType
            <XmlElement("DatiPagamento")> Public Property DatiPagamento As DatiPagamentoType()
            <XmlElement("Allegati")> Public Property Allegati As AllegatiType()
        End Class

        Public Class DatiGeneraliType
            Public Property DatiGeneraliDocumento As DatiGeneraliDocumentoType
            <XmlElement("DatiOrdineAcquisto")> Public Property DatiOrdineAcquisto As DatiDocumentiCorrelatiType()
            <XmlElement("DatiDDT")> Public Property DatiDDT As DatiDDTType()
        End Class

        Public Class DatiGeneraliDocumentoType
            Public Property TipoDocumento As TipoDocumentoType
            Public Property Divisa As String
            <XmlElement(DataType:="date")> Public Property Data As Date
            Public Property Numero As String
            <XmlElement("DatiRitenuta")> Public Property DatiRitenuta As DatiRitenutaType()
            Public Property DatiBollo As DatiBolloType
            <XmlElement("DatiCassaPrevidenziale")> Public Property DatiCassaPrevidenziale As DatiCassaPrevidenzialeType()
            Public Property ImportoTotaleDocumento As Decimal
            <XmlIgnore> Public Property ImportoTotaleDocumentoSpecified As Boolean
            <XmlElement("Causale")> Public Property Causale As String()
        End Class

        Public Class DatiRitenutaType
            Public Property TipoRitenuta As String
            Public Property ImportoRitenuta As Decimal
            Public Property AliquotaRitenuta As Decimal
            Public Property CausalePagamento As String
        End Class

        Public Class DatiBolloType
            Public Property BolloVirtuale As String
            Public Property ImportoBollo As Decimal
            <XmlIgnore> Public Property ImportoBolloSpecified As Boolean
        End Class

        Public Class DatiCassaPrevidenzialeType
            Public Property TipoCassa As TipoCassaType
            Public Property AlCassa As Decimal
            Public Property ImportoContributoCassa As Decimal
            Public Property AliquotaIVA As Decimal
            Public Property Ritenuta As RitenutaType
            <XmlIgnore> Public Property RitenutaSpecified As Boolean
            Public Property Natura As NaturaType
            <XmlIgnore> Public Property NaturaSpecified As Boolean
        End Class

        Public Class DatiDocumentiCorrelatiType
            <XmlElement("RiferimentoNumeroLinea")> Public Property RiferimentoNumeroLinea As String()
            Public Property IdDocumento As String
            <XmlElement(DataType:="date")> Public Property Data As Date
            <XmlIgnore> Public Property DataSpecified As Boolean
            Public Property NumItem As String
        End Class

        Public Class DatiDDTType
            Public Property NumeroDDT As String
            <XmlElement(DataType:="date")> Public Property DataDDT As Date
            <XmlElement("RiferimentoNumeroLinea")> Public Property RiferimentoNumeroLinea As String()
        End Class

        Public Class DatiBeniServiziType
            <XmlElement("DettaglioLinee")> Public Property DettaglioLinee As DettaglioLineeType()
            <XmlElement("DatiRiepilogo")> Public Property DatiRiepilogo As DatiRiepilogoType()
        End Class

        Public Class CodiceArticoloType
            Public Property CodiceTipo As String
            Public Property CodiceValore As String
        End Class

        Public Class ScontoMaggiorazioneType
            Public Property Tipo As String
            Public Property Percentuale As Decimal
            <XmlIgnore> Public Property PercentualeSpecified As Boolean
            Public Property Importo As Decimal
            <XmlIgnore> Public Property ImportoSpecified As Boolean
        End Class

        Public Class AltriDatiGestionaliType
            Public Property TipoDato As String
            Public Property RiferimentoTesto As String
        End Class

        Public Class DettaglioLineeType
            Public Property NumeroLinea As String
            <XmlElement("CodiceArticolo")> Public Property CodiceArticolo As CodiceArticoloType()
            Public Property Descrizione As String
            Public Property Quantita As Decimal
            <XmlIgnore> Public Property QuantitaSpecified As Boolean
            Public Property UnitaMisura As String
            <XmlElement(DataType:="date")> Public Property DataInizioPeriodo As Date
            <XmlIgnore> Public Property DataInizioPeriodoSpecified As Boolean
            <XmlElement(DataType:="date")> Public Property DataFinePeriodo As Date
            <XmlIgnore> Public Property DataFinePeriodoSpecified As Boolean
            Public Property PrezzoUnitario As Decimal
            <XmlElement("ScontoMaggiorazione")> Public Property ScontoMaggiorazione As ScontoMaggiorazioneType()
            Public Property PrezzoTotale As Decimal
            Public Property AliquotaIVA As Decimal
            Public Property Ritenuta As RitenutaType
            <XmlIgnore> Public Property RitenutaSpecified As Boolean
            Public Property Natura As NaturaType
            <XmlIgnore> Public Property NaturaSpecified As Boolean
            <XmlElement("AltriDatiGestionali")> Public Property AltriDatiGestionali As AltriDatiGestionaliType()
        End Class

        Public Class DatiRiepilogoType
            Public Property AliquotaIVA As Decimal
            Public Property Natura As NaturaType
            <XmlIgnore> Public Property NaturaSpecified As Boolean
            Public Property ImponibileImporto As Decimal
            Public Property Imposta As Decimal
            Public Property EsigibilitaIVA As EsigibilitaIVAType
            <XmlIgnore> Public Property EsigibilitaIVASpecified As Boolean
            Public Property RiferimentoNormativo As String
        End Class

        Public Class DatiPagamentoType
            Public Property CondizioniPagamento As String
            <XmlElement("DettaglioPagamento")> Public Property DettaglioPagamento As DettaglioPagamentoType()
        End Class

        Public Class DettaglioPagamentoType
            Public Property ModalitaPagamento As ModalitaPagamentoType
            <XmlElement(DataType:="date")> Public Property DataScadenzaPagamento As Date
            <XmlIgnore> Public Property DataScadenzaPagamentoSpecified As Boolean
            Public Property ImportoPagamento As Decimal
            Public Property IstitutoFinanziario As String
            Public Property IBAN As String
            Public Property ABI As String
            Public Property CAB As String
            Public Property BIC As String
        End Class

        Public Class AllegatiType
            Public Property NomeAttachment As String
            Public Property FormatoAttachment As String
            <XmlElement(DataType:="base64Binary")> Public Property Attachment As Byte()
        End Class

    End Class

End Namespace
