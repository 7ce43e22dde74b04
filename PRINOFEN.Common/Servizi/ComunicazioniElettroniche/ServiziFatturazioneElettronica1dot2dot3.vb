Imports System.Xml.Serialization

Namespace Servizi.ComunicazioniElettroniche

    ''' <summary>
    ''' Reader of the FatturaPA 1.2.3 schema, whose types (named as the schema names them) also serve the full
    ''' mapping in ServiziFatturazioneElettronica.LeggiDatiFatturaElettronica. Any document type of 1.2.3 is read.
    ''' </summary>
    Public Class ServiziFatturazioneElettronica1dot2dot3

        ''' <summary>
        ''' The root element must carry this namespace, but every child element below is declared
        ''' Unqualified, so children are matched only when written without a namespace; putting a
        ''' prefix on them makes the serializer skip them as unknown elements.
        ''' </summary>
        Public Const NAMESPACE_FATTURA As String = "http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v1.2"

        ''' <summary>
        ''' Passes every member of TipoDocumentoType, taken by reflection, as the second argument to
        ''' LettoreFatturaPA.LeggiDati together with the raw bytes, so this entry point tracks the
        ''' enum automatically: adding or removing a member changes the accepted set without
        ''' touching this call.
        ''' </summary>
        Public Shared Function LeggiDatiFatturaElettronicaDaXml(xmlContent As Byte()) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            Return LettoreFatturaPA.LeggiDati(xmlContent, [Enum].GetValues(GetType(TipoDocumentoType)).Cast(Of TipoDocumentoType)())
        End Function

        ''' <summary>
        ''' Thin pass-through to LettoreFatturaPA.GetAllegati; the dictionary's shape and the
        ''' meaning of the string argument are decided there, not here.
        ''' </summary>
        Public Shared Function GetAllegatiFromXml(file As String) As Dictionary(Of String, Byte())
            Return LettoreFatturaPA.GetAllegati(file)
        End Function

        ''' <summary>
        ''' Member names double as the literal XML text, so a TipoDocumento value must match a name
        ''' exactly; text outside this list makes XmlSerializer throw while reading instead of
        ''' yielding a value. The underlying numbers are implicit in declaration order, with TD01 as
        ''' 0, so reordering members renumbers them.
        ''' </summary>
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

        ''' <summary>
        ''' Dotted codes cannot be VB identifiers, so XmlEnum binds each dotted text to a dot-free
        ''' member: the element text N2.1 reads as N21 and N6.9 as N69. Dropping an XmlEnum makes
        ''' the serializer expect the bare name, for example N21, and reject the real dotted code.
        ''' </summary>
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

        ''' <summary>
        ''' RegimeFiscale has no matching Specified flag in DatiAnagraficiType, so a document that
        ''' omits the element still yields RF01, the enum's zero value, which cannot be told apart
        ''' from a real RF01.
        ''' </summary>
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

        ''' <summary>
        ''' Read from TipoCassa in DatiCassaPrevidenzialeType, which has no Specified flag; a
        ''' missing element therefore surfaces as TC01, the zero value.
        ''' </summary>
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

        ''' <summary>
        ''' Used by DettaglioPagamentoType.ModalitaPagamento, which has no Specified flag, so an
        ''' absent element reads as MP01; text must match a member name exactly or deserialization
        ''' fails.
        ''' </summary>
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

        ''' <summary>
        ''' Paired with EsigibilitaIVASpecified in DatiRiepilogoType; when that flag is False the
        ''' property holds D only because D is the zero value, not because the document says so.
        ''' </summary>
        Public Enum EsigibilitaIVAType
            D
            I
            S
        End Enum

        ''' <summary>
        ''' The single member means any text other than SI fails to deserialize; absence is
        ''' signalled only by the RitenutaSpecified flags of the types that use it.
        ''' </summary>
        Public Enum RitenutaType
            SI
        End Enum

        ''' <summary>
        ''' Choice identifier for AnagraficaType.Items; XmlChoiceIdentifier requires these member
        ''' names to equal the element names Cognome, Denominazione and Nome, so renaming a member
        ''' breaks the mapping.
        ''' </summary>
        Public Enum ItemsChoiceType
            Cognome
            Denominazione
            Nome
        End Enum

        ''' <summary>
        ''' Same members as ItemsChoiceType but kept as a separate enum for
        ''' RappresentanteFiscaleCessionarioType, so each choice property has its own identifier
        ''' type; both must stay in step with the element names.
        ''' </summary>
        Public Enum ItemsChoiceType1
            Cognome
            Denominazione
            Nome
        End Enum

        ''' <summary>
        ''' Entry type for XmlSerializer: deserializing a document whose root is FatturaElettronica
        ''' in NAMESPACE_FATTURA produces one of these, with the header and body graph hanging from
        ''' it.
        ''' </summary>
        <XmlRoot("FatturaElettronica", [Namespace]:=NAMESPACE_FATTURA)>
        Public Class FatturaElettronicaType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property FatturaElettronicaHeader As FatturaElettronicaHeaderType
            ''' <summary>
            ''' XmlElement on an array flattens it, so each FatturaElettronicaBody sibling under the
            ''' root becomes one entry with no wrapper element; a batch file with several bodies
            ''' yields several entries in document order.
            ''' </summary>
            <XmlElement("FatturaElettronicaBody", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property FatturaElettronicaBody As FatturaElettronicaBodyType()
            ''' <summary>
            ''' Kept as free text; the serializer does not check the version value against the
            ''' schema version this class models.
            ''' </summary>
            <XmlAttribute> Public Property versione As String
        End Class

        Public Class FatturaElettronicaHeaderType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiTrasmissione As DatiTrasmissioneType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CedentePrestatore As CedentePrestatoreType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property RappresentanteFiscale As RappresentanteFiscaleType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CessionarioCommittente As CessionarioCommittenteType
        End Class

        ''' <summary>
        ''' Only three transmission fields are mapped; any other child of DatiTrasmissione is
        ''' ignored on read by XmlSerializer's default handling of unknown elements rather than
        ''' causing an error.
        ''' </summary>
        Public Class DatiTrasmissioneType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property FormatoTrasmissione As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CodiceDestinatario As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property PECDestinatario As String
        End Class

        Public Class IdFiscaleType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property IdPaese As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property IdCodice As String
        End Class

        Public Class AnagraficaType
            ''' <summary>
            ''' A choice mapping: Items holds the text of each Cognome, Denominazione or Nome
            ''' element in document order, and ItemsElementName is the parallel array naming which
            ''' element each came from. For example Nome then Cognome gives Items with two strings
            ''' and ItemsElementName with the values Nome and Cognome, so a name is found by
            ''' matching indices, not by position alone.
            ''' </summary>
            <XmlElement("Cognome", GetType(String), Form:=Xml.Schema.XmlSchemaForm.Unqualified), XmlElement("Denominazione", GetType(String), Form:=Xml.Schema.XmlSchemaForm.Unqualified), XmlElement("Nome", GetType(String), Form:=Xml.Schema.XmlSchemaForm.Unqualified), XmlChoiceIdentifier("ItemsElementName")>
            Public Property Items As String()
            <XmlElement("ItemsElementName"), XmlIgnore> Public Property ItemsElementName As ItemsChoiceType()
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Titolo As String
        End Class

        Public Class DatiAnagraficiType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property IdFiscaleIVA As IdFiscaleType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CodiceFiscale As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Anagrafica As AnagraficaType
            ''' <summary>
            ''' No RegimeFiscaleSpecified exists, so an omitted element is indistinguishable from
            ''' RF01.
            ''' </summary>
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property RegimeFiscale As RegimeFiscaleType
        End Class

        Public Class IndirizzoType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Indirizzo As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property NumeroCivico As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CAP As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Comune As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Provincia As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Nazione As String
        End Class

        Public Class ContattiType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Telefono As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Fax As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Email As String
        End Class

        Public Class CedentePrestatoreType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiAnagrafici As DatiAnagraficiType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Sede As IndirizzoType
            ''' <summary>
            ''' Optional address; left Nothing when the element is absent, so callers must check
            ''' before reading its fields.
            ''' </summary>
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property StabileOrganizzazione As IndirizzoType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Contatti As ContattiType
        End Class

        Public Class RappresentanteFiscaleType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiAnagrafici As DatiAnagraficiType
        End Class

        ''' <summary>
        ''' Unlike RappresentanteFiscaleType, the name choice sits directly on this type instead of
        ''' inside an Anagrafica child, so it carries its own Items and ItemsElementName pair using
        ''' ItemsChoiceType1.
        ''' </summary>
        Public Class RappresentanteFiscaleCessionarioType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property IdFiscaleIVA As IdFiscaleType
            <XmlElement("Cognome", GetType(String), Form:=Xml.Schema.XmlSchemaForm.Unqualified), XmlElement("Denominazione", GetType(String), Form:=Xml.Schema.XmlSchemaForm.Unqualified), XmlElement("Nome", GetType(String), Form:=Xml.Schema.XmlSchemaForm.Unqualified), XmlChoiceIdentifier("ItemsElementName")>
            Public Property Items As String()
            <XmlElement("ItemsElementName"), XmlIgnore> Public Property ItemsElementName As ItemsChoiceType1()
        End Class

        Public Class CessionarioCommittenteType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiAnagrafici As DatiAnagraficiType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Sede As IndirizzoType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property StabileOrganizzazione As IndirizzoType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property RappresentanteFiscale As RappresentanteFiscaleCessionarioType
        End Class

        Public Class FatturaElettronicaBodyType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiGenerali As DatiGeneraliType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiBeniServizi As DatiBeniServiziType
            ''' <summary>
            ''' Flattened array: each DatiPagamento sibling inside a body becomes one entry, in
            ''' document order.
            ''' </summary>
            <XmlElement("DatiPagamento", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiPagamento As DatiPagamentoType()
            ''' <summary>
            ''' Flattened like DatiPagamento; each Allegati sibling yields one AllegatiType with its
            ''' payload already decoded.
            ''' </summary>
            <XmlElement("Allegati", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Allegati As AllegatiType()
        End Class

        Public Class DatiGeneraliType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiGeneraliDocumento As DatiGeneraliDocumentoType
            ''' <summary>
            ''' Purchase-order references reuse the generic correlated-document shape, so their
            ''' optional date must be read through DataSpecified.
            ''' </summary>
            <XmlElement("DatiOrdineAcquisto", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiOrdineAcquisto As DatiDocumentiCorrelatiType()
            <XmlElement("DatiDDT", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiDDT As DatiDDTType()
        End Class

        Public Class DatiGeneraliDocumentoType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property TipoDocumento As TipoDocumentoType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Divisa As String
            ''' <summary>
            ''' DataType date reads an xs:date value into a Date with a zero time component; with no
            ''' Specified flag the element is treated as required.
            ''' </summary>
            <XmlElement(DataType:="date", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Data As Date
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Numero As String
            <XmlElement("DatiRitenuta", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiRitenuta As DatiRitenutaType()
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiBollo As DatiBolloType
            <XmlElement("DatiCassaPrevidenziale", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiCassaPrevidenziale As DatiCassaPrevidenzialeType()
            ''' <summary>
            ''' XmlSerializer sets ImportoTotaleDocumentoSpecified to True only when the element is
            ''' present; when it is False the value is 0 and means absent, not a zero total.
            ''' Decimals are parsed with the XML invariant format, so the text 1220.50 reads as
            ''' 1220.50 whatever the thread culture.
            ''' </summary>
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property ImportoTotaleDocumento As Decimal
            <XmlIgnore> Public Property ImportoTotaleDocumentoSpecified As Boolean
            ''' <summary>
            ''' Each repeated Causale element becomes one string in document order; any joining into
            ''' a single description is left to the caller.
            ''' </summary>
            <XmlElement("Causale", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Causale As String()
        End Class

        ''' <summary>
        ''' TipoRitenuta is a plain string rather than an enum, so unexpected codes are accepted as
        ''' text; ImportoRitenuta and AliquotaRitenuta have no Specified flags and read as 0 when
        ''' missing.
        ''' </summary>
        Public Class DatiRitenutaType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property TipoRitenuta As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property ImportoRitenuta As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property AliquotaRitenuta As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CausalePagamento As String
        End Class

        ''' <summary>
        ''' BolloVirtuale is kept as text; ImportoBollo is meaningful only when
        ''' ImportoBolloSpecified is True.
        ''' </summary>
        Public Class DatiBolloType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property BolloVirtuale As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property ImportoBollo As Decimal
            <XmlIgnore> Public Property ImportoBolloSpecified As Boolean
        End Class

        ''' <summary>
        ''' Ritenuta and Natura are optional here and carry Specified flags, while AlCassa,
        ''' ImportoContributoCassa and AliquotaIVA have none and read as 0 if omitted.
        ''' </summary>
        Public Class DatiCassaPrevidenzialeType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property TipoCassa As TipoCassaType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property AlCassa As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property ImportoContributoCassa As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property AliquotaIVA As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Ritenuta As RitenutaType
            <XmlIgnore> Public Property RitenutaSpecified As Boolean
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Natura As NaturaType
            <XmlIgnore> Public Property NaturaSpecified As Boolean
        End Class

        ''' <summary>
        ''' Shared by purchase-order references in DatiGenerali; Data is optional and must be read
        ''' through DataSpecified, otherwise it holds the default Date value.
        ''' </summary>
        Public Class DatiDocumentiCorrelatiType
            <XmlElement("RiferimentoNumeroLinea", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property RiferimentoNumeroLinea As String()
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property IdDocumento As String
            <XmlElement(DataType:="date", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Data As Date
            <XmlIgnore> Public Property DataSpecified As Boolean
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property NumItem As String
        End Class

        ''' <summary>
        ''' DataDDT has no Specified flag, so a missing delivery-note date silently becomes the
        ''' default Date value.
        ''' </summary>
        Public Class DatiDDTType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property NumeroDDT As String
            <XmlElement(DataType:="date", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DataDDT As Date
            <XmlElement("RiferimentoNumeroLinea", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property RiferimentoNumeroLinea As String()
        End Class

        Public Class DatiBeniServiziType
            ''' <summary>
            ''' Both collections are flattened, so each DettaglioLinee and each DatiRiepilogo
            ''' element becomes one array entry in document order.
            ''' </summary>
            <XmlElement("DettaglioLinee", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DettaglioLinee As DettaglioLineeType()
            <XmlElement("DatiRiepilogo", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DatiRiepilogo As DatiRiepilogoType()
        End Class

        Public Class CodiceArticoloType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CodiceTipo As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CodiceValore As String
        End Class

        Public Class ScontoMaggiorazioneType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Tipo As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Percentuale As Decimal
            <XmlIgnore> Public Property PercentualeSpecified As Boolean
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Importo As Decimal
            <XmlIgnore> Public Property ImportoSpecified As Boolean
        End Class

        Public Class AltriDatiGestionaliType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property TipoDato As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property RiferimentoTesto As String
        End Class

        ''' <summary>
        ''' NumeroLinea stays a string, as do the line references in DatiDDTType and
        ''' DatiDocumentiCorrelatiType, so matching lines to references is a text comparison.
        ''' </summary>
        Public Class DettaglioLineeType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property NumeroLinea As String
            <XmlElement("CodiceArticolo", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CodiceArticolo As CodiceArticoloType()
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Descrizione As String
            ''' <summary>
            ''' When QuantitaSpecified is False the 0 here means no quantity was given, not a
            ''' quantity of zero.
            ''' </summary>
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Quantita As Decimal
            <XmlIgnore> Public Property QuantitaSpecified As Boolean
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property UnitaMisura As String
            <XmlElement(DataType:="date", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DataInizioPeriodo As Date
            <XmlIgnore> Public Property DataInizioPeriodoSpecified As Boolean
            <XmlElement(DataType:="date", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DataFinePeriodo As Date
            <XmlIgnore> Public Property DataFinePeriodoSpecified As Boolean
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property PrezzoUnitario As Decimal
            ''' <summary>
            ''' Each discount or surcharge keeps Tipo as raw text; Percentuale and Importo are
            ''' independent optional values, so either, both or neither may be flagged as present.
            ''' </summary>
            <XmlElement("ScontoMaggiorazione", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property ScontoMaggiorazione As ScontoMaggiorazioneType()
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property PrezzoTotale As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property AliquotaIVA As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Ritenuta As RitenutaType
            <XmlIgnore> Public Property RitenutaSpecified As Boolean
            ''' <summary>
            ''' Check NaturaSpecified before using Natura: a zero-rate line tagged N2.2 gives Natura
            ''' N22 with the flag True, while a line without the element gives N1 with the flag
            ''' False.
            ''' </summary>
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Natura As NaturaType
            <XmlIgnore> Public Property NaturaSpecified As Boolean
            <XmlElement("AltriDatiGestionali", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property AltriDatiGestionali As AltriDatiGestionaliType()
        End Class

        ''' <summary>
        ''' One summary per rate or nature group; ImponibileImporto and Imposta have no Specified
        ''' flags and read as 0 if missing.
        ''' </summary>
        Public Class DatiRiepilogoType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property AliquotaIVA As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Natura As NaturaType
            <XmlIgnore> Public Property NaturaSpecified As Boolean
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property ImponibileImporto As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Imposta As Decimal
            ''' <summary>
            ''' When EsigibilitaIVASpecified is False the property still holds D, the zero value.
            ''' </summary>
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property EsigibilitaIVA As EsigibilitaIVAType
            <XmlIgnore> Public Property EsigibilitaIVASpecified As Boolean
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property RiferimentoNormativo As String
        End Class

        Public Class DatiPagamentoType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CondizioniPagamento As String
            <XmlElement("DettaglioPagamento", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DettaglioPagamento As DettaglioPagamentoType()
        End Class

        ''' <summary>
        ''' Only DataScadenzaPagamento is flagged as optional; ImportoPagamento reads as 0 and
        ''' ModalitaPagamento as MP01 when their elements are missing, and the bank fields stay
        ''' Nothing.
        ''' </summary>
        Public Class DettaglioPagamentoType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property ModalitaPagamento As ModalitaPagamentoType
            <XmlElement(DataType:="date", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property DataScadenzaPagamento As Date
            <XmlIgnore> Public Property DataScadenzaPagamentoSpecified As Boolean
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property ImportoPagamento As Decimal
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property IstitutoFinanziario As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property IBAN As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property ABI As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property CAB As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property BIC As String
        End Class

        Public Class AllegatiType
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property NomeAttachment As String
            <XmlElement(Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property FormatoAttachment As String
            ''' <summary>
            ''' DataType base64Binary makes the serializer decode the element text into raw bytes
            ''' during deserialization, every 4 base64 characters giving 3 bytes, so consumers
            ''' receive file content rather than encoded text.
            ''' </summary>
            <XmlElement(DataType:="base64Binary", Form:=Xml.Schema.XmlSchemaForm.Unqualified)> Public Property Attachment As Byte()
        End Class

    End Class

End Namespace
