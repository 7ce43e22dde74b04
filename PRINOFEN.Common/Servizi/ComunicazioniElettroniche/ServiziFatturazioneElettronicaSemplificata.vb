Imports System.Xml.Linq

Namespace Servizi.ComunicazioniElettroniche

    ''' <summary>
    ''' Reads a simplified electronic invoice (FatturaElettronicaSemplificata, schema 1.0.x) by its element names.
    ''' The schema versions differ in the document types and VAT natures they know; each version hands in its lists.
    ''' </summary>
    Friend Class LettoreFatturaSemplificata

        ''' <summary>
        ''' Only the root is matched against this namespace: Leggi compares the root's full name
        ''' with it, while every child lookup in this class uses a plain name with no namespace.
        ''' </summary>
        Friend Const NAMESPACE_FATTURA As String = "http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v1.0"

        ''' <summary>
        ''' Parses the whole byte array into an XDocument and keeps only its root; both LeggiDati
        ''' and GetAllegati start here.
        ''' </summary>
        Private Shared Function Leggi(xmlContent As Byte()) As XElement
            Dim root As XElement
            Using ms As New IO.MemoryStream(xmlContent)
                root = XDocument.Load(ms).Root
            End Using
            ' XName equality covers both the local name and the namespace, so a root named
            ' FatturaElettronicaSemplificata with no namespace, or with another one, is still
            ' rejected.
            If root.Name <> XName.Get("FatturaElettronicaSemplificata", NAMESPACE_FATTURA) Then
                Throw New ApplicationException("Il file non è una fattura elettronica semplificata.")
            End If
            Return root
        End Function

        ''' <summary>
        ''' Walks the path one child name at a time, taking the first child with that name at each
        ''' step, and returns its text. A missing step, or a Nothing start, gives an empty string
        ''' instead of an exception: Testo(body, "DatiGenerali", "DatiGeneraliDocumento",
        ''' "TipoDocumento") on a body without DatiGenerali returns "".
        ''' </summary>
        Private Shared Function Testo(e As XElement, ParamArray percorso As String()) As String
            For Each nome In percorso
                If e Is Nothing Then Return String.Empty
                e = e.Element(nome)
            Next
            Return If(e?.Value, String.Empty)
        End Function

        ''' <summary>
        ''' Denominazione wins when it is present. Otherwise the trim removes the extra space when
        ''' only Nome or only Cognome is present. A Nothing element gives "", because Testo
        ''' tolerates it.
        ''' </summary>
        Private Shared Function Nominativo(e As XElement) As String
            Dim denominazione = Testo(e, "Denominazione")
            If denominazione <> "" Then Return denominazione
            Return (Testo(e, "Nome") & " " & Testo(e, "Cognome")).Trim()
        End Function

        ''' <summary>
        ''' Supplier, customer, the first body's document data and one VAT row for each line (amount and tax). The
        ''' document total is the sum of the lines; the tax of a line is DatiIVA/Imposta, or amount times rate.
        ''' </summary>
        Friend Shared Function LeggiDati(xmlContent As Byte(), tipiDocumento As String(), nature As String()) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            Dim root = Leggi(xmlContent)
            Dim header = root.Element("FatturaElettronicaHeader")
            Dim body = root.Element("FatturaElettronicaBody")
            Dim tipo = Testo(body, "DatiGenerali", "DatiGeneraliDocumento", "TipoDocumento")
            ' A missing TipoDocumento reads as "", which no version's list contains, so it fails
            ' here with an empty type in the message.
            If Not tipiDocumento.Contains(tipo) Then
                Throw New ApplicationException("Tipo documento " & tipo & " non previsto da questa versione dello schema.")
            End If
            Dim dati As New ServiziFatturazioneElettronica.DatiFatturaElettronica
            With dati
                .CodiceDestinatario = Testo(header, "DatiTrasmissione", "CodiceDestinatario")
                Dim cedente = header.Element("CedentePrestatore")
                .CodicePaesePartitaIVA = Testo(cedente, "IdFiscaleIVA", "IdPaese")
                .PartitaIVA = Testo(cedente, "IdFiscaleIVA", "IdCodice")
                .CodiceFiscale = Testo(cedente, "CodiceFiscale")
                .RagioneSociale = Nominativo(cedente)
                Dim cessionario = header.Element("CessionarioCommittente")
                .CodicePaesePartitaIvaCessionarioCommittente = Testo(cessionario, "IdentificativiFiscali", "IdFiscaleIVA", "IdPaese")
                .PartitaIVACessionarioCommittente = Testo(cessionario, "IdentificativiFiscali", "IdFiscaleIVA", "IdCodice")
                .CodiceFiscaleCessionarioCommittente = Testo(cessionario, "IdentificativiFiscali", "CodiceFiscale")
                ' The null-conditional keeps a missing CessionarioCommittente from throwing;
                ' Nominativo then returns "".
                .RagioneSocialeCessionarioCommittente = Nominativo(cessionario?.Element("AltriDatiIdentificativi"))
                .TipoDocumento = tipo
                ' Only TD08 counts as a credit note; the TD09 debit note accepted from version
                ' 1.0.1 leaves this False.
                .IsNotaCredito = tipo = "TD08"
                ' The date is parsed with the invariant culture. An absent Data reaches Date.Parse
                ' as "", which raises a FormatException.
                .DataDocumento = Date.Parse(Testo(body, "DatiGenerali", "DatiGeneraliDocumento", "Data"), Globalization.CultureInfo.InvariantCulture)
                .NumeroDocumento = Testo(body, "DatiGenerali", "DatiGeneraliDocumento", "Numero")
                ' Only the first body's DatiBeniServizi are read, and each one becomes one
                ' DettaglioIva in document order.
                For Each linea In body.Elements("DatiBeniServizi")
                    Dim natura = Testo(linea, "Natura")
                    ' An empty Natura is allowed for a taxed line. A non-empty one must be in the
                    ' version's list, so "N2.1" fails under NatureBase.
                    If natura <> "" AndAlso Not nature.Contains(natura) Then
                        Throw New ApplicationException("Natura " & natura & " non prevista da questa versione dello schema.")
                    End If
                    ' Invariant culture means "." is the decimal separator: "1234.50" gives
                    ' 1234.50.
                    Dim importo = Decimal.Parse(Testo(linea, "Importo"), Globalization.CultureInfo.InvariantCulture)
                    Dim imposta = Testo(linea, "DatiIVA", "Imposta")
                    Dim aliquota = Testo(linea, "DatiIVA", "Aliquota")
                    Dim valoreImposta As Decimal
                    ' An explicit Imposta wins over Aliquota. With neither present, valoreImposta
                    ' keeps its default of 0.
                    If imposta <> "" Then
                        valoreImposta = Decimal.Parse(imposta, Globalization.CultureInfo.InvariantCulture)
                    ElseIf aliquota <> "" Then
                        ' The rate is a percentage. Importo 100.00 at Aliquota 22.00 gives 22.00.
                        ' Math.Round with no mode rounds halves to even, so 12.25 at 10 gives
                        ' 1.225, which becomes 1.22.
                        valoreImposta = Math.Round(importo * Decimal.Parse(aliquota, Globalization.CultureInfo.InvariantCulture) / 100D, 2)
                    End If
                    .DettagliIva.Add(New ServiziFatturazioneElettronica.DatiFatturaElettronica.DettaglioIva With {.Natura = natura, .Imponibile = importo, .Imposta = valoreImposta})
                Next
                ' The total is derived from the collected lines, never read from an element of the
                ' XML.
                .ImportoTotaleDocumento = .ImportoTotaleDaDettagliIva
            End With
            Return dati
        End Function

        ''' <summary>
        ''' Unlike LeggiDati, this walks every FatturaElettronicaBody. The bytes come from
        ''' LettoreFatturaPA.Contenuto for the given path.
        ''' </summary>
        Friend Shared Function GetAllegati(file As String) As Dictionary(Of String, Byte())
            Dim allegati As New Dictionary(Of String, Byte())
            For Each body In Leggi(LettoreFatturaPA.Contenuto(file)).Elements("FatturaElettronicaBody")
                For Each a In body.Elements("Allegati")
                    ' The indexer overwrites on a repeated NomeAttachment, so the last attachment
                    ' with a given name is the one kept.
                    allegati(Testo(a, "NomeAttachment")) = Convert.FromBase64String(Testo(a, "Attachment"))
                Next
            Next
            Return allegati
        End Function

        Friend Shared ReadOnly NatureBase As String() = {"N1", "N2", "N3", "N4", "N5", "N6"}
        ''' <summary>
        ''' The bare codes N1 to N6 stay valid, and the subcodes are appended after them; only
        ''' version 1.0.2 passes this list.
        ''' </summary>
        Friend Shared ReadOnly NatureDettaglio As String() = NatureBase.Concat({"N2.1", "N2.2", "N3.1", "N3.2", "N3.3", "N3.4", "N3.5", "N3.6",
                                                                               "N6.1", "N6.2", "N6.3", "N6.4", "N6.5", "N6.6", "N6.7", "N6.8", "N6.9"}).ToArray()
    End Class

    ''' <summary>
    ''' Simplified invoice 1.0: invoices (TD07) and credit notes (TD08), natures N1 to N6.
    ''' </summary>
    Public Class ServiziFatturazioneElettronicaSemplificata
        Public Shared Function LeggiDatiFatturaElettronicaDaXml(xmlContent As Byte()) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            ' Version 1.0 differs from the others only in the two lists it passes here.
            Return LettoreFatturaSemplificata.LeggiDati(xmlContent, {"TD07", "TD08"}, LettoreFatturaSemplificata.NatureBase)
        End Function

        ''' <summary>
        ''' All three versions share one attachment reader, which takes a file path rather than
        ''' bytes and checks neither document type nor nature.
        ''' </summary>
        Public Shared Function GetAllegatiFromXml(file As String) As Dictionary(Of String, Byte())
            Return LettoreFatturaSemplificata.GetAllegati(file)
        End Function
    End Class

    ''' <summary>
    ''' Simplified invoice 1.0.1: adds the debit note (TD09).
    ''' </summary>
    Public Class ServiziFatturazioneElettronicaSemplificata1dot0dot1
        Public Shared Function LeggiDatiFatturaElettronicaDaXml(xmlContent As Byte()) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            ' TD09 is accepted here, but the natures stay the bare N1 to N6.
            Return LettoreFatturaSemplificata.LeggiDati(xmlContent, {"TD07", "TD08", "TD09"}, LettoreFatturaSemplificata.NatureBase)
        End Function

        Public Shared Function GetAllegatiFromXml(file As String) As Dictionary(Of String, Byte())
            Return LettoreFatturaSemplificata.GetAllegati(file)
        End Function
    End Class

    ''' <summary>
    ''' Simplified invoice 1.0.2: adds the detailed natures (N2.1, N3.1 ... N6.9).
    ''' </summary>
    Public Class ServiziFatturazioneElettronicaSemplificata1dot0dot2
        Public Shared Function LeggiDatiFatturaElettronicaDaXml(xmlContent As Byte()) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            ' Same document types as 1.0.1; only the nature list widens.
            Return LettoreFatturaSemplificata.LeggiDati(xmlContent, {"TD07", "TD08", "TD09"}, LettoreFatturaSemplificata.NatureDettaglio)
        End Function

        Public Shared Function GetAllegatiFromXml(file As String) As Dictionary(Of String, Byte())
            Return LettoreFatturaSemplificata.GetAllegati(file)
        End Function
    End Class

End Namespace
