Imports System.Xml
Imports System.Xml.Serialization
Imports T = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziFatturazioneElettronica1dot2dot3

Namespace Servizi.ComunicazioniElettroniche

    ''' <summary>
    ''' Reads a FatturaPA 1.2.x invoice into its summary data and its attachments. The schema versions differ in the
    ''' document types they know, so each version hands in its own list and a document of another type is refused.
    ''' </summary>
    Friend Class LettoreFatturaPA

        ''' <summary>
        ''' One serializer for the root type is built when the class is first used and reused by
        ''' every call to Leggi.
        ''' </summary>
        Private Shared ReadOnly _Serializer As New XmlSerializer(GetType(T.FatturaElettronicaType))

        ''' <summary>
        ''' Takes raw bytes, so a signed file must be unwrapped first, as Contenuto does; malformed
        ''' XML makes the reader throw XmlException.
        ''' </summary>
        Friend Shared Function Leggi(xmlContent As Byte()) As T.FatturaElettronicaType
            Using ms As New IO.MemoryStream(xmlContent), reader As XmlReader = XmlReader.Create(ms)
                If Not _Serializer.CanDeserialize(reader) Then
                    Throw New ApplicationException("Il file non è una FatturaPA 1.2.")
                End If
                Return CType(_Serializer.Deserialize(reader), T.FatturaElettronicaType)
            End Using
        End Function

        ''' <summary>
        ''' Pairs the parallel arrays of an XmlSerializer choice, where nomi(i) names the element
        ''' items(i) came from. Denominazione wins; otherwise Nome and Cognome are joined by a space
        ''' and trimmed, so Nome X with Cognome Y gives "X Y", Cognome Y alone gives "Y", and
        ''' neither gives an empty string.
        ''' </summary>
        Private Shared Function Nome(items As String(), nomi As T.ItemsChoiceType()) As String
            If items Is Nothing Then Return String.Empty
            Dim valori As New Dictionary(Of T.ItemsChoiceType, String)
            For i As Integer = 0 To items.Length - 1
                ' The indexer lets a repeated element name overwrite the earlier value where Add
                ' would throw; a nomi array shorter than items throws IndexOutOfRangeException.
                valori(nomi(i)) = items(i)
            Next
            If valori.ContainsKey(T.ItemsChoiceType.Denominazione) Then Return valori(T.ItemsChoiceType.Denominazione)
            Return (If(valori.ContainsKey(T.ItemsChoiceType.Nome), valori(T.ItemsChoiceType.Nome), "") & " " &
                    If(valori.ContainsKey(T.ItemsChoiceType.Cognome), valori(T.ItemsChoiceType.Cognome), "")).Trim()
        End Function

        ''' <summary>
        ''' Supplier and customer, the first body's document data and one VAT row for each summary row. A
        ''' self-invoice is a document of type TD16 to TD21 or TD27; a PA invoice has transmission format FPA12.
        ''' </summary>
        Friend Shared Function LeggiDati(xmlContent As Byte(), tipiDocumento As IEnumerable(Of T.TipoDocumentoType)) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            Dim fattura = Leggi(xmlContent)
            Dim header = fattura.FatturaElettronicaHeader
            ' Only the first body feeds the summary, while GetAllegati walks every body; an empty
            ' body list makes First throw.
            Dim doc = fattura.FatturaElettronicaBody.First.DatiGenerali.DatiGeneraliDocumento
            ' The type check runs before anything is filled in, so a refused document gives no
            ' partial result.
            If Not tipiDocumento.Contains(doc.TipoDocumento) Then
                Throw New ApplicationException("Tipo documento " & doc.TipoDocumento.ToString & " non previsto da questa versione dello schema.")
            End If

            Dim dati As New ServiziFatturazioneElettronica.DatiFatturaElettronica
            With dati
                ' A missing optional part gives an empty string here, not Nothing.
                .CodiceDestinatario = If(header.DatiTrasmissione?.CodiceDestinatario, String.Empty)
                ' Either the transmission format or the root's versione being FPA12 is enough to
                ' mark a PA invoice.
                .IsPA = header.DatiTrasmissione?.FormatoTrasmissione = "FPA12" OrElse fattura.versione = "FPA12"
                ' CedentePrestatore, CessionarioCommittente and their DatiAnagrafici are read
                ' without ?., so a header lacking one throws NullReferenceException instead of
                ' giving empty fields.
                Dim cedente = header.CedentePrestatore.DatiAnagrafici
                .CodicePaesePartitaIVA = If(cedente.IdFiscaleIVA?.IdPaese, String.Empty)
                .PartitaIVA = If(cedente.IdFiscaleIVA?.IdCodice, String.Empty)
                .CodiceFiscale = If(cedente.CodiceFiscale, String.Empty)
                .RagioneSociale = Nome(cedente.Anagrafica?.Items, cedente.Anagrafica?.ItemsElementName)
                Dim cessionario = header.CessionarioCommittente.DatiAnagrafici
                .CodicePaesePartitaIvaCessionarioCommittente = If(cessionario.IdFiscaleIVA?.IdPaese, String.Empty)
                .PartitaIVACessionarioCommittente = If(cessionario.IdFiscaleIVA?.IdCodice, String.Empty)
                .CodiceFiscaleCessionarioCommittente = If(cessionario.CodiceFiscale, String.Empty)
                .RagioneSocialeCessionarioCommittente = Nome(cessionario.Anagrafica?.Items, cessionario.Anagrafica?.ItemsElementName)

                .TipoDocumento = doc.TipoDocumento.ToString
                .IsNotaCredito = doc.TipoDocumento = T.TipoDocumentoType.TD04
                .Autofattura = {T.TipoDocumentoType.TD16, T.TipoDocumentoType.TD17, T.TipoDocumentoType.TD18, T.TipoDocumentoType.TD19,
                                T.TipoDocumentoType.TD20, T.TipoDocumentoType.TD21, T.TipoDocumentoType.TD27}.Contains(doc.TipoDocumento)
                .DataDocumento = doc.Data
                .NumeroDocumento = doc.Numero
                .ImportoTotaleDocumento = doc.ImportoTotaleDocumento
                ' A missing DatiBeniServizi or DatiRiepilogo gives no VAT rows; each summary row
                ' gives one DettaglioIva, in document order, with no merging.
                For Each r In If(fattura.FatturaElettronicaBody.First.DatiBeniServizi?.DatiRiepilogo, {})
                    .DettagliIva.Add(New ServiziFatturazioneElettronica.DatiFatturaElettronica.DettaglioIva With {
                        .Natura = If(r.NaturaSpecified, r.Natura.ToString, String.Empty), .Imponibile = r.ImponibileImporto, .Imposta = r.Imposta})
                Next
            End With
            Return dati
        End Function

        ''' <summary>
        ''' The attachments of every body, by file name. A signed file (.p7m) is unwrapped first.
        ''' </summary>
        Friend Shared Function GetAllegati(file As String) As Dictionary(Of String, Byte())
            ' Filled through the indexer, so an attachment whose name matches an earlier one, in
            ' the same or another body, replaces it.
            Dim allegati As New Dictionary(Of String, Byte())
            For Each body In Leggi(Contenuto(file)).FatturaElettronicaBody
                For Each a In If(body.Allegati, {})
                    allegati(a.NomeAttachment) = a.Attachment
                Next
            Next
            Return allegati
        End Function

        Friend Shared Function Contenuto(file As String) As Byte()
            ' Upper-casing with the invariant culture makes .p7m and .P7M both match; any other
            ' file is read as plain XML.
            If IO.Path.GetExtension(file).ToUpperInvariant = ".P7M" Then
                Return ServiziFirmaDigitale.GetContenutoSbustatoCAdESsha256(file)
            End If
            Return IO.File.ReadAllBytes(file)
        End Function

    End Class

    ''' <summary>
    ''' FatturaPA 1.2: the document types TD01 to TD06.
    ''' </summary>
    Public Class ServiziFatturazioneElettronica1dot2
        Public Shared Function LeggiDatiFatturaElettronicaDaXml(xmlContent As Byte()) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            ' Exactly these six types; any other, a self-invoice type included, is refused by
            ' LeggiDati.
            Return LettoreFatturaPA.LeggiDati(xmlContent, {T.TipoDocumentoType.TD01, T.TipoDocumentoType.TD02, T.TipoDocumentoType.TD03,
                                                           T.TipoDocumentoType.TD04, T.TipoDocumentoType.TD05, T.TipoDocumentoType.TD06})
        End Function

        ''' <summary>
        ''' Every version class reads attachments the same way, with no document type check, so a
        ''' file LeggiDati would refuse still yields its attachments.
        ''' </summary>
        Public Shared Function GetAllegatiFromXml(file As String) As Dictionary(Of String, Byte())
            Return LettoreFatturaPA.GetAllegati(file)
        End Function
    End Class

    ''' <summary>
    ''' FatturaPA 1.2.1: adds the document types TD16 to TD27.
    ''' </summary>
    Public Class ServiziFatturazioneElettronica1dot2dot1
        Public Shared Function LeggiDatiFatturaElettronicaDaXml(xmlContent As Byte()) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            ' The filter compares the enum's underlying values, so each member numbered at or
            ' below TD27 is accepted, whatever its name.
            Return LettoreFatturaPA.LeggiDati(xmlContent, [Enum].GetValues(GetType(T.TipoDocumentoType)).Cast(Of T.TipoDocumentoType).Where(Function(tipo) tipo <= T.TipoDocumentoType.TD27))
        End Function

        Public Shared Function GetAllegatiFromXml(file As String) As Dictionary(Of String, Byte())
            Return LettoreFatturaPA.GetAllegati(file)
        End Function
    End Class

    ''' <summary>
    ''' FatturaPA 1.2.2: adds the document type TD28.
    ''' </summary>
    Public Class ServiziFatturazioneElettronica1dot2dot2
        Public Shared Function LeggiDatiFatturaElettronicaDaXml(xmlContent As Byte()) As ServiziFatturazioneElettronica.DatiFatturaElettronica
            ' Same filter bounded by TD28, so every type 1.2.1 accepts is accepted too, plus TD28
            ' and any member numbered between.
            Return LettoreFatturaPA.LeggiDati(xmlContent, [Enum].GetValues(GetType(T.TipoDocumentoType)).Cast(Of T.TipoDocumentoType).Where(Function(tipo) tipo <= T.TipoDocumentoType.TD28))
        End Function

        Public Shared Function GetAllegatiFromXml(file As String) As Dictionary(Of String, Byte())
            Return LettoreFatturaPA.GetAllegati(file)
        End Function
    End Class

End Namespace
