Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports VELLANIA.Ring.DAL
Imports Xunit

''' <summary>
''' Ledgers and the stamped journal on a company the add-on's DB upgrade has prepared, with these
''' journal entries (accounts 1000 bank, 1100 customers, 2100 suppliers, 2900 capital, 4000 sales, 5000 purchases):
'''   1  31/12/2025 series 12  C001 debit 1000 / 2900            (opening)
'''   2  31/12/2025 series 12  2900 / F001 credit 400            (opening)
'''   3  15/01/2026 series 10  C001 debit 500 / 4000             (200 still open)
'''   4  20/01/2026 series 11  C002 debit 200 / 4000             (open)
'''   5  10/02/2026 series 10  1000 / C001 credit 300            (settled)
'''   6  12/02/2026 series 10  5000 debit 250 / F001
''' and, not yet posted, a journal voucher of 20/02/2026 (C001 debit 150 / 4000) and a draft invoice of 25/02/2026 to C001
''' for 80. The year 2026 is the financial year (period indicator 2026: series 10 and 11; 2025: series 12).
''' </summary>
<Collection("Azienda")>
Public Class MastriniGiornaleTests

    Private ReadOnly App As SAPbouiCOM.Application

    Public Sub New()
        App = Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        For Each comando In {
            "INSERT INTO OACP (AbsEntry, PeriodCat, FinancYear, Year, PeriodName, F_RefDate, T_RefDate) VALUES (1, '2026', 20260101, 2026, 'Esercizio 2026', 20260101, 20261231), (2, '2025', 20250101, 2025, 'Esercizio 2025', 20250101, 20251231)",
            "INSERT INTO OACT (AcctCode, AcctName, Postable, Levels) VALUES ('1000', 'Banca c/c', 'Y', 5), ('1100', 'Crediti v/clienti', 'Y', 5), ('2100', 'Debiti v/fornitori', 'Y', 5), ('2900', 'Capitale sociale', 'Y', 5), ('4000', 'Ricavi vendite', 'Y', 5), ('5000', 'Costi acquisti', 'Y', 5)",
            "INSERT INTO OCRD (CardCode, CardName, CardType, GroupCode) VALUES ('C001', 'Rossi Spa', 'C', 100), ('C002', 'Bianchi Srl', 'C', 100), ('F001', 'Verdi Srl', 'S', 101)",
            "INSERT INTO OPID (AbsEntry, Indicator) VALUES (1, '2025'), (2, '2026')",
            "INSERT INTO NNM1 (Series, ObjectCode, SeriesName, SeriesType, Indicator) VALUES (10, '30', 'PN-A', 'D', '2026'), (11, '30', 'PN-B', 'D', '2026'), (12, '30', 'PN-25', 'D', '2025')",
            "INSERT INTO ODRF (DocEntry, DocNum, ObjType, DocStatus, Series, DocDate, DocDueDate, TaxDate, CardCode, CardName, NumAtCard, Comments, DocTotal, DocTotalFC, U_BRABENEX_TIPOBOZZA) VALUES (1, 1, '13', 'O', 10, 20260225, 20260325, 20260225, 'C001', 'Rossi Spa', 'B-1', 'Bozza Rossi', 80, 0, 'B')",
            "INSERT INTO DRF1 (DocEntry, LineNum, ObjType, AcctCode, LineTotal, TotalFrgn) VALUES (1, 0, '13', '4000', 80, 0)"}
            Azienda.Esegui(comando)
        Next
        Registrazione(1, 20251231, 12, "C001", "1100", "2900", 1000, 1000)
        Registrazione(2, 20251231, 12, "2900", "2900", "F001", 400, 0, 400)
        Registrazione(3, 20260115, 10, "C001", "1100", "4000", 500, 200)
        Registrazione(4, 20260120, 11, "C002", "1100", "4000", 200, 200)
        Registrazione(5, 20260210, 10, "1000", "1000", "C001", 300)
        Registrazione(6, 20260212, 10, "5000", "5000", "F001", 250, 0, 250)
        Registrazione(101, 20260220, 10, "C001", "1100", "4000", 150, 0, 0, True)
        Avvio.Passo("SetEventFilters")
    End Sub

    ''' <summary>
    ''' A balanced entry of two lines: debit on the first code, credit on the second (a business partner's line posts on its
    ''' control account: 1100 customers, 2100 suppliers), with what is still open on each side. A voucher waits, open, in
    ''' batch 1 (OBTF/BTF1).
    ''' </summary>
    Private Shared Sub Registrazione(id As Integer, data As Integer, serie As Integer, dare As String, contoDare As String, avere As String, importo As Integer,
                                     Optional apertoDare As Integer = 0, Optional apertoAvere As Integer = 0, Optional provvisoria As Boolean = False)
        Dim t = If(provvisoria, "BTF", "JDT")
        Dim contoAvere = If(avere = "F001", "2100", If(avere = "C001", "1100", avere))
        Azienda.Esegui($"INSERT INTO O{t} (TransId, Number, BatchNum, BtfStatus, TransType, BaseRef, Ref2, RefDate, TaxDate, DueDate, Series, DocSeries, CreatedBy) " &
                       $"VALUES ({id}, {id}, {If(provvisoria, 1, 0)}, '{If(provvisoria, "O", "")}', '30', '{id}', 'R{id}', {data}, {data}, {data}, {serie}, {serie}, {id})")
        For Each riga In {(0, contoDare, dare, avere, importo, 0, apertoDare, 0), (1, contoAvere, avere, dare, 0, importo, 0, apertoAvere)}
            Azienda.Esegui($"INSERT INTO {t}1 (TransId, Line_ID, BatchNum, Account, ShortName, ContraAct, Debit, Credit, SYSDeb, SYSCred, FCDebit, FCCredit, BalDueDeb, BalDueCred, " &
                           $"LineMemo, RefDate, TaxDate, DueDate, TransType, SourceID, CreatedBy, BaseRef, Ref1, Ref2) VALUES ({id}, {riga.Item1}, {If(provvisoria, 1, 0)}, '{riga.Item2}', '{riga.Item3}', " &
                           $"'{riga.Item4}', {riga.Item5}, {riga.Item6}, {riga.Item5}, {riga.Item6}, 0, 0, {riga.Item7}, {riga.Item8}, 'Reg. {id}', {data}, {data}, {data}, '30', {id}, {id}, '{id}', '{id}', 'R{id}')")
        Next
    End Sub

    ''' <summary>The rows a report was given (its first table), one "code|entry|debit|credit" each, in their order.</summary>
    Private Shared Function Movimenti(rpt As ReportDocument, tabella As String) As String()
        Return rpt.Rows.DataView.Cast(Of DataRowView)().Select(Function(r) $"{r(tabella & ".ShortName")}|{r(tabella & ".TransId")}|{CDec(r(tabella & ".Debit")):0}|{CDec(r(tabella & ".Credit")):0}").ToArray()
    End Function

    ''' <summary>The plain document the report engine's stand-in exports: parameters and every table's rows.</summary>
    Private Shared Function Stampato(rpt As ReportDocument) As String
        Using s As New MemoryStream()
            rpt.ExportToStream(ExportFormatType.PortableDocFormat).CopyTo(s)
            Return Pdf.Testo(Pdf.Apri(s.ToArray()))
        End Using
    End Function

    Private Function Uscita(Optional da As Integer = 0) As String
        Return Azienda.Uscita.ToString().Substring(da)
    End Function

    Private Function Griglia(formType As String, item As String) As SAPbouiCOM.DataTable
        Dim f = App.Forms.Cast(Of SAPbouiCOM.Form).Last(Function(x) x.TypeEx = formType)
        Return DirectCast(f.Items.Item(item).Specific, SAPbouiCOM.Grid).DataTable
    End Function

    Private Shared Function Progressivi() As String()
        Return GiornaleBollatoProgressivoDM.GetAll().Select(Function(p) $"{p.Periodo} {p.Anno} pag. {p.PaginaIniziale}-{p.PaginaFinale} righe {p.RigaIniziale}-{p.RigaFinale} {p.SaldoDare:0}/{p.SaldoAvere:0}").ToArray()
    End Function

    ' ---- ledger print ----

    ''' <summary>
    ''' Business partners C001 to C002 from 01/01/2026, every series (the call the screen's Stampa makes): the report
    ''' gets each partner's movements, ordered by code, and C001's opening balance of 1000 (31/12/2025); C002 has none.
    ''' By hand, C001 runs 1000, 1500, 1200 and C002 0, 200. No end date prints as 31/12/3000.
    ''' </summary>
    <Fact>
    Public Sub MastriniContabili_BusinessPartner_MovimentiESaldiIniziali()
        Dim rpt = Ring.ServiziMastriniContabili.GetReport("C001", "C002", New Date(2026, 1, 1), Nothing, False, True, New List(Of Integer))

        Assert.Equal({"C001|3|500|0", "C001|5|0|300", "C002|4|200|0"}, Movimenti(rpt, "MastriniContabili").OrderBy(Function(r) r).ToArray())
        Dim testo = Stampato(rpt)
        Assert.Contains("Dati SaldiIniziali: 1 righe" & vbLf & "  ShortName | SaldoIniziale" & vbLf & "  C001 | 1000", testo)
        Assert.Contains("  CodiceBpContoDa: C001" & vbLf & "  CodiceBpContoA: C002" & vbLf & "  DataDa: 01/01/2026" & vbLf & "  DataA: 31/12/3000" & vbLf & "  SoloPartiteAperte: False", testo)
        Assert.Contains("  CompanyName: Azienda dimostrativa Srl", testo)
    End Sub

    ''' <summary>
    ''' The filters of the ledger print: a series chosen in the series dialog (period indicator 2026, first row ticked)
    ''' keeps only that series' movements and opening balances (C001's opening was posted in series 12, so it has none);
    ''' open items only drops the settled payment; accounts (lines on the account itself, 1000 to 5000 from 20/01/2026)
    ''' take 4000's opening of -500 from the sale of 15/01.
    ''' </summary>
    <Theory>
    <InlineData("serie", "C001", "C002", 20260101, "C001|3|500|0;C001|5|0|300", "")>
    <InlineData("aperte", "C001", "C002", 20260101, "C001|3|500|0;C002|4|200|0", "C001 | 1000")>
    <InlineData("conti", "1000", "5000", 20260120, "1000|5|300|0;4000|4|0|200;5000|6|250|0", "4000 | -500")>
    Public Sub MastriniContabili_Filtri(filtro As String, da As String, a As String, dataDa As Integer, righe As String, saldo As String)
        Dim serie As IList(Of Integer) = New List(Of Integer)
        If filtro = "serie" Then
            Dim dialogo As New Ring.frmSceltaSerieNumerazione(serie)
            AddHandler dialogo.OkPremuto, Sub(scelte, d) serie = scelte
            dialogo.Show()
            Azienda.Sessione("set @last cboIndPer 2026", "press @last grdSerie/Sel/0", "press @last 6")
            Assert.Equal({10}, serie)
        End If

        Dim rpt = Ring.ServiziMastriniContabili.GetReport(da, a, Date.ParseExact(dataDa.ToString(), "yyyyMMdd", Nothing), Nothing, filtro = "aperte", filtro <> "conti", serie)

        Assert.Equal(righe.Split(";"c), Movimenti(rpt, "MastriniContabili").OrderBy(Function(r) r).ToArray())
        Dim testo = Stampato(rpt)
        Assert.Contains("Dati SaldiIniziali: " & If(saldo = "", 0, 1) & " righe", testo)
        If saldo <> "" Then Assert.Contains(vbLf & "  " & saldo, testo)
    End Sub

    ''' <summary>
    ''' The screen asks for both codes and the start date before printing: without the end code it says so and prints nothing.
    ''' </summary>
    <Fact>
    Public Sub StampaMastriniContabili_SenzaCodiceFinale_NonStampa()
        Dim frm As New Ring.frmStampaMastriniContabili()
        frm.Show()
        Dim prima = Azienda.Uscita.ToString().Length

        Azienda.Sessione("set @last txtCodiceD C001", "set @last txtDataDa 20260101", "press @last cmdOk")

        Assert.Contains("StatusBar [smt_Error] Selezionare il codice del BP o del conto finale.", Uscita(prima))
        Assert.DoesNotContain("Operazione in corso", Uscita(prima))
        frm.Close()
    End Sub

    ' ---- the stamped journal ----

    ''' <summary>
    ''' January, then February, printed in definitive (the screen, preview as PDF, browser client). January starts at
    ''' page 1, line 1 and ends at line 4 with 700 / 700; February goes on from there: page 2, lines 5-8, totals carried to
    ''' 1250 / 1250 (the entries of 10/02 and 12/02). The report gets February's four lines and the carried figures.
    ''' </summary>
    <Fact>
    Public Sub GiornaleBollato_StampeDefinitive_Progressivi()
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RINGPARAMS"" (Code, Name, U_ValoreStringa) VALUES ('SFANTPDF', 'SFANTPDF', 'S')")
        Ring.Servizi.Context.LoadRingParams()
        SAPbouiCOM.StandIn.ClientType = SAPbouiCOM.BoClientType.ct_Browser
        Dim frm As New Ring.frmGiornaleBollatoStampa()
        Try
            frm.Show()
            Azienda.Sessione("set @last cboPeriodo M01", "set @last cboProvDef D", "press @last cmdOk")
            Dim prima = Azienda.Uscita.ToString().Length
            Azienda.Sessione("set @last cboPeriodo M02", "press @last cmdOk")

            Assert.Equal({"M01 2026 pag. 1-1 righe 1-4 700/700", "M02 2026 pag. 2-2 righe 5-8 1250/1250"}, Progressivi())
            Dim riga = Uscita(prima).Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).Single(Function(r) r.Contains("file sent to the browser: "))
            Dim testo = Pdf.Testo(Pdf.Apri(File.ReadAllBytes(riga.Substring(riga.IndexOf(": ") + 2))))
            Assert.Contains("  NomePeriodo: Febbraio" & vbLf & "  ProvDef: D" & vbLf & "  PaginaIniziale: 2" & vbLf & "  RigaIniziale: 5" & vbLf &
                            "  SaldoDareIniziale: 700" & vbLf & "  SaldoAvereIniziale: 700", testo)
            Assert.Contains("Dati GiornaleBollato: 4 righe", testo)
        Finally
            SAPbouiCOM.StandIn.ClientType = SAPbouiCOM.BoClientType.ct_Desktop
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A definitive print only follows the last one: after January, March is refused (February is missing) and January
    ''' again too; with no definitive print yet, a year before the one in the settings is refused. Choosing the period
    ''' that opens the financial year (January) ticks "reset the progressives", February does not.
    ''' </summary>
    <Theory>
    <InlineData("M03", 2026, "Non sono stati stampati i periodi precedenti.")>
    <InlineData("M01", 2026, "Il periodo selezionato è già stato stampato in definitivo.")>
    <InlineData("M12", 2025, "L'anno in stampa è antecedente all'anno dichiarato nei parametri di Ring.")>
    Public Sub GiornaleBollato_Definitivo_SoloPeriodoSuccessivo(periodo As String, anno As Integer, messaggio As String)
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RINGPARAMS"" (Code, Name, U_ValoreIntero) VALUES ('SFANNINI', 'SFANNINI', 2026)")
        Ring.Servizi.Context.LoadRingParams()
        If anno = 2026 Then GiornaleBollatoProgressivoDM.Crea(New Ring.BO.GiornaleBollatoProgressivo With {.Anno = 2026, .Periodo = "M01", .PaginaIniziale = 1, .PaginaFinale = 1, .RigaIniziale = 1, .RigaFinale = 4, .SaldoDare = 700, .SaldoAvere = 700})
        Dim frm As New Ring.frmGiornaleBollatoStampa()
        Try
            frm.Show()
            Azienda.Sessione("set @last cboPeriodo M01", "set @last cboProvDef D", "dump @last", "set @last cboPeriodo M02", "dump @last")
            Dim prima = Azienda.Uscita.ToString().Length
            Azienda.Sessione($"set @last cboAnno {anno}", $"set @last cboPeriodo {periodo}", "set @last chkAzzeraP N", "press @last cmdOk")

            Assert.Contains("StatusBar [smt_Error] " & messaggio, Uscita(prima))
            Assert.Equal(If(anno = 2026, 1, 0), Progressivi().Length)
            Dim dump = Uscita().Substring(0, prima).Split({"> dump @last"}, StringSplitOptions.None)
            Assert.Contains("chkAzzeraP check_box: checked", dump(1))
            Assert.Contains("chkAzzeraP check_box: unchecked", dump(2))
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The journal's filters (ServiziGiornaleBollato.GetReport as the screen calls it): February with series PN-A only and
    ''' account 5000 left out keeps the payment of 10/02 and the supplier's line of 12/02, whose control account is not
    ''' checked against the list; a provisional print starts at page 1, line 1.
    ''' </summary>
    <Fact>
    Public Sub GiornaleBollato_SerieEContiEsclusi()
        Dim pagina, riga As Integer
        Dim dare, avere As Decimal
        Ring.ServiziGiornaleBollato.GetDatiInizialiStampa(False, New Date(2026, 2, 1), False, pagina, riga, dare, avere)
        Dim rpt = Ring.ServiziGiornaleBollato.GetReport(Ring.Servizi.Context.Company.GetCompanyService().GetAdminInfo(), New Date(2026, 2, 1), New Date(2026, 2, 28), False, "Febbraio",
                                                        pagina, riga, dare, avere, New List(Of Integer) From {10}, New List(Of String) From {"5000"})

        Assert.Equal({"1000|5|300|0", "C001|5|0|300", "F001|6|0|250"}, Movimenti(rpt, "GiornaleBollato"))
        Assert.Contains("  ProvDef: P" & vbLf & "  PaginaIniziale: 1" & vbLf & "  RigaIniziale: 1", Stampato(rpt))
    End Sub

    ''' <summary>
    ''' The progressives screen lists each definitive print; February, the last, is edited and saved (page 3, line
    ''' 9), a last page before the first is refused, and January, followed by February, keeps its figures. Then February is
    ''' deleted from its row's context menu.
    ''' </summary>
    <Fact>
    Public Sub GiornaleBollatoProgressivi_ModificaEdElimina()
        GiornaleBollatoProgressivoDM.Crea(New Ring.BO.GiornaleBollatoProgressivo With {.Anno = 2026, .Periodo = "M01", .PaginaIniziale = 1, .PaginaFinale = 1, .RigaIniziale = 1, .RigaFinale = 4, .SaldoDare = 700, .SaldoAvere = 700})
        GiornaleBollatoProgressivoDM.Crea(New Ring.BO.GiornaleBollatoProgressivo With {.Anno = 2026, .Periodo = "M02", .PaginaIniziale = 2, .PaginaFinale = 2, .RigaIniziale = 5, .RigaFinale = 8, .SaldoDare = 1250, .SaldoAvere = 1250})
        Dim frm As New Ring.frmGiornaleBollatoProgressivi()
        Try
            frm.Show()
            Azienda.Sessione("set @last grdProgres/PagFine/1 1", "press @last 1")
            Assert.Contains("StatusBar [smt_Error] L'ultima pagina non può essere minore della prima.", Uscita())

            Azienda.Sessione("set @last grdProgres/PagFine/1 3", "set @last grdProgres/RigaFine/1 9", "set @last grdProgres/PagFine/0 7", "press @last 1")
            Assert.Equal({"M01 2026 pag. 1-1 righe 1-4 700/700", "M02 2026 pag. 2-3 righe 5-9 1250/1250"}, Progressivi())
            Assert.Equal(1, CInt(Griglia("BRABENEX_GioBolProgr", "grdProgres").GetValue("PagFine", 0)))

            Azienda.Sessione("select @last grdProgres 1", "rclick @last grdProgres/RowsHeader/1", "menu 1283", "press @last 1")
            Assert.Equal({"M01 2026 pag. 1-1 righe 1-4 700/700"}, Progressivi())
        Finally
            frm.Close()
        End Try
    End Sub

    ' ---- ledgers from the client's forms ----

    ''' <summary>
    ''' C001's account balance, "Mastrini con registrazioni provvisorie" from its context menu. From 01/01/2026: the
    ''' opening 1000, then 1500 and 1200 after the posted entries, 1350 after the voucher waiting in its batch and 1430
    ''' after the draft invoice, each marked provisional. From 21/02/2026: C001 opens at 1350, its posted entries (1200)
    ''' and the voucher waiting in its batch (150) both coming before that day; then 1430 after the draft invoice.
    ''' </summary>
    <Theory>
    <InlineData("20260101", "|N|1000 PN|N|1500 PN|N|1200 PNP|Y|1350 BD|Y|1430")>
    <InlineData("20260221", "|N|1350 BD|Y|1430")>
    Public Sub SaldoContabile_MastriniProvvisori(dataIniziale As String, attese As String)
        Dim catcher As New Ring.CatchEvents()
        ' The start's event filters let the form's right click through when its context menu closes, after the new window.
        Avvio.Passo("SetEventFilters")
        Try
            Azienda.Sessione("form 10000809", "set 10000809 7 C001", "set 10000809 15 Y", $"set 10000809 17 {dataIniziale}",
                             "rclick 10000809", "menu mnuBRABENEX_RptMastriniProvvisori")

            Dim dt = Griglia("BRABENEX_MastrProvvi", "grdMastr")
            Dim righe = Enumerable.Range(0, dt.Rows.Count).Select(Function(i) $"{dt.GetValue("TipoRegist", i)}|{dt.GetValue("Provv", i)}|{CDec(dt.GetValue("SaldoDI", i)):0}")
            Assert.Equal(attese.Split(" "c), righe)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' On the provisional ledger the link arrow of a row's document number opens it as that row's kind: the draft
    ''' invoice opens as the draft, in the A/R invoice's form.
    ''' </summary>
    <Fact>
    Public Sub MastriniProvvisori_LinkDocumentoDellaRiga()
        Dim catcher As New Ring.CatchEvents()
        Avvio.Passo("SetEventFilters")
        Try
            Azienda.Sessione("form 10000809", "set 10000809 7 C001", "set 10000809 15 Y", "set 10000809 17 20260101",
                             "rclick 10000809", "menu mnuBRABENEX_RptMastriniProvvisori")
            Dim prima = Azienda.Uscita.ToString().Length
            Azienda.Sessione("press BRABENEX_MastrProvvi grdMastr/IdDoc/4")
            Assert.Contains("(133) opened: Fattura cliente", Uscita(prima))
            Assert.DoesNotContain("(141) opened", Uscita(prima))
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' The ledger selection with business partners C001 to C002 from 01/02/2026 to 15/02/2026 and the opening
    ''' balance: from the start of the business C001 opens at 1500 (1000 + 500), from the start of the financial year at 500
    ''' (January only); then 1200 or 200 after the payment. Partners with no movement: nothing to show, and no window.
    ''' </summary>
    <Theory>
    <InlineData("480000165", "C001", "1500;1200")>
    <InlineData("480000166", "C001", "500;200")>
    <InlineData("480000165", "C900", "")>
    Public Sub MastriniCriteriSelezione_SaldoApertura(opzione As String, da As String, saldi As String)
        Dim catcher As New Ring.CatchEvents()
        Avvio.Passo("SetEventFilters")
        Try
            Azienda.Sessione("form 604", "set 604 3 Y", "set 604 6 " & da, "set 604 7 " & If(da = "C001", "C002", "C999"), "set 604 60 Y",
                             "set 604 32 20260201", "set 604 33 20260215", "set 604 68 Y", "press 604 " & opzione)
            Dim prima = Azienda.Uscita.ToString().Length
            Azienda.Sessione("rclick 604", "menu mnuBRABENEX_RptMastriniProvvisori")

            Assert.Equal(saldi = "", Uscita(prima).Contains("StatusBar [smt_Warning] Nessun dato da visualizzare."))
            If saldi = "" Then Return
            Dim dt = Griglia("BRABENEX_MastrProvvi", "grdMastr")
            Dim c001 = Enumerable.Range(0, dt.Rows.Count).Where(Function(i) dt.GetValue("CodBpConto", i).ToString() = "C001").Select(Function(i) CDec(dt.GetValue("SaldoDI", i)).ToString("0"))
            Assert.Equal(saldi.Split(";"c), c001)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

End Class
