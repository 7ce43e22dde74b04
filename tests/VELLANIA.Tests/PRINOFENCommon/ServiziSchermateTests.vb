Imports System.IO
Imports System.Text
Imports PRINOFEN.Common
Imports PRINOFEN.Common.Servizi
Imports PRINOFEN.Common.Servizi.ComunicazioniElettroniche
Imports Xunit

''' <summary>The services behind 003's screens: CSV viewer, notes, translations, electronic invoices.</summary>
<Collection("Schermate")>
Public Class ServiziSchermateTests

    ''' <summary>A new folder as a Windows network path ("\\tmp\x"), as the CSV parser takes paths; MONO_IOMAP maps it back.</summary>
    Friend Shared Function CartellaWindows() As String
        ' Each call makes its own random subfolder of the temp directory, so tests never share a
        ' Schema.ini or a CSV file.
        Dim cartella = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(cartella)
        ' Only leading slashes are trimmed and the rest are turned into backslashes, so a temp
        ' folder such as /tmp/ab12 comes back as \\tmp\ab12.
        Return "\\" & cartella.TrimStart("/"c).Replace("/", "\")
    End Function

    ''' <summary>
    ''' Writes Schema.ini and fatture.csv into the same folder, because the parser finds column
    ''' names and types through the Schema.ini section named after the CSV file; any extra schema
    ''' lines given are appended after Col3.
    ''' </summary>
    Friend Shared Function ScriviCsv(cartella As String, righe As String, Optional altreRigheSchema As String = "") As String
        ' Reverses CartellaWindows before writing: \\tmp\ab12 becomes /tmp/ab12, which the File
        ' methods accept.
        Dim locale = "/" & cartella.TrimStart("\"c).Replace("\", "/")
        ' ColNameHeader=False makes the first CSV line data, so names and types come only from the
        ' Col entries; both files are written in ISO-8859-15.
        File.WriteAllText(locale & "/Schema.ini", "[fatture.csv]" & vbCrLf & "ColNameHeader=False" & vbCrLf &
                          "Col1=Numero Integer" & vbCrLf & "Col2=""Ragione sociale"" Text" & vbCrLf & "Col3=Importo Decimal" & vbCrLf & altreRigheSchema, Encoding.GetEncoding("iso-8859-15"))
        File.WriteAllText(locale & "/fatture.csv", righe, Encoding.GetEncoding("iso-8859-15"))
        ' The Windows-style path is returned, which is the form GetDataFromCsv receives.
        Return cartella & "\fatture.csv"
    End Function

    <Fact>
    Public Sub Csv_LettoDaSchemaIni_ColonneTipizzateEColonnaUtenteAggiunta()
        ' There is no header row and fields are separated by semicolons; the amount uses a decimal
        ' comma, as in 1234,50.
        Dim file = ScriviCsv(CartellaWindows(), "1;Rossi Srl;1234,50" & vbCrLf & "2;Bianchi Spa;10" & vbCrLf)

        Dim dt = ServiziCsv.GetDataFromCsv(file, False, ";")

        ' Column names and their order follow Col1 to Col3 of Schema.ini, including the quoted
        ' name that contains a space.
        Assert.Equal({"Numero", "Ragione sociale", "Importo"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal(2, dt.Rows.Count)
        ' The Decimal column reads 1234,50 as 1234.5.
        Assert.Equal(1234.5D, CDec(dt.Rows(0)("Importo")))
        Assert.Equal("Bianchi Spa", dt.Rows(1)("Ragione sociale"))

        ' The space in the column name becomes § in FieldName, and the third argument ends up as
        ' SortIndex.
        Dim colonna = ServiziColonna.CreaColonna("Prezzo netto", Core.EnTipoColonnaUtente.Decimale, 2)
        Assert.Equal("Prezzo§netto", colonna.FieldName)
        Assert.Equal(DevExpress.Data.UnboundColumnType.Decimal, colonna.UnboundType)
        Assert.Equal(2, colonna.SortIndex)
        ' The folder and the layout name are simply concatenated: C:\lay\ plus fatt gives
        ' C:\lay\fatt.
        Assert.Equal("C:\lay\fatt", ServiziCsv.GetPathLayout("C:\lay\", "fatt"))
    End Sub

    <Fact>
    Public Sub Csv_ValoreNonConvertibile_SegnalatoUnaVoltaERigaTenuta()
        ' Two cells cannot be converted: 1.234,50 for the Decimal column and x for the Integer
        ' column.
        Dim file = ScriviCsv(CartellaWindows(), "1;Rossi Srl;1.234,50" & vbCrLf & "x;Verdi;5" & vbCrLf)
        Dim errori As New List(Of String)
        Dim handler As ServiziCsv.ErroreCsvManualEventHandler = Sub(e) errori.Add(e)
        ' ErroreCsvManual is a shared event, so the handler is removed in Finally; otherwise a
        ' later test's errors would be added to this test's list.
        AddHandler ServiziCsv.ErroreCsvManual, handler
        Try
            Dim dt = ServiziCsv.GetDataFromCsv(file, False, ";")
            ' A row with a bad cell is still kept, and the cell that failed is left as DBNull.
            Assert.Equal(2, dt.Rows.Count)
            Assert.True(IsDBNull(dt.Rows(0)("Importo")))
        Finally
            RemoveHandler ServiziCsv.ErroreCsvManual, handler
        End Try
        ' Both failures arrive in a single message, with rows and columns counted from 1: row 1
        ' column 3, and row 2 column 1.
        Dim errore = Assert.Single(errori)
        Assert.Contains("riga 1, colonna 3", errore)
        Assert.Contains("riga 2, colonna 1", errore)
    End Sub

    <Fact>
    Public Sub Csv_DataGiornoMeseERigaCorta_DataTenutaERigaSegnalata()
        ' The extra schema line adds a fourth column, Data, of type Date. The first row's date is
        ' written day first, and the second row has only two fields.
        Dim csv = ScriviCsv(CartellaWindows(), "1;Rossi Srl;5;03/02/2024" & vbCrLf & "2;Verdi" & vbCrLf, "Col4=Data Date" & vbCrLf)
        Dim errori As New List(Of String)
        Dim handler As ServiziCsv.ErroreCsvManualEventHandler = Sub(e) errori.Add(e)
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        AddHandler ServiziCsv.ErroreCsvManual, handler
        ' Under en-US, 03/02/2024 would read as 2 March, so the assertion on 3 February shows the
        ' date is read day first whatever the thread culture. The saved culture is restored in
        ' Finally.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Dim dt = ServiziCsv.GetDataFromCsv(csv, False, ";")
            Assert.Equal(New Date(2024, 2, 3), dt.Rows(0)("Data"))
            ' The short row is kept with the fields it does have.
            Assert.Equal("Verdi", dt.Rows(1)("Ragione sociale"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
            RemoveHandler ServiziCsv.ErroreCsvManual, handler
        End Try
        ' The row with missing fields produces exactly one error message, which names row 2,
        ' column 3.
        Assert.Contains("riga 2, colonna 3", Assert.Single(errori))
    End Sub

    ''' <summary>
    ''' These two enums act only as the object-type and category arguments of the generic notes
    ''' base.
    ''' </summary>
    Public Enum TipoOggetto
        Articolo
    End Enum

    Public Enum Categoria
        Interna = 1
        Esterna = 2
    End Enum

    ''' <summary>Notes kept in memory, as a host application hands its own service to the notes window.</summary>
    Public Class ServiziNotaInMemoria
        Inherits Servizi.Note.ServiziNotaBase(Of TipoOggetto, Categoria)
        ''' <summary>
        ''' Saved notes are keyed by the object key alone; the object type plays no part in the
        ''' lookup.
        ''' </summary>
        Public ReadOnly Salvate As New Dictionary(Of String, IList(Of Core.Note.Nota(Of Categoria)))
        Public Overrides Function GetNoteOggetto(tipoOggetto As TipoOggetto, chiaveOggetto As String) As IList(Of Core.Note.Nota(Of Categoria))
            ' An unknown key gives a new empty list, and that list is not stored.
            Return If(Salvate.ContainsKey(chiaveOggetto), Salvate(chiaveOggetto), New List(Of Core.Note.Nota(Of Categoria)))
        End Function
        Public Overrides Sub Salva(note As IList(Of Core.Note.Nota(Of Categoria)), tipoOggetto As TipoOggetto, chiaveOggetto As String)
            ' Every note is validated before anything is stored, so one invalid note leaves
            ' Salvate unchanged; the reason Valida left in MessaggioValidazione becomes the
            ' exception's message.
            If note.All(Function(n) Valida(n)) Then Salvate(chiaveOggetto) = note Else Throw New ComponentModel.DataAnnotations.ValidationException(MessaggioValidazione)
        End Sub
        Public Overrides Function GetByKey(tipoOggetto As TipoOggetto, categoria As Categoria, chiaveOggetto As String) As Core.Note.Nota(Of Categoria)
            ' Returns the first note whose category matches, or Nothing when none does.
            Return GetNoteOggetto(tipoOggetto, chiaveOggetto).FirstOrDefault(Function(n) n.Categoria.Equals(categoria))
        End Function
        Public Overrides Sub Elimina(e As Core.Note.Nota(Of Categoria))
        End Sub
        Public Overrides Function GetTipiOggetto() As TipoOggetto()
            Return {TipoOggetto.Articolo}
        End Function
        Public Overrides Function GetCategorieByTipoOggetto(tipoOggetto As TipoOggetto) As IList(Of Categoria)
            Return {Categoria.Interna, Categoria.Esterna}
        End Function
        Public Overrides Sub Duplica(tipoOggettoOrigine As TipoOggetto, categoriaOrigine As Categoria, chiaveOrigine As String, tipoOggettoDestinazione As TipoOggetto, categoriaDestinazione As Categoria, chiaveDestinazione As String, sovrascrivi As Boolean, eliminaOrigine As Boolean)
        End Sub
        Public Overrides Sub AccodaNuovaRigaNota(tipoOggettoOrigine As TipoOggetto, categoriaOrigine As Categoria, chiaveOrigine As String, testo As String)
        End Sub
    End Class

    ''' <summary>
    ''' Builds a note detail with the given position and standard text and no translations.
    ''' </summary>
    Friend Shared Function Dettaglio(posizione As Integer, testo As String) As Core.Note.NotaDettaglio
        Return New Core.Note.NotaDettaglio With {.Posizione = posizione, .Testo = New Core.CampoTraducibile With {.ValoreStandard = testo}}
    End Function

    <Fact>
    Public Sub Nota_InseritaSopraEUnita_SalvataConPosizioniRiordinate()
        Dim srv As New ServiziNotaInMemoria
        Dim nota As New Core.Note.Nota(Of Categoria) With {.Categoria = Categoria.Interna}
        nota.Dettagli.Add(Dettaglio(1, "Imballo"))
        nota.Dettagli.Add(Dettaglio(2, "Consegna"))
        ' The second detail gets an English translation, so the test can check that it survives
        ' the merge.
        nota.Dettagli(1).Testo.SetValore("ENG", "Delivery")

        ' Inserting above the detail at position 2 gives the new detail position 2 and moves the
        ' reference detail to 3. The new detail is added at the end of the list, so in list order
        ' the positions read 1, 3, 2.
        Dim nuovo = srv.InserisciNota(nota, nota.Dettagli(1))
        nuovo.Testo.ValoreStandard = "Fragile"
        Assert.Equal({1, 3, 2}, nota.Dettagli.Select(Function(d) d.Posizione).ToArray())

        ' The two details are merged in the order given: the text of the one at position 3, a
        ' CRLF, then the new text. The first detail's translation is kept, and the remaining
        ' positions are renumbered to 1 and 2.
        srv.UnisciNote(nota, {nota.Dettagli(1), nuovo})
        srv.Salva({nota}, TipoOggetto.Articolo, "A001")

        Dim salvata = srv.GetByKey(TipoOggetto.Articolo, Categoria.Interna, "A001")
        Assert.Equal({1, 2}, salvata.Dettagli.Select(Function(d) d.Posizione).ToArray())
        Assert.Equal("Consegna" & vbCrLf & "Fragile", salvata.Dettagli(1).Testo.ValoreStandard)
        Assert.Equal("Delivery", salvata.Dettagli(1).Testo.Traduzioni("ENG"))
        ' Details are separated by the first separator, and each one's text is followed by the
        ' second separator and N.
        Assert.Equal("Imballo|N;Consegna" & vbCrLf & "Fragile|N", salvata.GetNotaStringa(";", "|"))
    End Sub

    <Fact>
    Public Sub Nota_PosizioniDoppieOTestoVuoto_NonSalvata()
        Dim srv As New ServiziNotaInMemoria
        Dim doppia As New Core.Note.Nota(Of Categoria)
        doppia.Dettagli.Add(Dettaglio(1, "a"))
        doppia.Dettagli.Add(Dettaglio(1, "b"))
        ' Two details that share position 1 make the whole save fail with this message.
        Dim ex = Assert.Throws(Of ComponentModel.DataAnnotations.ValidationException)(Sub() srv.Salva({doppia}, TipoOggetto.Articolo, "A1"))
        Assert.Equal("Esistono più note con la stessa posizione.", ex.Message)

        Dim vuota As New Core.Note.Nota(Of Categoria)
        vuota.Dettagli.Add(Dettaglio(1, " "))
        ' Text made only of blanks counts as empty, so the note is invalid.
        Assert.False(srv.Valida(vuota))
        Assert.Equal("Inserire il testo della nota.", srv.MessaggioValidazione)
        ' Neither of the failed attempts stored anything.
        Assert.Empty(srv.Salvate)
    End Sub

    ''' <summary>Languages kept in memory, as a host application hands its own service in.</summary>
    Public Class ServiziLinguaInMemoria
        Inherits ServiziLinguaBase
        Public Overrides Function GetAll() As IList(Of Core.Lingua)
            ' Each call builds new Lingua objects for the same two fixed languages.
            Return {New Core.Lingua With {.Codice = "ENG", .Descrizione = "Inglese"}, New Core.Lingua With {.Codice = "DEU", .Descrizione = "Tedesco"}}
        End Function
        Public Overrides Function GetByKey(codice As String) As Core.Lingua
            ' The language is found by an exact match on its code.
            Return GetAll().FirstOrDefault(Function(l) l.Codice = codice)
        End Function
    End Class

    <Fact>
    Public Sub Traduzione_Memorizzata_SostituisceLaPrecedenteERicadeSulValoreStandard()
        Dim campo As New Core.CampoTraducibile With {.ValoreStandard = "Vite"}
        campo.SetValore("ENG", "Bolt")
        ' Setting a value again for the same language replaces the earlier translation rather than
        ' adding a second one.
        campo.SetValore("ENG", "Screw")

        Assert.Equal("Screw", campo.GetValore("ENG", False))
        ' With True, a language that has no translation falls back to ValoreStandard; with False
        ' it gives an empty string.
        Assert.Equal("Vite", campo.GetValore("DEU", True))
        Assert.Equal("", campo.GetValore("DEU", False))
        Dim srv As New ServiziLinguaInMemoria
        Assert.True(srv.Valida(srv.GetByKey("ENG")))
        ' A language with a code but no description fails validation.
        Assert.False(srv.Valida(New Core.Lingua With {.Codice = "FRA"}))
        Assert.Equal("Inserire la descrizione della lingua.", srv.MessaggioValidazione)
    End Sub

    ''' <summary>
    ''' Builds a FatturaPA 1.2 invoice with the given TipoDocumento. It has two lines, 100 at 22%
    ''' and 10 with Natura N2.2, so the total is 100 + 22 + 10 = 132. It also carries one Base64
    ''' attachment.
    ''' </summary>
    Friend Shared Function FatturaPA(tipoDocumento As String) As Byte()
        Return Encoding.UTF8.GetBytes(
"<?xml version=""1.0"" encoding=""UTF-8""?>
<p:FatturaElettronica versione=""FPR12"" xmlns:p=""http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v1.2"">
 <FatturaElettronicaHeader>
  <DatiTrasmissione><IdTrasmittente><IdPaese>IT</IdPaese><IdCodice>01234567890</IdCodice></IdTrasmittente><ProgressivoInvio>1</ProgressivoInvio><FormatoTrasmissione>FPR12</FormatoTrasmissione><CodiceDestinatario>ABC1234</CodiceDestinatario></DatiTrasmissione>
  <CedentePrestatore><DatiAnagrafici><IdFiscaleIVA><IdPaese>IT</IdPaese><IdCodice>01234567890</IdCodice></IdFiscaleIVA><Anagrafica><Denominazione>Rossi Forniture Srl</Denominazione></Anagrafica><RegimeFiscale>RF01</RegimeFiscale></DatiAnagrafici>
   <Sede><Indirizzo>Via Roma</Indirizzo><NumeroCivico>1</NumeroCivico><CAP>20100</CAP><Comune>Milano</Comune><Provincia>MI</Provincia><Nazione>IT</Nazione></Sede></CedentePrestatore>
  <CessionarioCommittente><DatiAnagrafici><CodiceFiscale>BNCMRA80A01F205X</CodiceFiscale><Anagrafica><Nome>Mario</Nome><Cognome>Bianchi</Cognome></Anagrafica></DatiAnagrafici>
   <Sede><Indirizzo>Via Po 2</Indirizzo><CAP>10100</CAP><Comune>Torino</Comune><Nazione>IT</Nazione></Sede></CessionarioCommittente>
 </FatturaElettronicaHeader>
 <FatturaElettronicaBody>
  <DatiGenerali><DatiGeneraliDocumento><TipoDocumento>" & tipoDocumento & "</TipoDocumento><Divisa>EUR</Divisa><Data>2026-01-31</Data><Numero>FT/12</Numero><ImportoTotaleDocumento>132.00</ImportoTotaleDocumento></DatiGeneraliDocumento></DatiGenerali>
  <DatiBeniServizi>
   <DettaglioLinee><NumeroLinea>1</NumeroLinea><Descrizione>Viti</Descrizione><Quantita>10.00</Quantita><PrezzoUnitario>10.00</PrezzoUnitario><PrezzoTotale>100.00</PrezzoTotale><AliquotaIVA>22.00</AliquotaIVA></DettaglioLinee>
   <DettaglioLinee><NumeroLinea>2</NumeroLinea><Descrizione>Trasporto</Descrizione><PrezzoUnitario>10.00</PrezzoUnitario><PrezzoTotale>10.00</PrezzoTotale><AliquotaIVA>0.00</AliquotaIVA><Natura>N2.2</Natura></DettaglioLinee>
   <DatiRiepilogo><AliquotaIVA>22.00</AliquotaIVA><ImponibileImporto>100.00</ImponibileImporto><Imposta>22.00</Imposta><EsigibilitaIVA>I</EsigibilitaIVA></DatiRiepilogo>
   <DatiRiepilogo><AliquotaIVA>0.00</AliquotaIVA><Natura>N2.2</Natura><ImponibileImporto>10.00</ImponibileImporto><Imposta>0.00</Imposta></DatiRiepilogo>
  </DatiBeniServizi>
  <DatiPagamento><CondizioniPagamento>TP02</CondizioniPagamento><DettaglioPagamento><ModalitaPagamento>MP05</ModalitaPagamento><DataScadenzaPagamento>2026-02-28</DataScadenzaPagamento><ImportoPagamento>132.00</ImportoPagamento><IBAN>IT60X0542811101000000123456</IBAN></DettaglioPagamento></DatiPagamento>
  <Allegati><NomeAttachment>ddt.txt</NomeAttachment><Attachment>" & Convert.ToBase64String(Encoding.ASCII.GetBytes("DDT 7")) & "</Attachment></Allegati>
 </FatturaElettronicaBody>
</p:FatturaElettronica>")
    End Function

    <Fact>
    Public Sub FatturaElettronica_LettaDaXml_DatiRiepilogoEAllegati()
        Dim dati = ServiziFatturazioneElettronica.LeggiDatiFatturaElettronicaDaXml(FatturaPA("TD01"), False)

        Assert.Equal("ABC1234", dati.CodiceDestinatario)
        Assert.Equal("01234567890", dati.PartitaIVA)
        Assert.Equal("Rossi Forniture Srl", dati.RagioneSociale)
        ' The recipient's Nome and Cognome are joined by a space when there is no Denominazione.
        Assert.Equal("Mario Bianchi", dati.RagioneSocialeCessionarioCommittente)
        Assert.Equal("BNCMRA80A01F205X", dati.CodiceFiscaleCessionarioCommittente)
        Assert.Equal(New Date(2026, 1, 31), dati.DataDocumento)
        Assert.Equal("FT/12", dati.NumeroDocumento)
        Assert.False(dati.IsNotaCredito)
        Assert.False(dati.IsPA)
        ' The total comes from the VAT summaries: taxable amounts 100 + 10 plus taxes 22 + 0 gives
        ' 132.
        Assert.Equal(132D, dati.ImportoTotaleDaDettagliIva)
        ' The dot is removed from Natura, so N2.2 becomes N22; the 22% summary has no Natura and
        ' gives an empty string.
        Assert.Equal({"", "N22"}, dati.DettagliIva.Select(Function(d) d.Natura).ToArray())

        ' GetAllegatiFromXml reads from a file path, so the bytes are written to a temp file
        ' first. Each attachment comes back by its NomeAttachment as decoded bytes.
        Dim percorso = Path.GetTempFileName()
        File.WriteAllBytes(percorso, FatturaPA("TD01"))
        Dim allegati = ServiziFatturazioneElettronica1dot2.GetAllegatiFromXml(percorso)
        Assert.Equal("DDT 7", Encoding.ASCII.GetString(allegati("ddt.txt")))
    End Sub

    <Fact>
    Public Sub FatturaElettronica_TipoDocumentoDiUnoSchemaPiuRecente_LettoDaQuelloSchema()
        ' TD24 is unknown to FatturaPA 1.2 and a self-invoice type of 1.2.1; TD04 is a credit note of every version.
        Assert.Throws(Of ApplicationException)(Sub() ServiziFatturazioneElettronica1dot2.LeggiDatiFatturaElettronicaDaXml(FatturaPA("TD24")))
        ' The general reader accepts the document that the 1.2 reader rejected and keeps its
        ' TipoDocumento.
        Assert.Equal("TD24", ServiziFatturazioneElettronica.LeggiDatiFatturaElettronicaDaXml(FatturaPA("TD24"), False).TipoDocumento)
        Assert.True(ServiziFatturazioneElettronica.LeggiDatiFatturaElettronicaDaXml(FatturaPA("TD17"), False).Autofattura)
        ' TD04 sets IsNotaCredito, while TD01 in the earlier test left it False.
        Assert.True(ServiziFatturazioneElettronica.LeggiDatiFatturaElettronicaDaXml(FatturaPA("TD04"), False).IsNotaCredito)
        ' A file no reader accepts reaches the caller with the last reader's error.
        Assert.Throws(Of ApplicationException)(Sub() ServiziFatturazioneElettronica.LeggiDatiFatturaElettronicaDaXml(Encoding.UTF8.GetBytes("<Altro/>"), False))
    End Sub

    <Fact>
    Public Sub FatturaElettronica_MappaturaCompleta_RighePagamentiECompensazioneRiepilogo()
        ' Gives the fuller mapping, with supplier and customer details, lines and payments, rather
        ' than the summary data.
        Dim dto = ServiziFatturazioneElettronica.LeggiDatiFatturaElettronica(FatturaPA("TD01"), False)

        Assert.Equal("Rossi Forniture Srl", dto.FornitoreDenominazione)
        Assert.Equal("Milano", dto.FornitoreSedeLegale.Comune)
        Assert.Equal("Mario", dto.ClienteNome)
        Assert.Equal({"Viti", "Trasporto"}, dto.Dettagli.Select(Function(d) d.Descrizione).ToArray())
        ' The line's tax is worked out from its amount: 100 at 22% gives 22.
        Assert.Equal(22D, dto.Dettagli(0).Imposta)
        Dim pagamento = Assert.Single(dto.DettagliPagamento)
        ' Both sides are converted to Date? so that Assert.Equal compares values of the same type.
        Assert.Equal(CType(New Date(2026, 2, 28), Date?), CType(pagamento.DataScadenza, Date?))
        Assert.Equal("IT60X0542811101000000123456", pagamento.Iban)
    End Sub

    <Fact>
    Public Sub FatturaSemplificata_LettaDaXml_TotaleDalleRighe()
        ' A simplified invoice, version FSM10, in the v1.0 namespace. It has a single good of 50
        ' with a 10% rate and no document total.
        Dim xml = Encoding.UTF8.GetBytes(
"<p:FatturaElettronicaSemplificata versione=""FSM10"" xmlns:p=""http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v1.0"">
 <FatturaElettronicaHeader><DatiTrasmissione><CodiceDestinatario>0000000</CodiceDestinatario></DatiTrasmissione>
  <CedentePrestatore><IdFiscaleIVA><IdPaese>IT</IdPaese><IdCodice>09876543210</IdCodice></IdFiscaleIVA><Denominazione>Bar Sport</Denominazione></CedentePrestatore>
  <CessionarioCommittente><IdentificativiFiscali><CodiceFiscale>VRDLGU70A01H501Z</CodiceFiscale></IdentificativiFiscali></CessionarioCommittente></FatturaElettronicaHeader>
 <FatturaElettronicaBody><DatiGenerali><DatiGeneraliDocumento><TipoDocumento>TD07</TipoDocumento><Divisa>EUR</Divisa><Data>2026-03-01</Data><Numero>5</Numero></DatiGeneraliDocumento></DatiGenerali>
  <DatiBeniServizi><Descrizione>Pranzo</Descrizione><Importo>50.00</Importo><DatiIVA><Aliquota>10.00</Aliquota></DatiIVA></DatiBeniServizi>
 </FatturaElettronicaBody></p:FatturaElettronicaSemplificata>")

        Dim dati = ServiziFatturazioneElettronica.LeggiDatiFatturaElettronicaDaXml(xml, False)

        Assert.Equal("TD07", dati.TipoDocumento)
        Assert.Equal("Bar Sport", dati.RagioneSociale)
        Assert.Equal("VRDLGU70A01H501Z", dati.CodiceFiscaleCessionarioCommittente)
        ' The total is worked out from the row: 50 plus 10% tax gives 55.
        Assert.Equal(55D, dati.ImportoTotaleDocumento)
    End Sub

End Class
