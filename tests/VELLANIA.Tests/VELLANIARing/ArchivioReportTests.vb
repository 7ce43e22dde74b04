Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports VELLANIA.Common.DAL
Imports Xunit

''' <summary>
''' The attachments archive and the extras on the client's reports, run as the client runs
''' them: the client's forms are opened by the session script and the catchers CatchEvents attaches at their load act on
''' them; the reports' rows come from the company database.
''' </summary>
<Collection("Azienda")>
Public Class ArchivioReportTests
    Implements IDisposable

    ''' <summary>
    ''' On an A/P invoice the user adds an attachment (refused while the description is missing), then a second one from
    ''' the attachments list: each file is copied into the archive folder as ObjType_DocEntry_DocProg and recorded; the list
    ''' shows both.
    ''' </summary>
    <Fact>
    Public Sub Allegati_FatturaFornitore_CopiatiInArchivioEElencati()
        Dim archivio = Prepara()
        Dim originale = PdfLargo(Path.Combine(Path.GetDirectoryName(archivio), "originale.pdf"), 100)
        Dim catcher As New Ring.CatchEvents()
        Try
            Dim uscita = Sessione("form 141", "menu 1281", "set 141 8 101", "press 141 1", "rclick 141", "menu mnuBRABENEX_ArchNuovoAll",
                                  "set @last txtFile " & originale, "press @last cmdOK")
            Contiene("Inserire la descrizione dell'allegato.", uscita)
            Assert.Equal(0, Conta("SELECT COUNT(*) FROM [@BRABENEX_DOCARCALL]"))

            Sessione("set @last txtDescriz Fattura originale", "press @last cmdOK")
            uscita = Sessione("rclick 141", "menu mnuBRABENEX_ArchGeAll", "press @last cmdNuovo", "set @last txtDescriz Trasporto",
                              "set @last cboAttribu DDT", "set @last txtFile " & originale, "press @last cmdOK", "dump BRABENEX_DocumentiAllegati")

            Dim primo = Path.Combine(archivio, "18_1_1.pdf"), secondo = Path.Combine(archivio, "18_1_2.pdf")
            Contiene("0 Fattura originale | " & primo & " | 1 | FAT", uscita)
            Contiene("1 Trasporto | " & secondo & " | 2 | DDT", uscita)
            Assert.Equal(File.ReadAllBytes(originale), File.ReadAllBytes(primo))
            Assert.True(File.Exists(secondo))
            Assert.Equal(2, Conta("SELECT COUNT(*) FROM [@BRABENEX_DOCARCALL] WHERE U_ObjType = '18' AND U_DocEntry = 1"))
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' After a document is added the user is asked whether to archive it only when the setting asks for it; a journal
    ''' entry is never asked (CatchArcPrimaNota).
    ''' </summary>
    <Theory>
    <InlineData("S", "141", True)>
    <InlineData("N", "141", False)>
    <InlineData("S", "392", False)>
    Public Sub Allegati_DomandaDopoAggiunta_SoloSeImpostata(impostazione As String, tipoForm As String, domanda As Boolean)
        Prepara()
        Azienda.Esegui($"UPDATE [@BRABENEX_RINGPARAMS] SET U_ValoreStringa = '{impostazione}' WHERE Code = 'DOABRIAR'")
        Ring.Servizi.Context.LoadRingParams()
        Dim catcher As New Ring.CatchEvents()
        Try
            Dim uscita = Sessione("form " & tipoForm, "press " & tipoForm & " 1")
            Contiene("FormDataEvent et_FORM_DATA_ADD", uscita)
            Assert.Equal(domanda, uscita.Contains("Si desidera archiviare il documento ?"))
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' "Salva allegati con nome" on the purchase analysis merges, in the report's order, the PDF attachments of the
    ''' chosen attribute into the file the user names (an attachment that is no PDF, or whose file is gone, is left out);
    ''' "Documenti senza allegato" lists the documents lacking the chosen attribute.
    ''' </summary>
    <Fact>
    Public Sub SalvaAllegati_AnalisiAcquisti_PdfUnitoDegliAllegatiScelti()
        Dim archivio = Prepara()
        Allegati(archivio)
        Dim unito = Path.Combine(Path.GetDirectoryName(archivio), "unito.pdf")
        Dim catcher As New Ring.CatchEvents()
        Try
            Sessione("form 20251", "rclick 20251", "menu mnuBRABENEX_ArchSalvaAll", "set @last grdElenco/Sel/0 Y", "file " & unito, "press @last cmdOk")
            Assert.Equal({100.0, 300.0}, Larghezze(unito))

            Dim uscita = Sessione("rclick 20251", "menu mnuBRABENEX_ArchDocNoAll", "set @last grdElenco/Sel/1 Y", "press @last cmdOk", "answer 1", "dump @last")
            Contiene("ogni documento sarà privo di ognuno dei seguenti allegati:" & vbLf & "Documento di trasporto.", uscita)
            Contiene("0 18 | Fattura da fornitore | 2 | 102 | 20250312 | F002 | Fornitore Due", uscita)
            Assert.DoesNotContain("| 101 |", uscita)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' Each report's archive tools read the documents from its own columns: the general ledger (501, its journal lines) and the VAT
    ''' report (47, its VAT lines, heading rows left out) find 102 once (501 has three lines of it), not 101, without a DDT.
    ''' </summary>
    <Theory>
    <InlineData("501")>
    <InlineData("47")>
    Public Sub DocumentiSenzaAllegato_OgniReport_LeggeLeSueColonne(tipoForm As String)
        Dim archivio = Prepara()
        Allegati(archivio)
        Dim catcher As New Ring.CatchEvents()
        Try
            Dim uscita = Sessione("form " & tipoForm, "rclick " & tipoForm, "menu mnuBRABENEX_ArchDocNoAll", "set @last grdElenco/Sel/1 Y",
                                  "press @last cmdOk", "answer 1", "dump @last")
            Assert.Single(uscita.Split(CChar(vbLf)).Where(Function(r) r.Contains(" 18 | Fattura da fornitore | 2 | 102 | 20250312 | F002 | Fornitore Due")))
            Assert.DoesNotContain("| 101 |", uscita)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' The VAT report of linked documents takes the VAT lines of the report (not its heading rows), parses their amounts
    ''' in the local currency and adds each document's linked document.
    ''' </summary>
    <Fact>
    Public Sub ReportIvaDocumentiCollegati_RigheIvaConIlDocumentoCollegato()
        Prepara()
        Azienda.Esegui("INSERT INTO [@BRABENEX_DOCLINK] VALUES ('00000001', '00000001', '18', 1, 2)")
        Dim catcher As New Ring.CatchEvents()
        Try
            Dim uscita = Sessione("form 47", "rclick 47", "menu mnuBRABENEX_DocLinkReportIva", "dump @last")
            Contiene("0 18 | 1 | 10/03/2025 | FF 101 | A/15 | 08/03/2025 | Fornitore Uno | EUR | 100 | 22 | 22 | IVA acquisti 22% | 18 | 2 | FF 102 | 20250312 | Fornitore Due", uscita)
            Contiene("1 18 | 2 | 12/03/2025 | FF 102 | B/7-ORDINE-2025-000123 | 11/03/2025 | Fornitore Due | EUR | 200 | 44 | 22 | IVA acquisti 22% | 18 | 1 | FF 101 | 20250310 | Fornitore Uno", uscita)
            Assert.DoesNotContain(vbLf & "      2 ", uscita)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>In the VAT report of linked documents the link arrow of a journal entry's row (after the two invoices) opens the journal entry, not an invoice.</summary>
    <Fact>
    Public Sub ReportIvaDocumentiCollegati_LinkApreIlTipoDellaRiga()
        Prepara()
        Azienda.Esegui("INSERT INTO OJDT (TransId, Number, TransType, RefDate, TaxDate) VALUES (9, 9, '30', 20250315, 20250315)")
        Azienda.Esegui("INSERT INTO JDT1 (TransId, Line_ID, Account, ShortName, Debit, Credit, VatGroup, VatLine, BaseSum) VALUES (9, 0, '28000', '28000', 11, 0, 'A22', 'Y', 50)")
        Dim catcher As New Ring.CatchEvents()
        Try
            Sessione("form 47", "rclick 47", "menu mnuBRABENEX_DocLinkReportIva", "press @last grdDoc/ObjId/2")
            Assert.Equal("392", Common.AddOn.sboApp.Forms.ActiveForm.TypeEx)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' The additional filters keep the documents posted to the chosen account groups, and those whose payment is (not)
    ''' blocked or whose entry is (not) CONAI; the other rows leave the report.
    ''' </summary>
    <Theory>
    <InlineData("set @last grdRaggr/Sel/0 Y", "101")>
    <InlineData("press @last optSoloBlo", "101")>
    <InlineData("press @last optConaiSi", "102")>
    Public Sub FiltriAggiuntivi_TengonoIDocumentiScelti(filtro As String, resta As String)
        Prepara()
        Dim catcher As New Ring.CatchEvents()
        Try
            Dim uscita = Sessione("form 20251", "rclick 20251", "menu mnuBRABENEX_FiltriAggiunt", filtro, "press @last cmdOk", "dump 20251")
            Dim tolta = If(resta = "101", "102", "101")
            Contiene("| " & resta & " | 18 |", uscita)
            Assert.DoesNotContain("| " & tolta & " | 18 |", uscita)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>"Sblocca pagamento" on a row of an invoice whose payment is blocked unblocks it; a second time says so.</summary>
    <Fact>
    Public Sub SbloccaPagamento_FatturaBloccata_Sbloccata()
        Prepara()
        Dim catcher As New Ring.CatchEvents()
        Try
            Sessione("form 20251", "select 20251 3 1", "rclick 20251 3/0/1", "menu mnuBRABENEX_SbloccaPagamento")
            Assert.Equal("N", Valore("SELECT PayBlock FROM OPCH WHERE DocEntry = 1"))
            Dim uscita = Sessione("select 20251 3 1", "rclick 20251 3/0/1", "menu mnuBRABENEX_SbloccaPagamento")
            Contiene("Il pagamento risulta già sbloccato.", uscita)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' A user restricted to the SERV accounts sees in the purchase analysis only the invoices posted to them; a
    ''' superuser, restricted the same way, sees all.
    ''' </summary>
    <Theory>
    <InlineData("utente", 2, False)>
    <InlineData("manager", 1, True)>
    Public Sub RestrizioneRaggruppamentoConti_SoloIDocumentiConsentiti(utente As String, id As Integer, tutti As Boolean)
        Prepara(utente)
        Azienda.Esegui($"UPDATE OUSR SET U_BRABENEX_ARaggConti = 'Y' WHERE USERID = {id}")
        Azienda.Esegui($"INSERT INTO [@BRABENEX_USRRAGPCON] VALUES ('00000001', '00000001', {id}, 'SERV')")
        Avvio.Passo("LoadBpAuthorizationDatas")
        Dim catcher As New Ring.CatchEvents()
        Try
            Dim uscita = Sessione("form 20251", "dump 20251")
            Contiene("| 102 | 18 |", uscita)
            Assert.Equal(tutti, uscita.Contains("| 101 | 18 |"))
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' From the sales analysis, one mail for each customer with summary addresses (to a mail server on this machine,
    ''' named by the settings): the HTML summary of its documents, their invoice attachments merged into one PDF, the
    ''' settings' blind copy; a BP activity lists the documents. A customer with no address gets nothing. A press of OK asks
    ''' once for confirmation; "No" sends nothing.
    ''' </summary>
    <Fact>
    Public Sub RiepilogoFatturato_UnaMailPerCliente_ConAttivita()
        Dim archivio = Prepara()
        Using posta As New PostaLocale()
            Vendite(archivio, posta.Porta)
            Dim catcher As New Ring.CatchEvents()
            Try
                Dim uscita = Sessione("form 20233", "rclick 20233", "menu mnuBRABENEX_RiepFatt", "press @last cmdOK", "answer 2")
                Assert.Equal(1, uscita.Split({"Confermi l'invio delle e-mail?"}, StringSplitOptions.None).Length - 1)
                Contiene("Operazione terminata.", Sessione("press @last cmdOK", "answer 1"))
            Finally
                Avvio.Stacca(catcher)
            End Try

            Dim mail = Assert.Single(posta.Messaggi)
            Assert.Contains("RCPT TO:<amministrazione@cliente1.test>", mail)
            Assert.Contains("RCPT TO:<acquisti@cliente1.test>", mail)
            Assert.Contains("RCPT TO:<archivio@azienda.test>", mail)
            Assert.Contains("Subject: Riepilogo fatturato", mail)
            Assert.Contains("<td>Invoice</td><td align='right'>201</td><td>03/03/2025</td><td>EUR</td><td align='right'>500</td><td align='right'>110</td><td align='right'>610</td>", mail)
            Assert.Contains("<td>Credit note</td><td align='right'>301</td>", mail)
            Assert.DoesNotContain(">203<", mail)
            Dim base64 = mail.Substring(mail.IndexOf("content-disposition: attachment", StringComparison.OrdinalIgnoreCase))
            base64 = base64.Substring(base64.IndexOf(vbCrLf & vbCrLf) + 4)
            base64 = base64.Substring(0, base64.IndexOf("--"))
            Dim allegato = Path.Combine(Path.GetDirectoryName(archivio), "allegato.pdf")
            File.WriteAllBytes(allegato, Convert.FromBase64String(base64))
            Assert.Equal({100.0, 200.0, 300.0}, Larghezze(allegato))
        End Using
        Assert.Equal("C001", Valore("SELECT CardCode FROM OCLG"))
        Assert.Equal("Invio riepilogo fatturato per i documenti: " & vbCrLf & "Fattura numero 201 del 03.03.2025" & vbCrLf &
                     "Fattura numero 202 del 17.03.2025" & vbCrLf & "Nota di credito numero 301 del 25.03.2025" & vbCrLf, Valore("SELECT Notes FROM OCLG"))
    End Sub

    ''' <summary>Without an e-mail address of the user who sends, no sales summary is sent and no activity is recorded.</summary>
    <Fact>
    Public Sub RiepilogoFatturato_UtenteSenzaEmail_NienteInviato()
        Dim archivio = Prepara()
        Using posta As New PostaLocale()
            Vendite(archivio, posta.Porta)
            Azienda.Esegui("UPDATE OUSR SET E_Mail = NULL")
            Dim catcher As New Ring.CatchEvents()
            Try
                Dim uscita = Sessione("form 20233", "rclick 20233", "menu mnuBRABENEX_RiepFatt", "press @last cmdOK", "answer 1")
                Contiene("Nessun idirizzo e-mail impostato per l'utente corrente.", uscita)
            Finally
                Avvio.Stacca(catcher)
            End Try
            Assert.Empty(posta.Messaggi)
        End Using
        Assert.Equal(0, Conta("SELECT COUNT(*) FROM OCLG"))
    End Sub

    ''' <summary>
    ''' The custom export of the balance sheet writes a CSV of its account rows (not the headings): the account marked
    ''' by its group (A assets, P liabilities), its name, the current and previous year's balance as numbers.
    ''' </summary>
    <Fact>
    Public Sub EsportazionePersonalizzata_StatoPatrimoniale_Csv()
        Prepara()
        Dim catcher As New Ring.CatchEvents()
        Try
            Sessione("form 164", "menu 7169", "answer 2")
        Finally
            Avvio.Stacca(catcher)
        End Try
        Assert.Equal({"Tipo;Conto;Descrizione conto;Esercizio corrente;Esercizio precedente;", "Y;A10000;Banca;-50.00;-50.00;",
                      "Y;P26000;Debiti verso fornitori;-316.00;50.00;", "Y;A28000;IVA a credito;66.00;0.00;"}, Csv("Stato patrimoniale_*.csv"))
    End Sub

    ''' <summary>
    ''' The trial balance gets the custom exports only when opened as the annual report (its criteria form 166):
    ''' the first leaves out the business partners, the second lists them after their control account with their country.
    ''' </summary>
    <Fact>
    Public Sub EsportazionePersonalizzata_BilancioDiVerifica_SoloAnnuale()
        Prepara()
        Azienda.Esegui("INSERT INTO OCRY (Code, Name) VALUES ('IT', 'Italia')")
        Dim catcher As New Ring.CatchEvents()
        Try
            Dim uscita = Sessione("form 166", "form 167", "menu 7169", "close 167")
            Assert.DoesNotContain("Selezionare il tipo di esportazione", uscita)

            Sessione("press 166 78", "form 167", "menu 7169", "answer 2", "answer 1")
            Assert.Equal({"Tipo;Conto;Descrizione conto;Saldo;", "Y;A10000;Banca;-50.00;", "Y;P26000;Debiti verso fornitori;-316.00;",
                          "Y;A28000;IVA a credito;66.00;", "Y;C40100;Acquisti merci;100.00;", "Y;C40200;Consulenze;200.00;"}, Csv("Bilancio di verifica_*.csv"))
            Sessione("menu 7169", "answer 2", "answer 2")
            Assert.Equal({"Tipo;Conto Co.Ge./Codice BP;Nome;Nazione BP;Dare (EUR);Avere (EUR);Saldo (EUR);Saldo (SC)",
                          "Y;A10000;Banca;;0.00;50.00;-50.00;-50.00 EUR", "Y;P26000;Debiti verso fornitori;;50.00;366.00;-316.00;-316.00 EUR",
                          "Y;F001;Fornitore Uno;Italia;50.00;122.00;-72.00;-72.00 EUR", "Y;F002;Fornitore Due;Italia;0.00;244.00;-244.00;-244.00 EUR",
                          "Y;A28000;IVA a credito;;66.00;0.00;66.00;66.00 EUR", "Y;C40100;Acquisti merci;;100.00;0.00;100.00;100.00 EUR",
                          "Y;C40200;Consulenze;;200.00;0.00;200.00;200.00 EUR"}, Csv("Bilancio di verifica_*.csv"))
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>In the trial balance's second custom export a business partner with no country has an empty country.</summary>
    <Fact>
    Public Sub EsportazionePersonalizzata_BilancioDiVerifica_BpSenzaNazione()
        Prepara()
        Azienda.Esegui("INSERT INTO OCRY (Code, Name) VALUES ('IT', 'Italia')")
        Azienda.Esegui("UPDATE OCRD SET Country = NULL WHERE CardCode = 'F002'")
        Dim catcher As New Ring.CatchEvents()
        Try
            Sessione("form 166", "press 166 78", "form 167", "menu 7169", "answer 2", "answer 2")
            Assert.Contains("Y;F002;Fornitore Due;;0.00;244.00;-244.00;-244.00 EUR", Csv("Bilancio di verifica_*.csv"))
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' The exchange rate differences CSV has a line for each revalued item: the origin document, the balances, the rate
    ''' applied, the adjusted balance (foreign balance x rate) and the difference; an entry of no document, or not found, says so.
    ''' </summary>
    <Fact>
    Public Sub DifferenzeCambi_Csv()
        Prepara()
        Azienda.Esegui("INSERT INTO RTM1 (AbsEntry, LineNum, TransId, Balance, FrnBlnc, RevalRate, Delta) VALUES (1, 0, 11, -122, -130, 0.95, 1.5), (1, 1, 7, 50, 0, 1, 0), (1, 2, 99, 10, 10, 1, 0)")
        Dim catcher As New Ring.CatchEvents()
        Try
            Sessione("form 373", "menu 7169", "answer 2")
        Finally
            Avvio.Stacca(catcher)
        End Try
        Assert.Equal({"Differenze Cambi;", "Tipo doc.;Nr. doc.;Data doc.;Cod. BP;Ragione sociale;Saldo;Saldo (DE);Divisa;Aliquota;Saldo adeguato;Differenza;",
                      "Fattura in entrata;101;10/03/2025;F001;Fornitore Uno;-122;-130;EUR;0.95;-123.5;1.5", "Documento di origine non gestito: ttJournalEntry;",
                      "Prima nota non trovata !! (99);"}, Csv("DifferenzeCambi_*.csv"))
    End Sub

    ''' <summary>
    ''' The documents the user leaves out of the VAT transactions communication are stored as excludable (not before:
    ''' deselecting refuses while changes are unsaved); on the next report "deselect" leaves them out again, and the formal
    ''' checks look only at the business partners of the documents included.
    ''' </summary>
    <Fact>
    Public Sub ComunicazioneOperazioniIva_EscludibiliMemorizzatiEControlli()
        Prepara()
        Azienda.Esegui("INSERT INTO OCRD (CardCode, CardName, CardType, CmpPrivate, LicTradNum, AddID, Address, City, ZipCode, Country) VALUES ('C002', 'Cliente Due', 'C', 'I', '', '', 'Via Roma 4', 'Roma', '00100', 'IT')")
        Azienda.Esegui("INSERT INTO OINV (DocEntry, DocNum, ObjType, CardCode, CardName, DocDate, DocTotal, VatSum) VALUES (1, 203, '13', 'C002', 'Cliente Due', 20250320, 122, 22)")
        Dim catcher As New Ring.CatchEvents()
        Try
            Dim uscita = Sessione("form 254000029", "set 254000029 2540000003/2540000031/3 N", "rclick 254000029", "menu mnuBRABENEX_RptOperazIvaDeselDocEsc")
            Contiene("Esistono documenti con escludibilità non memorizzata", uscita)
            Sessione("rclick 254000029", "menu mnuBRABENEX_RptOperazIvaMemFlgEsclu", "close 254000029")
            Assert.Equal("Y", Valore("SELECT U_BRABENEX_ESCLSPESOM FROM OPCH WHERE DocEntry = 2"))
            Assert.Equal("", Valore("SELECT COALESCE(U_BRABENEX_ESCLSPESOM, '') FROM OPCH WHERE DocEntry = 1"))

            uscita = Sessione("form 254000029", "rclick 254000029", "menu mnuBRABENEX_RptOperazIvaDeselDocEsc", "dump 254000029",
                              "rclick 254000029", "menu mnuBRABENEX_RptOperazIvaControForma", "dump @last")
            Contiene("3  | N | F002 | Fornitore Due", uscita)
            Contiene("2 anomalie rilevate:", uscita)
            Contiene("C002 | C002 - Cliente Due |  | 0 |  | 0 |  | Codice fiscale non compilato per BP categoria privato", uscita)
            Contiene("F001 | F001 - Fornitore Uno |  | 0 |  | 0 |  | Lunghezza partita IVA '11111111111' errata per BP categoria società", uscita)
            Assert.DoesNotContain("F002 | F002", uscita)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ' ---- the company of these tests ----

    ''' <summary>
    ''' A new company started as the add-on starts (its context, DB upgrade, user and event filters), with two A/P invoices and their entries (101 of F001: goods, 100 + 22,
    ''' payment blocked; 102 of F002: services, 200 + 44, CONAI), a manual entry of 2024 (bank 50 to F001), the attachment
    ''' attributes FAT and DDT and the archive folder, which it returns.
    ''' </summary>
    Private Function Prepara(Optional utente As String = "manager") As String
        _inizio = Date.UtcNow.AddSeconds(-1)
        Avvio.NuovaAzienda(utente)
        Avvio.Passo("CaricaContext")
        Avvio.AggiornaDb()
        _cartella = Path.Combine(Path.GetTempPath(), "ring13_" & Guid.NewGuid().ToString("N"))
        Dim archivio = Path.Combine(_cartella, "archivio")
        Directory.CreateDirectory(archivio)
        For Each istruzione In {
            "INSERT INTO OCRD (CardCode, CardName, CardType, CmpPrivate, LicTradNum, AddID, Address, City, ZipCode, Country) VALUES ('F001', 'Fornitore Uno', 'S', 'C', '11111111111', '', 'Via Milano 1', 'Milano', '20100', 'IT'), ('F002', 'Fornitore Due', 'S', 'C', 'IT22222222222', '', 'Via Torino 2', 'Torino', '10100', 'IT')",
            "INSERT INTO [@BRABENEX_RAGPIANOCON] (Code, Name) VALUES ('MERCI', 'Acquisti di merci'), ('SERV', 'Servizi')",
            "INSERT INTO OACT (AcctCode, AcctName, GroupMask, U_BRABENEX_RAGGRUPPA) VALUES ('10000', 'Banca', 1, NULL), ('26000', 'Debiti verso fornitori', 2, NULL), ('28000', 'IVA a credito', 1, NULL), ('40100', 'Acquisti merci', 5, 'MERCI'), ('40200', 'Consulenze', 5, 'SERV')",
            "INSERT INTO OVTG (Code, Name, Rate, Category) VALUES ('A22', 'IVA acquisti 22%', 22, 'I')",
            "INSERT INTO OPCH (DocEntry, DocNum, ObjType, CardCode, CardName, NumAtCard, DocDate, TaxDate, DocCur, DocTotal, VatSum, PayBlock, TransId) VALUES (1, 101, '18', 'F001', 'Fornitore Uno', 'A/15', 20250310, 20250308, 'EUR', 122, 22, 'Y', 11), (2, 102, '18', 'F002', 'Fornitore Due', 'B/7-ORDINE-2025-000123', 20250312, 20250311, 'EUR', 244, 44, 'N', 12)",
            "INSERT INTO PCH1 (DocEntry, LineNum, ObjType, AcctCode, LineTotal) VALUES (1, 0, '18', '40100', 100), (2, 0, '18', '40200', 200)",
            "INSERT INTO OJDT (TransId, Number, TransType, CreatedBy, RefDate, TaxDate) VALUES (11, 11, '18', 1, 20250310, 20250308), (12, 12, '18', 2, 20250312, 20250311), (7, 7, '30', 7, 20241215, 20241215)",
            "INSERT INTO JDT1 (TransId, Line_ID, Account, ShortName, Debit, Credit, VatGroup, VatLine, BaseSum, U_BRABENEX_CONAI) VALUES (11, 0, '40100', '40100', 100, 0, 'A22', 'N', NULL, 'N'), (11, 1, '28000', '28000', 22, 0, 'A22', 'Y', 100, 'N'), (11, 2, '26000', 'F001', 0, 122, NULL, 'N', NULL, 'N'), (12, 0, '40200', '40200', 200, 0, 'A22', 'N', NULL, 'Y'), (12, 1, '28000', '28000', 44, 0, 'A22', 'Y', 200, 'Y'), (12, 2, '26000', 'F002', 0, 244, NULL, 'N', NULL, 'Y'), (7, 0, '10000', '10000', 0, 50, NULL, 'N', NULL, 'N'), (7, 1, '26000', 'F001', 50, 0, NULL, 'N', NULL, 'N')",
            "INSERT INTO [@BRABENEX_RINGATTRALL] (Code, Name) VALUES ('FAT', 'Fattura'), ('DDT', 'Documento di trasporto')",
            $"INSERT INTO [@BRABENEX_RINGPARAMS] (Code, Name, U_ValoreStringa) VALUES ('DOARPATH', 'DOARPATH', '{archivio}'), ('DODFLATT', 'DODFLATT', 'FAT'), ('DOABRIAR', 'DOABRIAR', 'S')"}
            Azienda.Esegui(istruzione)
        Next
        Ring.Servizi.Context.LoadRingParams()
        Avvio.Passo("LoadBpAuthorizationDatas")
        Avvio.Passo("SetEventFilters")
        Return archivio
    End Function

    ''' <summary>The archive of the two invoices: 101 FAT (a page 100 wide), a FAT that is no PDF, DDT (200); 102 FAT (300), a FAT whose file is gone.</summary>
    Private Shared Sub Allegati(archivio As String)
        File.WriteAllText(Path.Combine(archivio, "18_1_2.txt"), "nota")
        Azienda.Esegui("INSERT INTO [@BRABENEX_DOCARCALL] VALUES " &
            $"('1', '1', '18', 1, 1, 'Fattura', '{PdfLargo(Path.Combine(archivio, "18_1_1.pdf"), 100)}', 'FAT'), " &
            $"('2', '2', '18', 1, 2, 'Nota', '{Path.Combine(archivio, "18_1_2.txt")}', 'FAT'), " &
            $"('3', '3', '18', 1, 3, 'DDT', '{PdfLargo(Path.Combine(archivio, "18_1_3.pdf"), 200)}', 'DDT'), " &
            $"('4', '4', '18', 2, 1, 'Fattura', '{PdfLargo(Path.Combine(archivio, "18_2_1.pdf"), 300)}', 'FAT'), " &
            $"('5', '5', '18', 2, 2, 'Fattura', '{Path.Combine(archivio, "18_2_2.pdf")}', 'FAT')")
    End Sub

    ''' <summary>
    ''' Sales for the summary mails: C001 (two addresses) invoices 201, 202 and credit note 301, whose FAT attachments are
    ''' pages 100, 200 and 300 wide; C002 (no address) invoice 203; the sender's address and the mail settings.
    ''' </summary>
    Private Shared Sub Vendite(archivio As String, porta As Integer)
        For Each istruzione In {
            "INSERT INTO OCRD (CardCode, CardName, CardType, U_BRABENEX_IRFMAIL) VALUES ('C001', 'Cliente Uno', 'C', 'amministrazione@cliente1.test;acquisti@cliente1.test'), ('C002', 'Cliente Due', 'C', '')",
            "INSERT INTO OINV (DocEntry, DocNum, ObjType, CardCode, CardName, NumAtCard, DocDate, DocCur, DocTotal, VatSum, DocTotalFC) VALUES (1, 201, '13', 'C001', 'Cliente Uno', 'ORD-1', 20250303, 'EUR', 610, 110, 0), (2, 202, '13', 'C001', 'Cliente Uno', '', 20250317, 'EUR', 244, 44, 0), (3, 203, '13', 'C002', 'Cliente Due', '', 20250320, 'EUR', 122, 22, 0)",
            "INSERT INTO ORIN (DocEntry, DocNum, ObjType, CardCode, CardName, NumAtCard, DocDate, DocCur, DocTotal, VatSum, DocTotalFC) VALUES (1, 301, '14', 'C001', 'Cliente Uno', '', 20250325, 'EUR', 61, 11, 0)",
            "INSERT INTO INV1 (DocEntry, LineNum, ObjType, LineTotal) VALUES (1, 0, '13', 500), (2, 0, '13', 200), (3, 0, '13', 100)",
            "INSERT INTO RIN1 (DocEntry, LineNum, ObjType, LineTotal) VALUES (1, 0, '14', 50)",
            "INSERT INTO [@BRABENEX_DOCARCALL] VALUES " &
                $"('1', '1', '13', 1, 1, 'F', '{PdfLargo(Path.Combine(archivio, "13_1_1.pdf"), 100)}', 'FAT'), ('2', '2', '13', 2, 1, 'F', '{PdfLargo(Path.Combine(archivio, "13_2_1.pdf"), 200)}', 'FAT'), " &
                $"('3', '3', '14', 1, 1, 'N', '{PdfLargo(Path.Combine(archivio, "14_1_1.pdf"), 300)}', 'FAT'), ('4', '4', '13', 3, 1, 'F', '{PdfLargo(Path.Combine(archivio, "13_3_1.pdf"), 400)}', 'FAT')",
            "UPDATE OUSR SET E_Mail = 'manager@azienda.test' WHERE USERID = 1",
            "INSERT INTO [@BRABENEX_RINGPARAMS] (Code, Name, U_ValoreStringa, U_ValoreIntero) VALUES ('IVFOGGMA', 'IVFOGGMA', 'Riepilogo fatturato', NULL), ('IVFCORMA', 'IVFCORMA', 'Il riepilogo delle fatture.', NULL), ('IVFCOPCO', 'IVFCOPCO', 'archivio@azienda.test', NULL), ('IVFTIPAT', 'IVFTIPAT', NULL, 1), ('IVFCOATT', 'IVFCOATT', 'FAT', NULL), ('SMTPSERV', 'SMTPSERV', '127.0.0.1', NULL), ('SMTPUTEN', 'SMTPUTEN', 'ring', NULL), ('SMTPPASS', 'SMTPPASS', 'ring', NULL)",
            $"INSERT INTO [@BRABENEX_RINGPARAMS] (Code, Name, U_ValoreIntero) VALUES ('SMTPPORT', 'SMTPPORT', {porta})"}
            Azienda.Esegui(istruzione)
        Next
        Ring.Servizi.Context.LoadRingParams()
    End Sub

    Private _cartella As String

    Public Sub Dispose() Implements IDisposable.Dispose
        If _cartella IsNot Nothing AndAlso Directory.Exists(_cartella) Then Directory.Delete(_cartella, True)
    End Sub

    ' ---- helpers ----

    ''' <summary>Plays session script lines and returns what the client printed meanwhile.</summary>
    Private Shared Function Sessione(ParamArray righe As String()) As String
        Dim prima = Azienda.Uscita.ToString().Length
        Azienda.Sessione(righe)
        Return Azienda.Uscita.ToString().Substring(prima).Replace(vbCrLf, vbLf)
    End Function

    ''' <summary>That the client printed the text (all it printed is shown when it did not).</summary>
    Private Shared Sub Contiene(testo As String, uscita As String)
        Assert.True(uscita.Contains(testo), "Not found: " & testo & vbLf & uscita)
    End Sub

    Private Shared Function Conta(sql As String) As Integer
        Return CInt(B1Helper.ExecuteQuery(sql).Fields.Item(0).Value)
    End Function

    Private Shared Function Valore(sql As String) As String
        Return CStr(B1Helper.ExecuteQuery(sql).Fields.Item(0).Value)
    End Function

    ''' <summary>A one-page PDF whose page is that many points wide (which page of a merge it is).</summary>
    Private Shared Function PdfLargo(percorso As String, larghezza As Double) As String
        Using documento As New PdfSharp.Pdf.PdfDocument()
            documento.AddPage().Width = PdfSharp.Drawing.XUnit.FromPoint(larghezza)
            documento.Save(percorso)
        End Using
        Return percorso
    End Function

    Private Shared Function Larghezze(percorso As String) As Double()
        Using documento = PdfSharp.Pdf.IO.PdfReader.Open(percorso, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            Return documento.Pages.Cast(Of PdfSharp.Pdf.PdfPage).Select(Function(p) Math.Round(p.Width.Point)).ToArray()
        End Using
    End Function

    Private Shared _inizio As Date

    ''' <summary>The lines of the CSV of that name the test wrote in the temporary folder (where the exports write), which is then deleted.</summary>
    Private Shared Function Csv(nome As String) As String()
        Dim file = Assert.Single(New DirectoryInfo(Path.GetTempPath()).GetFiles(nome).Where(Function(f) f.LastWriteTimeUtc >= _inizio))
        Dim righe = IO.File.ReadAllLines(file.FullName)
        file.Delete()
        Return righe
    End Function

    ''' <summary>
    ''' A mail server on this machine for one test (a free port of 127.0.0.1): it accepts every message and keeps its
    ''' session, envelope (MAIL, RCPT) and data, one string a message.
    ''' </summary>
    Private NotInheritable Class PostaLocale
        Implements IDisposable

        Private ReadOnly _server As New TcpListener(IPAddress.Loopback, 0)
        Public ReadOnly Messaggi As New Concurrent.ConcurrentQueue(Of String)

        Sub New()
            _server.Start()
            Dim t As New Threading.Thread(AddressOf Servi) With {.IsBackground = True}
            t.Start()
        End Sub

        ReadOnly Property Porta As Integer
            Get
                Return DirectCast(_server.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Private Sub Servi()
            Try
                Do
                    Using client = _server.AcceptTcpClient(), flusso = client.GetStream(), lettore As New StreamReader(flusso),
                          scrittore As New StreamWriter(flusso) With {.AutoFlush = True, .NewLine = vbCrLf}
                        scrittore.WriteLine("220 localhost")
                        Dim sessione As New Text.StringBuilder()
                        Dim riga = lettore.ReadLine()
                        While riga IsNot Nothing AndAlso Not riga.StartsWith("QUIT")
                            sessione.Append(riga).Append(vbCrLf)
                            If riga.StartsWith("DATA") Then
                                scrittore.WriteLine("354 end with .")
                                riga = lettore.ReadLine()
                                While riga <> "."
                                    sessione.Append(riga).Append(vbCrLf)
                                    riga = lettore.ReadLine()
                                End While
                                Messaggi.Enqueue(sessione.ToString())
                                sessione.Clear()
                            End If
                            scrittore.WriteLine("250 ok")
                            riga = lettore.ReadLine()
                        End While
                        scrittore.WriteLine("221 bye")
                    End Using
                Loop
            Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is IOException
                ' the server stopped
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _server.Stop()
        End Sub

    End Class

End Class
