Imports VELLANIA.Ring.BO
Imports Xunit

''' <summary>
''' Accruals and deferrals on a company the add-on's DB upgrade has prepared: A/P invoice 1 of 01/10/2025, a line
''' of 1500 (VAT deductible) on 5000 whose competence runs from 01/10/2025 to 31/03/2026, 182 days (92 in 2025, 90 in 2026);
''' A/R invoice 1 of 15/01/2026, a line of 920 on 4000 from 01/11/2025 to 31/01/2026, 92 days (61 in 2025, 31 in 2026).
''' Journal entry series 20 (2025, the default) and 21 (2026).
''' </summary>
<Collection("Azienda")>
Public Class RateiRiscontiTests

    Private ReadOnly App As SAPbouiCOM.Application

    Public Sub New()
        App = Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        For Each comando In {
            "INSERT INTO OFPR (AbsEntry, Code, Name, Indicator, F_RefDate, T_RefDate) VALUES (1, '2025', '2025', '2025', 20250101, 20251231), (2, '2026', '2026', '2026', 20260101, 20261231)",
            "INSERT INTO NNM1 (Series, ObjectCode, SeriesName, Indicator, Locked) VALUES (20, '30', 'PN-25', '2025', 'N'), (21, '30', 'PN-26', '2026', 'N')",
            "INSERT INTO ONNM (ObjectCode, DfltSeries) VALUES ('30', 20)",
            "INSERT INTO OACT (AcctCode, AcctName, ActType, Postable) VALUES ('5000', 'Costi per servizi', 'E', 'Y'), ('4000', 'Ricavi per servizi', 'I', 'Y'), ('1810', 'Risconti attivi', 'N', 'Y'), ('2810', 'Risconti passivi', 'N', 'Y')",
            "INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('F001', 'Verdi Srl', 'S'), ('C001', 'Rossi Spa', 'C')",
            "INSERT INTO OPCH (DocEntry, DocNum, ObjType, DocType, CANCELED, DocDate, TaxDate, CardCode, CardName) VALUES (1, 1, '18', 'S', 'N', 20251001, 20251001, 'F001', 'Verdi Srl')",
            "INSERT INTO PCH1 (DocEntry, LineNum, AcctCode, LineTotal, VatSum, DedVatSum, U_BRABENEX_RateoRisc, U_BRABENEX_RatDataIni, U_BRABENEX_RatDataFin) VALUES (1, 0, '5000', 1500, 330, 330, 'Y', 20251001, 20260331)",
            "INSERT INTO OINV (DocEntry, DocNum, ObjType, DocType, CANCELED, DocDate, TaxDate, CardCode, CardName) VALUES (1, 1, '13', 'S', 'N', 20260115, 20260115, 'C001', 'Rossi Spa')",
            "INSERT INTO INV1 (DocEntry, LineNum, AcctCode, LineTotal, VatSum, DedVatSum, U_BRABENEX_RateoRisc, U_BRABENEX_RatDataIni, U_BRABENEX_RatDataFin) VALUES (1, 0, '4000', 920, 202.4, 202.4, 'Y', 20251101, 20260131)"}
            Azienda.Esegui(comando)
        Next
    End Sub

    Private Shared Function Valore(sql As String) As String
        Return CStr(VELLANIA.Common.DAL.B1Helper.ExecuteQuery(sql).Fields.Item(0).Value)
    End Function

    Private Shared Function Uscita(da As Integer) As String
        Return Azienda.Uscita.ToString().Substring(da)
    End Function

    ''' <summary>
    ''' From the accruals and deferrals screen: the deferral at 31/12/2025 of the A/P invoice (unprocessed documents of 2025) keeps the 90 days of
    ''' 2026: 1500 / 182 * 92 = 758.24 in 2025, 741.76 left. Nothing ticked, nothing is posted; ticked, the closing voucher of
    ''' 31/12/2025 (the default series preselected) credits 5000 and debits the deferral account 1810 with 741.76, the opening one of 01/01/2026 reverses it
    ''' (its cost line an accrual line from 01/01/2026 to 31/03/2026); the invoice then counts as processed.
    ''' </summary>
    <Fact>
    Public Sub Risconto_DueEsercizi_PrimeNoteChiusuraEApertura()
        Dim frm As New Ring.frmProspettoRateiRisconti()
        frm.Show()
        Azienda.Sessione("set @last txtDatComp 20251231", "set @last txtDatRegD 20250101", "set @last txtDatRegA 20251231", "press @last 21", "press @last cmdOk",
                         "dump @last", "press @last cmdGenera")
        Assert.Contains("18 | 1 | FF | 1 | 20251001 | 20251001 | 0 | F001 | Verdi Srl |  | Servizio | 5000 | Costi per servizi |  |  | 1500 | 20251001 | 20260331 | 182 | 8.241758241758 | 92 | 758.24 | 90 | 741.76 | 1", Azienda.Uscita.ToString())
        Assert.Contains("Selezionare almeno un elemento.", Azienda.Uscita.ToString())

        Dim prima = Azienda.Uscita.ToString().Length
        Azienda.Sessione("set @last grdDocs/Sel/0 Y", "press @last cmdGenera", "answer 1",
                         "set BRABENEX_RatRisGenePN txtDataAp 20260101", "press BRABENEX_RatRisGenePN chkGenerAp",
                         "set BRABENEX_RatRisGenePN cboSerieAp 21", "set BRABENEX_RatRisGenePN txtConto 1810", "set BRABENEX_RatRisGenePN txtContoPa 2810",
                         "press BRABENEX_RatRisGenePN cmdOk", "answer 1", "answer 1")

        Assert.Equal("1 20 20251231 RI;2 21 20260101 RI", Valore("SELECT GROUP_CONCAT(TransId || ' ' || Series || ' ' || RefDate || ' ' || U_RING_RR_TipoRett, ';') FROM OBTF"))
        Assert.Equal("1 5000 0 741.76 N 18/1/0;1 1810 741.76 0 N 18/1/0;2 5000 741.76 0 Y 18/1/0 20260101-20260331;2 1810 0 741.76 N 18/1/0", Valore(
            "SELECT GROUP_CONCAT(TransId || ' ' || Account || ' ' || Debit || ' ' || Credit || ' ' || U_BRABENEX_Rateo || ' ' || U_RING_RR_Orig_ObjTy || '/' || U_RING_RR_Orig_ObjId || '/' || U_RING_RR_Orig_ObjLi" &
            " || COALESCE(' ' || U_BRABENEX_RatDataIni || '-' || U_BRABENEX_RatDataFin, ''), ';') FROM BTF1"))
        Assert.Contains("StatusBar [smt_Warning] Nessun documento trovato.", Uscita(prima))
        frm.Close()
    End Sub

    ''' <summary>
    ''' The filters of the last search are remembered when the screen closes (processed status, date type, competence date in
    ''' the filters) and the next one opens with them.
    ''' </summary>
    <Fact>
    Public Sub Filtri_RicordatiAllaChiusura()
        Ring.My.Settings.RateiRisconti_TipoData = "P"
        Dim frm As New Ring.frmProspettoRateiRisconti()
        frm.Show()
        Azienda.Sessione("press @last 22", "set @last txtTipoDat D", "set @last 16 N", "close @last")
        Assert.Equal({"E", "D", "False"}, {Ring.My.Settings.RateiRisconti_DocumentiElaborati, Ring.My.Settings.RateiRisconti_TipoData, CStr(Ring.My.Settings.RateiRisconti_IncludiDataCompetenzaNeiFiltri)})

        Dim prima = Azienda.Uscita.ToString().Length
        frm = New Ring.frmProspettoRateiRisconti()
        frm.Show()
        Azienda.Sessione("dump @last")
        Assert.Contains("txtTipoDat combo_box: D (Documento)", Uscita(prima))
        Assert.Contains("16 check_box: unchecked", Uscita(prima))
        Assert.Contains("22 option_button: selected", Uscita(prima))
        frm.Close()
    End Sub

    ''' <summary>
    ''' The accruals at 31/12/2025 of January's documents keep the days up to the cut-off: the A/R invoice's 61 of 92 days,
    ''' 920 / 92 * 61 = 610; a line whose competence ended before the cut-off (November, 300) is accrued whole. A line whose
    ''' competence ends before it starts stops the schedule.
    ''' </summary>
    <Fact>
    Public Sub Ratei_GiorniFinoAllaDataDiCompetenza()
        Azienda.Esegui("INSERT INTO INV1 (DocEntry, LineNum, AcctCode, LineTotal, VatSum, DedVatSum, U_BRABENEX_RateoRisc, U_BRABENEX_RatDataIni, U_BRABENEX_RatDataFin) VALUES (1, 1, '4000', 300, 0, 0, 'Y', 20251101, 20251130)")
        Dim q As New DtoProspettoRateoQuery With {.DataCompetenza = New Date(2025, 12, 31), .DataDa = New Date(2026, 1, 1), .DataA = New Date(2026, 1, 31),
                                                  .TipoRettifica = DtoProspettoRateoQuery.EnTipoRettifica.Rateo, .IncludiDataCompetenzaNelFiltro = True}

        Dim righe = Ring.ServiziRateiRisconti.GetProspetto(q.DataCompetenza, q).Select(Function(d) $"{d.IdRiga} {d.GiorniTotali} {d.Giorni1} {d.Valore1:0.00} {d.Giorni2}")

        Assert.Equal({"0 92 61 610.00 31", "1 30 30 300.00 0"}, righe.ToArray())
        Azienda.Esegui("UPDATE INV1 SET U_BRABENEX_RatDataFin = 20251031 WHERE LineNum = 1")
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() Ring.ServiziRateiRisconti.GetProspetto(q.DataCompetenza, q).ToList())
        Assert.StartsWith("La data fine competenza (", ex.Message)
    End Sub

    ''' <summary>
    ''' The accrual entries of the A/P invoice (posted: entries 1 and 2 name it as their master) are listed from the
    ''' invoice's form; the A/R invoice has none.
    ''' </summary>
    <Fact>
    Public Sub PrimeNoteDelDocumento_DalModulo()
        Azienda.Esegui("INSERT INTO OJDT (TransId, Number, RefDate, LocTotal, Memo) VALUES (1, 1, 20251231, 741.76, 'Risconto Chiusura'), (2, 2, 20260101, 741.76, 'Risconto Apertura'), (3, 3, 20260110, 50, 'Altra')")
        Azienda.Esegui("INSERT INTO JDT1 (TransId, Line_ID, Account, U_RING_RR_Mast_ObjTy, U_RING_RR_Mast_ObjId) VALUES (1, 0, '5000', '18', 1), (1, 1, '1810', '18', 1), (2, 0, '5000', '18', 1), (3, 0, '5000', NULL, NULL)")
        Dim catcher As New Ring.CatchEvents()
        Try
            Azienda.Sessione("form 133", "menu 1281", "set 133 8 1", "press 133 1", "rclick 133", "menu mnuBRABENEX_VisPNRatRis",
                             "form 141", "menu 1281", "set 141 8 1", "press 141 1", "rclick 141", "menu mnuBRABENEX_VisPNRatRis", "dump @last")
            Dim testo = Azienda.Uscita.ToString()
            Assert.Contains("""Prime note ratei/risconti""", testo)
            Assert.Contains("0 1 | 1 | 20251231 | 741.76 | Risconto Chiusura" & vbLf & "      1 2 | 2 | 20260101 | 741.76 | Risconto Apertura" & vbLf, testo)
            Assert.Contains("StatusBar [smt_Warning] Non è stata trovata nessuna prima nota.", testo)
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

End Class
