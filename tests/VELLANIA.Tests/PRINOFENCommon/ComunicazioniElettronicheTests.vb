Imports System.IO
Imports System.Xml.Linq
Imports PRINOFEN.Common.Servizi.ComunicazioniElettroniche
Imports Xunit
Imports Tracciati = PRINOFEN.Common.Servizi.ComunicazioniElettroniche.ServiziF24Telematico.Tracciati

''' <summary>003's own writers of the F24 payment file, of the RiBa collection file and of the SEPA payment request.</summary>
Public Class ComunicazioniElettronicheTests

    <Fact>
    Public Sub F24_UnaDelegaConDueTributi_ScriveRecordESaldi()
        ' Path.GetTempFileName creates an empty file that ScriviFile fills. The file is read and
        ' deleted before any assertion, so a failing check leaves no file behind.
        Dim percorso = Path.GetTempFileName()
        Dim flusso As New ServiziF24Telematico.FlussoF24()
        ' The sender is passed in lower case on purpose: the header check expects it upper-cased
        ' as MITT1, with 10 Feb 2026 written as 100226.
        flusso.SetRecordTesta("mitt1", "AE", New Date(2026, 2, 10), "F24 GENNAIO", "RIF01", "mitt1")
        Dim delega = flusso.IstanziaNuovaDelega()
        ' The company name has 31 characters. The first record after the header upper-cases it and
        ' splits it: 24 characters (ROSSI FORNITURE INDUSTRI), then the remaining 7 (ALI SRL)
        ' padded with spaces to 20.
        delega.SetDatiContribuente("01234567890", "Rossi Forniture Industriali Srl", "", "", "", "", "", Nothing, 42)
        delega.SetDomicilioFiscaleAltriDati("Milano", "MI", "Via Roma 1", New Date(2026, 2, 16), True, "", "")
        delega.AddErario(Tracciati.TributoSezioneErario.IVA_Mensile_Gennaio, "2026", 1250.4D, 0D, "", "")
        ' This tax has only a credit, so the section's debit and credit totals differ and the
        ' balance has to carry a sign.
        delega.AddErario(Tracciati.TributoSezioneErario.IVA_Annuale, "2025", 0D, 300.15D, "", "")
        delega.SetPagamento("01600", "000012345678", "x", Tracciati.FlagFirmatario.AltriCasi, "rssmra80a01f205x", Tracciati.TitolarePagamento.Contribuente)
        delega.SetGestioneInvioAttestazionePagamento("rssmra80a01f205x", "03069", "01600", "cli1", Tracciati.DestinatarioStampa.TitolareContoCorrenteDiAddebito, "Rossi Forniture")
        flusso.AddDelega(delega)
        flusso.ScriviFile(percorso)

        Dim righe = File.ReadAllLines(percorso)
        File.Delete(percorso)
        ' Header, 10, 20, two 40_01, 40_02, 50_01, 50_02, trailer.
        Assert.Equal(9, righe.Length)
        ' Every record, header and trailer included, is fixed-width at 120 characters, with fields
        ' padded by spaces or zeros.
        Assert.All(righe, Sub(r As String) Assert.Equal(120, r.Length))
        Assert.Equal(" F4MITT1AE   100226F24 GENNAIO         RIF01 ", righe(0).Substring(0, 45))
        Assert.Equal(" 100000001" & "01234567890     " & "ROSSI FORNITURE INDUSTRI" & "ALI SRL             ", righe(1).Substring(0, 70))
        ' Amounts are cents in 15 zero-padded digits, so 1250.4 gives 000000000125040 and a zero
        ' credit gives fifteen zeros. The year 2026 is left-aligned in 8 characters.
        Assert.Equal(" 40000000101016001" & "2026    " & "000000000125040" & "000000000000000", righe(3).Substring(0, 56))
        Assert.Equal(" 40000000101026099" & "2025    " & "000000000000000" & "000000000030015", righe(4).Substring(0, 56))
        ' Section balance: 1250.40 - 300.15 = 950.25, positive.
        Assert.Equal(" 40000000102" & "000000000125040" & "000000000030015" & "P" & "000000000095025", righe(5).Substring(0, 58))
        ' Index 6 is the 50_01 record, and it carries the same 950.25 balance as the section.
        Assert.Contains("000000000095025", righe(6))
        Assert.StartsWith(" EFMITT1AE   100226", righe(8))
        ' One disposition, nine records, total 950.25.
        Assert.Equal("0000001" & "000000000095025" & "000000000000000" & "0000009", righe(8).Substring(45, 44))
    End Sub

    <Fact>
    Public Sub F24_TributoAggiuntoDopoIlPagamento_PagamentoECodaConIlNuovoSaldo()
        Dim percorso = Path.GetTempFileName()
        Dim flusso As New ServiziF24Telematico.FlussoF24()
        flusso.SetRecordTesta("MITT1", "AE", New Date(2026, 2, 10), "F24", "RIF01", "MITT1")
        Dim delega = flusso.IstanziaNuovaDelega()
        delega.SetDatiContribuente("01234567890", "Rossi Srl", "", "", "", "", "", Nothing, 1)
        delega.SetDomicilioFiscaleAltriDati("Milano", "MI", "Via Roma 1", New Date(2026, 2, 16), True, "", "")
        delega.AddErario(Tracciati.TributoSezioneErario.IVA_Mensile_Gennaio, "2026", 1250.4D, 0D, "", "")
        delega.SetPagamento("01600", "000012345678", "x", Tracciati.FlagFirmatario.AltriCasi, "rssmra80a01f205x", Tracciati.TitolarePagamento.Contribuente)
        delega.SetGestioneInvioAttestazionePagamento("rssmra80a01f205x", "03069", "01600", "cli1", Tracciati.DestinatarioStampa.TitolareContoCorrenteDiAddebito, "Rossi")
        ' This tax is added after SetPagamento and the attestation settings. The checks expect the
        ' balance, the payment record and the trailer to include it, so these totals reflect the
        ' taxes present when ScriviFile runs.
        delega.AddErario(Tracciati.TributoSezioneErario.IVA_Mensile_Febbraio, "2026", 100D, 0D, "", "")
        flusso.AddDelega(delega)
        flusso.ScriviFile(percorso)

        Dim righe = File.ReadAllLines(percorso)
        File.Delete(percorso)
        ' Section balance, payment record and trailer all hold 1250.40 + 100.00.
        Assert.Contains("000000000135040", righe(5))
        Assert.Contains("000000000135040", righe(6))
        ' From offset 45 the trailer holds the count of dispositions in 7 digits, then the total
        ' in 15-digit cents.
        Assert.Equal("0000001" & "000000000135040", righe(8).Substring(45, 22))
    End Sub

    <Fact>
    Public Sub F24_NomeComuneEIndirizzoAccentati_RigheDi120Byte()
        Dim percorso = Path.GetTempFileName()
        Dim flusso As New ServiziF24Telematico.FlussoF24()
        flusso.SetRecordTesta("MITT1", "AE", New Date(2026, 2, 10), "F24", "RIF01", "MITT1")
        Dim delega = flusso.IstanziaNuovaDelega()
        ' The name, city and address contain accented letters. Each accented letter must take a
        ' single byte for every record to stay 120 bytes.
        delega.SetDatiContribuente("01234567890", "Caffè Srl", "", "", "", "", "", Nothing, 1)
        delega.SetDomicilioFiscaleAltriDati("Forlì", "FC", "Via Città 1", New Date(2026, 2, 16), True, "", "")
        delega.AddErario(Tracciati.TributoSezioneErario.IVA_Mensile_Gennaio, "2026", 1250.4D, 0D, "", "")
        delega.SetPagamento("01600", "000012345678", "x", Tracciati.FlagFirmatario.AltriCasi, "rssmra80a01f205x", Tracciati.TitolarePagamento.Contribuente)
        delega.SetGestioneInvioAttestazionePagamento("rssmra80a01f205x", "03069", "01600", "cli1", Tracciati.DestinatarioStampa.TitolareContoCorrenteDiAddebito, "Caffè")
        flusso.AddDelega(delega)
        flusso.ScriviFile(percorso)

        Dim righe = File.ReadAllLines(percorso)
        ' The length is read before the delete. ReadAllLines strips line ends, so the expected
        ' size adds a newline per line: with CRLF, each line takes 122 bytes.
        Dim byteScritti = New FileInfo(percorso).Length
        File.Delete(percorso)
        ' Each record takes 120 bytes and its line end, accented letters one byte each.
        Assert.Equal(righe.Length * (120 + Environment.NewLine.Length), byteScritti)
    End Sub

    <Fact>
    Public Sub F24_SettimoTributo_RifiutatoEContribuenteConNomeERagioneSociale_Rifiutato()
        Dim flusso As New ServiziF24Telematico.FlussoF24()
        flusso.SetRecordTesta("MITT1", "AE", Date.Today, "X", "R", "MITT1")
        Dim delega = flusso.IstanziaNuovaDelega()
        ' Giving both a company name and a surname and first name throws ValidationException. The
        ' same call with only the company name then succeeds.
        Assert.Throws(Of ComponentModel.DataAnnotations.ValidationException)(
            Sub() delega.SetDatiContribuente("01234567890", "Rossi Srl", "Rossi", "Mario", "", "", "", Nothing, 1))
        delega.SetDatiContribuente("01234567890", "Rossi Srl", "", "", "", "", "", Nothing, 1)
        ' Six Erario taxes are accepted. The Integer i widens to the Decimal debit, so the amounts
        ' run from 1 to 6.
        For i = 1 To 6
            delega.AddErario(Tracciati.TributoSezioneErario.IVA_Mensile_Marzo, "2026", i, 0D, "", "")
        Next
        ' The seventh AddErario throws, so one disposition holds at most six Erario taxes.
        Assert.Throws(Of ComponentModel.DataAnnotations.ValidationException)(
            Sub() delega.AddErario(Tracciati.TributoSezioneErario.IVA_Mensile_Marzo, "2026", 7D, 0D, "", ""))
    End Sub

    <Fact>
    Public Sub RiBa_EffettoRifiutatoEdEffettoSenzaSportello_NumeratiSenzaBuchi()
        ' A fresh random folder is used because Salva picks the file name itself. The output is
        ' then found as the folder's single file.
        Dim cartella = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(cartella)
        Dim riba As New ServiziCBIDisposizioniIncassoRiBa()
        riba.InizializzaDistinta(1, "A1B2C", 3069, 1600, "000012345678", "Azienda Spa", "Via Roma 1", "20100", "Milano", "01234567890")
        ' A zero amount is rejected with ApplicationException, and the payment is not added.
        Assert.Throws(Of ApplicationException)(
            Sub() riba.AggiungiEffetto(New Date(2026, 3, 31), 0D, 5428, 11101, "C001", False, "EUR", "Cliente Srl", "09876543210", "Via Po 2", 10100, "Torino TO", "", "Fattura 12"))
        ' The bank branch description is optional.
        riba.AggiungiEffetto(New Date(2026, 3, 31), 150D, 5428, 11101, "C001", False, "EUR", "Cliente Srl", "09876543210", "Via Po 2", 10100, "Torino TO", Nothing, "Fattura 12")
        riba.Salva(cartella, False)

        Dim righe = File.ReadAllLines(Directory.GetFiles(cartella).Single())
        Directory.Delete(cartella, True)
        ' Header, the payment's seven records, trailer.
        Assert.Equal(9, righe.Length)
        ' Header and trailer both carry the code A1B2C and the 3069 given to InizializzaDistinta,
        ' zero-padded to 03069.
        Assert.Equal(" IBA1B2C03069", righe(0).Substring(0, 13))
        Assert.Equal(" EFA1B2C03069", righe(8).Substring(0, 13))
        ' The first payment record starts with 14 and the progressive number 0000001. The rejected
        ' payment took no number, so the numbering has no gap.
        Assert.Equal(" 140000001", righe(1).Substring(0, 10))
        ' One disposition in the trailer.
        Assert.Equal("0000001", righe(8).Substring(45, 7))
    End Sub

    <Fact>
    Public Sub RiBa_EffettoDi25Milioni_ImportoETotaleInCentesimi()
        Dim cartella = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(cartella)
        Dim riba As New ServiziCBIDisposizioniIncassoRiBa()
        riba.InizializzaDistinta(1, "A1B2C", 3069, 1600, "000012345678", "Azienda Spa", "Via Roma 1", "20100", "Milano", "01234567890")
        ' 25,000,000.00 is 2,500,000,000 cents, which is above Int32.MaxValue (2,147,483,647). The
        ' checks show that the amount survives without 32-bit overflow.
        riba.AggiungiEffetto(New Date(2026, 3, 31), 25000000D, 5428, 11101, "C001", False, "EUR", "Cliente Srl", "09876543210", "Via Po 2", 10100, "Torino TO", "", "Fattura 12")
        riba.Salva(cartella, False)

        Dim righe = File.ReadAllLines(Directory.GetFiles(cartella).Single())
        Directory.Delete(cartella, True)
        ' The payment record holds the amount in 13 digits from offset 33. The trailer holds the
        ' total in 15 digits from offset 52.
        Assert.Equal("0002500000000", righe(1).Substring(33, 13))
        Assert.Equal("000002500000000", righe(8).Substring(52, 15))
    End Sub

    <Fact>
    Public Sub Sepa_DueBonifici_ScriveIntestazioneEmittenteETrasferimenti()
        Dim percorso = Path.GetTempFileName()
        Dim sepa As New ServiziCBIPaymentRequest()
        ' The transaction count "2" and the control sum 125.5 match the two transfers added below
        ' (100 + 25.5). TRF is accepted as the payment method, unlike XXX in the next test.
        sepa.AddHeader("SEPAPR-1", New Date(2026, 3, 1, 9, 30, 0), "2", 125.5D, "Azienda Spa", "SEPAPR-1", "TRF", True, "SEPA",
                       New Date(2026, 3, 5), "Azienda Spa", "IT", "Via Roma 1", "", "01234567890", "ADE", "IT60X0542811101000000123456", "BPMOIT22", "05428", "SLEV")
        ' The issuer's tax code becomes the only Othr/Id inside the group header.
        sepa.AddEmittente("01234567890", "ADE")
        sepa.AddCreditTransfer("1", "1", "SUPP", "EUR", 100D, "Fornitore Uno", "IT", "Via Po 2", "10100 Torino", "09876543210", "ADE", "IT02A0301503200000003517230", {"Fattura 12"})
        ' The second creditor has empty address lines and Nothing as its last identifier type, so
        ' no AdrLine is written for it.
        sepa.AddCreditTransfer("2", "2", "SUPP", "EUR", 25.5D, "Fornitore Due", "DE", "", "", "DE1", Nothing, "DE89370400440532013000", {"Fattura 7"})
        sepa.SaveToXml(percorso)

        Dim xml = XDocument.Load(percorso)
        File.Delete(percorso)
        ' Every element is in this namespace, so each lookup prefixes ns. Without the prefix,
        ' Element returns Nothing.
        Dim ns As XNamespace = "urn:CBI:xsd:CBIPaymentRequest.00.04.01"
        Dim hdr = xml.Root.Element(ns + "GrpHdr")
        Assert.Equal("CBIPaymentRequest", xml.Root.Name.LocalName)
        Assert.Equal("2", hdr.Element(ns + "NbOfTxs").Value)
        ' Decimals are written with a dot and no trailing zeros: 125.5 and 100, not 125.50 and
        ' 100.00.
        Assert.Equal("125.5", hdr.Element(ns + "CtrlSum").Value)
        Assert.Equal("01234567890", hdr.Descendants(ns + "Othr").Single().Element(ns + "Id").Value)
        Dim pmtInf = xml.Root.Element(ns + "PmtInf")
        Assert.Equal("TRF", pmtInf.Element(ns + "PmtMtd").Value)
        ' The requested execution date is written as year-month-day, with no time.
        Assert.Equal("2026-03-05", pmtInf.Element(ns + "ReqdExctnDt").Element(ns + "Dt").Value)
        Assert.Equal("IT60X0542811101000000123456", pmtInf.Element(ns + "DbtrAcct").Descendants(ns + "IBAN").Single().Value)
        Dim bonifici = pmtInf.Elements(ns + "CdtTrfTxInf").ToList()
        Assert.Equal(2, bonifici.Count)
        Assert.Equal("100", bonifici(0).Descendants(ns + "InstdAmt").Single().Value)
        Assert.Equal("EUR", bonifici(1).Descendants(ns + "InstdAmt").Single().Attribute("Ccy").Value)
        Assert.Equal("DE89370400440532013000", bonifici(1).Element(ns + "CdtrAcct").Descendants(ns + "IBAN").Single().Value)
        Assert.Equal("Fattura 7", bonifici(1).Descendants(ns + "Ustrd").Single().Value)
        ' Only the address lines given are written.
        Assert.Empty(bonifici(1).Descendants(ns + "AdrLine"))
    End Sub

    <Fact>
    Public Sub Sepa_MetodoDiPagamentoSconosciuto_Rifiutato()
        Dim sepa As New ServiziCBIPaymentRequest()
        ' An unknown payment method fails inside AddHeader itself, and the exception message names
        ' the PmtMtd field.
        Dim ex = Assert.Throws(Of ApplicationException)(
            Sub() sepa.AddHeader("M", Date.Now, "1", 1D, "A", "P", "XXX", False, "SEPA", Date.Today, "A", "IT", "", "", "1", "ADE", "IT", "", "", "SLEV"))
        Assert.Contains("PmtMtd", ex.Message)
    End Sub

End Class
