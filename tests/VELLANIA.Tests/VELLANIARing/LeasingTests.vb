Imports System.Data
Imports VELLANIA.Ring.BO
Imports Xunit

''' <summary>
''' Leasing on a company the add-on's DB upgrade has prepared, with contract CL-001 of lessor F001: signed on
''' 15/06/2025, from 01/07/2025 to 30/06/2028 (1096 days), a maxi-instalment of 3000 and 36 monthly instalments of 500
''' (6 in the first year), asset 20000, buyout 1000 on 30/06/2028, VAT 22% all deductible, depreciation 10% the first year
''' and 20% the others: (3000 + 36 * 500) / 1096 = 19.16 deductible a day; flat interest (36 * 500 + 1000 - (20000 - 3000))
''' / 1096 a day. Its A/P invoices: 1 of 01/07/2025 (maxi-instalment 3000, left out of the plan; July 500) and 2 of
''' 01/12/2025 (August to December, 2500).
''' </summary>
<Collection("Azienda")>
Public Class LeasingTests

    Private ReadOnly App As SAPbouiCOM.Application

    Public Sub New()
        App = Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        For Each comando In {
            "INSERT INTO OFPR (AbsEntry, Code, Name, Indicator, F_RefDate, T_RefDate) VALUES (1, '2025', '2025', '2025', 20250101, 20251231), (2, '2026', '2026', '2026', 20260101, 20261231)",
            "INSERT INTO NNM1 (Series, ObjectCode, SeriesName, Indicator, Locked) VALUES (20, '30', 'PN-25', '2025', 'N'), (21, '30', 'PN-26', '2026', 'N')",
            "INSERT INTO OACT (AcctCode, AcctName, ActType, Postable) VALUES ('6100', 'Canoni di leasing', 'E', 'Y'), ('1810', 'Risconti attivi', 'N', 'Y'), ('2800', 'Ratei passivi', 'N', 'Y')",
            "INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('F001', 'Leasing Italia Spa', 'S')",
            "INSERT INTO OVTG (Code, Name, Category, NonDedct) VALUES ('IVA22', 'IVA 22%', 'I', 0)",
            "INSERT INTO VTG1 (Code, LineNum, EffecDate, Rate) VALUES ('IVA22', 0, 20000101, 22)",
            "INSERT INTO ""@BRABENEX_CONTRLEASIN"" (Code, Name, U_CodiceBP, U_NumContratto, U_Descrizione, U_DataInizio, U_NumRatePeriodo, U_NumRateTotali, U_CanoneAnticipato, U_CanonePeriodico, " &
                "U_ValoreBene, U_Periodicita, U_DataContratto, U_DataFineContratto, U_CodiceIva, U_ContoLeasing, U_NumRatePrimoAnno, U_ValoreRiscatto, U_DataRiscatto, U_AliqAmmortam, U_AliqAmmort1A, U_Concluso) " &
                "VALUES ('00000001', '00000001', 'F001', 'CL-001', 'Auto aziendale', 20250701, 36, 37, 3000, 500, 20000, 'M', 20250615, 20280630, 'IVA22', '6100', 6, 1000, 20280630, 20, 10, 'N')",
            "INSERT INTO OPCH (DocEntry, DocNum, ObjType, DocDate, CardCode, CardName) VALUES (1, 1, '18', 20250701, 'F001', 'Leasing Italia Spa'), (2, 2, '18', 20251201, 'F001', 'Leasing Italia Spa')",
            "INSERT INTO PCH1 (DocEntry, LineNum, AcctCode, LineTotal, VatSum, DedVatSum, DocDate, U_BRABENEX_ConLeasing, U_BRABENEX_IncLeasing) VALUES " &
                "(1, 0, '6100', 3000, 660, 660, 20250701, 'CL-001', 'N'), (1, 1, '6100', 500, 110, 110, 20250701, 'CL-001', 'Y'), (2, 0, '6100', 2500, 550, 550, 20251201, 'CL-001', 'Y')"}
            Azienda.Esegui(comando)
        Next
    End Sub

    Private Shared Function Valore(sql As String) As String
        Return CStr(VELLANIA.Common.DAL.B1Helper.ExecuteQuery(sql).Fields.Item(0).Value)
    End Function

    ''' <summary>
    ''' A new contract is refused without its periodic instalment, then added with its number in capitals and its daily
    ''' deductible instalment, 400 * 36 / 1096 = 13.14; CL-001, which has documents, can't be deleted; renamed, its number
    ''' changes on its record and on its invoices' lines, and the form shows it.
    ''' </summary>
    <Fact>
    Public Sub Contratto_AggiungiValidaRinomina()
        Dim frm As New Ring.frmContrattoLeasing()
        frm.Show()
        Azienda.Sessione("set @last 4 F001", "set @last 13 cl-002", "set @last 15 20260101", "set @last 30 20251215", "set @last 32 20281231", "set @last 27 M",
                         "set @last 16 36", "set @last 17 36", "set @last 42 6100", "press @last 1", "answer 1")
        Assert.Contains("MessageBox ""Indicare importo canone periodico.""", Azienda.Uscita.ToString())
        Azienda.Sessione("set BRABENEX_ContLeasing 19 400", "press BRABENEX_ContLeasing 1")
        Assert.Equal("CL-002 F001 13.14", Valore("SELECT U_NumContratto || ' ' || U_CodiceBP || ' ' || U_CanonePeriodDed FROM ""@BRABENEX_CONTRLEASIN"" WHERE Code = '00000002'"))

        Azienda.Sessione("menu 1281", "set BRABENEX_ContLeasing 13 CL-001", "press BRABENEX_ContLeasing 1", "menu 1283", "answer 1", "answer 1")
        Assert.Contains("Eliminazione impossibile: esistono dei documenti associati al contratto.", Azienda.Uscita.ToString())

        Dim prima = Azienda.Uscita.ToString().Length
        Azienda.Sessione("rclick BRABENEX_ContLeasing", "menu mnuBRABENEX_ContrLeaRinomina", "set @last txtInput CL-009", "press @last cmdConferm", "answer 1", "dump BRABENEX_ContLeasing")
        Assert.Equal("CL-009;CL-002", Valore("SELECT GROUP_CONCAT(U_NumContratto, ';') FROM ""@BRABENEX_CONTRLEASIN"" ORDER BY Code"))
        Assert.Equal("CL-009 CL-009 CL-009", Valore("SELECT GROUP_CONCAT(U_BRABENEX_ConLeasing, ' ') FROM PCH1"))
        Assert.Contains("13 edit disabled: CL-009", Azienda.Uscita.ToString().Substring(prima))
        frm.Close()
    End Sub

    ''' <summary>
    ''' The leasing schedule from the screen: the plan of 2025 counts 184 days, 184 * 19.16 = 3525.44 deductible, against the maxi-instalment
    ''' and the year's 3000 of instalments: 2474.56 deferred, carried into 2026 (365 days, 6993.40); its documents (the link on
    ''' the year's instalments) are the two invoices. At 31/12/2025 the deferral is the same, and its vouchers move 2474.56
    ''' from 6100 to the deferral account 1810 on 31/12/2025 and back on 01/01/2026.
    ''' </summary>
    <Fact>
    Public Sub Prospetto_PianoRiscontoEPrimeNote()
        Dim frm As New Ring.frmProspettoLeasing()
        frm.Show()
        Azienda.Sessione("set @last 7 CL-001", "press @last cmdOk", "dump @last", "press @last grdProsp/ImpCanAnno/0", "dump @last")
        Dim testo = Azienda.Uscita.ToString()
        Assert.Contains("0 F001 | Leasing Italia Spa | CL-001 | 36 | 37 | 3,000.00 | 500.00 | 19.16 | 2025 | 184 | 3525.44 | 2 | 3000 | 3000 | 6000 | 2474.56 |", testo)
        Assert.Contains("1  |  |  | 0 | 0 | 0.00 | 0.00 | 0.00 | 2026 | 365 | 6993.4 | 0 | 0 | 2474.56 | 2474.56 | -4518.84 |", testo)
        Assert.Contains("0 18 | Fattura da fornitore | 1 | 1 | 20250701 | F001 | Leasing Italia Spa | 500 | 3000" & vbLf & "      1 18 | Fattura da fornitore | 2 | 2 | 20251201 | F001 | Leasing Italia Spa | 2500 | 0", testo)

        Azienda.Sessione("press BRABENEX_ProLeasing 13", "set BRABENEX_ProLeasing 14 20251231", "press BRABENEX_ProLeasing cmdOk", "dump BRABENEX_ProLeasing", "press BRABENEX_ProLeasing 15",
                         "set BRABENEX_GenPnProvv cboSerieCh 20", "set BRABENEX_GenPnProvv txtDataAp 20260101", "press BRABENEX_GenPnProvv chkGenerAp", "set BRABENEX_GenPnProvv cboSerieAp 21",
                         "set BRABENEX_GenPnProvv txtContoRi 1810", "set BRABENEX_GenPnProvv txtContoRa 2800", "press BRABENEX_GenPnProvv cmdOk", "answer 1")
        Assert.Contains("| 0 | 184 | 3525.44 | 2 | 3000 | 3000 | 6000 | 2474.56 |", Azienda.Uscita.ToString())
        Assert.Equal("1 20 20251231 6100 0 2474.56;1 20 20251231 1810 2474.56 0;2 21 20260101 6100 2474.56 0;2 21 20260101 1810 0 2474.56", Valore(
            "SELECT GROUP_CONCAT(H.TransId || ' ' || H.Series || ' ' || H.RefDate || ' ' || L.Account || ' ' || L.Debit || ' ' || L.Credit, ';') FROM OBTF H JOIN BTF1 L ON L.TransId = H.TransId"))
        frm.Close()
    End Sub

    ''' <summary>
    ''' After 31/12/2025 are due 6 - 2 received = 4 instalments of 2025, 12 of 2026 and 2027, the 6 left of the 36 in
    ''' 2028 and the buyout: 2000, 6000, 6000, 3000 + 1000, 18000 in all, 21960 with VAT.
    ''' </summary>
    <Fact>
    Public Sub Scadenze_RateAncoraDaRicevere()
        Dim perContratto As IList(Of DtoProspettoScadenzeLeasing) = Nothing
        Dim perAnno As IList(Of DtoProspettoScadenzeLeasingPerAnno) = Nothing

        Ring.ServiziContrattoLeasing.GetProspettoRateInScadenza("", "CL-001", New Date(2025, 12, 31), False, perContratto, perAnno)

        Assert.Equal({"2025 4 2000 2440", "2026 12 6000 7320", "2027 12 6000 7320", "2028 6 3000 3660", "2028 0 1000 1220", "0 0 18000 21960"},
                     perContratto.Select(Function(r) $"{r.Anno} {r.NumeroRateInScadenzaAnno} {r.ImponibileInScadenzaAnno:0} {r.TotaleIvatoInScadenzaAnno:0}").ToArray())
        Assert.Equal({"2025 2000", "2026 6000", "2027 6000", "2028 4000"}, perAnno.Select(Function(r) $"{r.Anno} {r.ImponibileInScadenza:0}").ToArray())
    End Sub

    ''' <summary>
    ''' The art. 2427 schedule at 31/12/2026 has a row a year: in 2026 the residual debt is 20000 - 3000 - 3000 + the
    ''' flat interest of 2025 and 2026 (2000 / 1096 * 549 = 1001.82), 15001.82; depreciation 4000 (20%), 6000 so far, value
    ''' 14000. The OIC schedule's deferral (D) of 2025 is the plan's, 2474.56. No date: nothing printed, the screen says so.
    ''' </summary>
    <Fact>
    Public Sub Stampe_Art2427EOIC()
        Dim rpt = Ring.ServiziContrattoLeasing.ProspettoArticolo2427.GetReport("CL-001", New Date(2026, 12, 31), False)
        Assert.Equal({"2025 14335.77 2000.00 18000.00", "2026 15001.82 4000.00 14000.00"}, rpt.Rows.DataView.Cast(Of DataRowView).Select(
                     Function(r) $"{r("DtoRptLeasing2427.Anno")} {CDec(r("DtoRptLeasing2427.ValoreA")):0.00} {CDec(r("DtoRptLeasing2427.ValoreD")):0.00} {CDec(r("DtoRptLeasing2427.ValoreComplessivo")):0.00}").ToArray())
        Dim oic = Ring.ServiziContrattoLeasing.ProspettoOIC.GetReport("CL-001", New Date(2025, 12, 31), False)
        Assert.Equal("2474.56", CDec(oic.Rows.DataView(0)("DtoRptLeasingOIC.ValoreD")).ToString("0.00", Globalization.CultureInfo.InvariantCulture))

        Dim frm As New Ring.frmStampeLeasing()
        frm.Show()
        Azienda.Sessione("set @last 3 CL-001", "set @last 7 Y", "press @last cmdOk")
        Assert.Contains("StatusBar [smt_Error] Indicare la data.", Azienda.Uscita.ToString())
        frm.Close()
    End Sub

End Class
