Imports Xunit

''' <summary>
''' The add-on's tools on the client's invoice forms and the checks the ERP's transaction notification
''' runs through the add-on's procedure when a document is added from its form.
''' </summary>
<Collection("Azienda")>
Public Class DocumentiTests

    ''' <summary>A/P invoice 7 of F001 with two lines of 100, and invoices 8 and 9 that may be linked.</summary>
    Private Shared ReadOnly Fatture As String() = {
        "INSERT INTO OPCH (DocEntry, DocNum, ObjType, DocType, DocStatus, CANCELED, DocDate, TaxDate, CardCode, CardName, U_BRABENEX_COLLEGABIL) VALUES " &
            "(7, 7, '18', 'S', 'O', 'N', 20260310, 20260305, 'F001', 'Fornitore Uno Srl', 'N'), (8, 8, '18', 'S', 'O', 'N', 20260311, 20260306, 'F001', 'Fornitore Uno Srl', 'Y'), " &
            "(9, 9, '18', 'S', 'O', 'N', 20260312, 20260307, 'F001', 'Fornitore Uno Srl', 'Y')",
        "INSERT INTO PCH1 (DocEntry, LineNum, Dscription, AcctCode, LineTotal, U_BRABENEX_RateoRisc) VALUES (7, 0, 'Canone', '6010', 100, 'N'), (7, 1, 'Canone', '6010', 100, 'N')"}

    ''' <summary>
    ''' Posting periods in use, 2025 and 2026, the offsetting entries' series 30 (previous period) and 31 (current
    ''' period), and a goods receipt of F001 of 20/12/2025: 10 pieces of A1, 100 on account 6010.
    ''' </summary>
    Private Shared ReadOnly Ricevimento As String() = {
        "UPDATE OADM SET UsePaSys = 'Y'",
        "INSERT INTO OFPR (AbsEntry, Code, Name, Category, F_RefDate, T_RefDate) VALUES (1, '2025', '2025', '2025', 20250101, 20251231), (2, '2026', '2026', '2026', 20260101, 20261231)",
        "INSERT INTO OACP (AbsEntry, PeriodCat, FinancYear, Year, PeriodName) VALUES (10, '2025', 20250101, 2025, '2025'), (11, '2026', 20260101, 2026, '2026')",
        "INSERT INTO NNM1 (Series, ObjectCode, SeriesName) VALUES (30, '30', 'PNPREC'), (31, '30', 'PNCORR')",
        "INSERT INTO [@BRABENEX_RINGPARAMS] (Code, Name, U_ValoreStringa, U_ValoreIntero) VALUES ('SECPNCCA', 'SECPNCCA', 'S', NULL), ('SECPNCPP', 'SECPNCPP', NULL, 30), ('SECPNCPC', 'SECPNCPC', NULL, 31)",
        "INSERT INTO OPDN (DocEntry, DocNum, ObjType, DocDate, TaxDate, CardCode, FinncPriod) VALUES (1, 1, '20', 20251220, 20251220, 'F001', 1)",
        "INSERT INTO PDN1 (DocEntry, LineNum, ItemCode, AcctCode, Quantity, LineTotal) VALUES (1, 0, 'A1', '6010', 10, 100)"}

    ''' <summary>
    ''' On invoice 7 the row menu opens the line's user fields; the second line, without accrual period, takes leasing
    ''' contract CL-001 alone; an end before the start is refused and nothing is written; then the accrual period 2026 is
    ''' applied to every line, and the form, read again, shows it.
    ''' </summary>
    <Fact>
    Public Sub AggiornaRiga_RateoSuTutteLeRighe()
        Dim catcher = Documenti.Avvia(Fatture.Concat({"INSERT INTO ""@BRABENEX_CONTRLEASIN"" (Code, Name, U_CodiceBP, U_NumContratto) VALUES ('00000001', '00000001', 'F001', 'CL-001')"}).ToArray())
        Try
            Azienda.Sessione("form 141", "menu 1281", "set 141 8 7", "press 141 1", "rclick 141 38/0/2", "menu mnuBRABENEX_AggiornaRigaDocumento",
                             "set @last txtNuCoLea CL-001", "press @last cmdOk")
            Assert.Equal("N  CL-001", Documenti.Valore("SELECT U_BRABENEX_RateoRisc || ' ' || COALESCE(U_BRABENEX_RatDataIni, '') || COALESCE(U_BRABENEX_RatDataFin, '') || ' ' || U_BRABENEX_ConLeasing FROM PCH1 WHERE LineNum = 1"))
            Azienda.Sessione("rclick 141 38/0/1", "menu mnuBRABENEX_AggiornaRigaDocumento",
                             "set @last chkRateo Y", "set @last txtDataIni 20260101", "set @last txtDataFin 20251231", "press @last cmdOk")
            Assert.Contains("La data fine competenza non può essere precedente alla data di inizio.", Azienda.Uscita.ToString())
            Assert.Equal("N N", Documenti.Valore("SELECT GROUP_CONCAT(U_BRABENEX_RateoRisc, ' ') FROM PCH1"))

            Azienda.Sessione("set @last txtDataFin 20261231", "set @last chkRRAppli Y", "press @last cmdOk", "answer 1", "dump 141")
            Assert.Equal("Y 20260101 20261231;Y 20260101 20261231", Documenti.Valore(
                "SELECT GROUP_CONCAT(U_BRABENEX_RateoRisc || ' ' || U_BRABENEX_RatDataIni || ' ' || U_BRABENEX_RatDataFin, ';') FROM PCH1 WHERE DocEntry = 7"))
            Assert.Contains("2  |  | Canone | 6010 | 0 | 100 | 0 | 0 | 0 |  |  | Y | 20260101 | 20261231", Azienda.Uscita.ToString())
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' Invoice 7 is linked to invoices 8 and 9 (those that may be linked), a second link to 8 is refused; the list of
    ''' linked documents shows both, and 8 is unlinked from it.
    ''' </summary>
    <Fact>
    Public Sub DocumentiCollegati_CollegaVisualizzaScollega()
        Dim catcher = Documenti.Avvia(Fatture)
        Try
            Dim collega = Function(riga As Integer) {"rclick 141", "menu mnuBRABENEX_DocLinkCollegaNuovo", $"select @last 7 {riga}", "press @last 1"}
            Azienda.Sessione({"form 141", "menu 1281", "set 141 8 7", "press 141 1"}.Concat(collega(1)).Concat(collega(2)).Concat(collega(1)).ToArray())
            Assert.Contains("I due documenti sono già collegati.", Azienda.Uscita.ToString())
            Assert.Equal("7-8;7-9", Documenti.Valore("SELECT GROUP_CONCAT(U_IdOggetto1 || '-' || U_IdOggetto2, ';') FROM [@BRABENEX_DOCLINK] WHERE U_ObjType = '18'"))

            Azienda.Sessione("rclick 141", "menu mnuBRABENEX_DocLinkVisualizza", "dump @last", "rclick @last grdDoc/DocNum/0", "menu 1293", "press @last 1")
            Assert.Contains("1 18 | Fattura da fornitore | 9 | 9 | 20260312 | F001 | Fornitore Uno Srl", Azienda.Uscita.ToString())
            Assert.Equal("7-9", Documenti.Valore("SELECT GROUP_CONCAT(U_IdOggetto1 || '-' || U_IdOggetto2, ';') FROM [@BRABENEX_DOCLINK]"))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' A goods receipt of December 2025 (10 pieces, 100 on account 6010) invoiced in January 2026 for 120 (account
    ''' 6011): the previous period's entry debits 6010 with the difference 20 and credits 6011, the current period's entry
    ''' reverses it, each in its series, linked to each other. An invoice whose quantity differs from the receipt's makes
    ''' none, nor does a draft saved from the form (its key 1, invoice 1's).
    ''' </summary>
    <Fact>
    Public Sub CompensazioneContiAcquisti_DuePrimeNote()
        Dim catcher = Documenti.Avvia(Ricevimento)
        Try
            Dim fattura = Function(quantita As Integer) {"form 141", "set 141 4 F001", "set 141 10 20260110", "set 141 38/1/1 A1", "set 141 38/2/1 6011", $"set 141 38/11/1 {quantita}",
                                                          "set 141 38/12/1 120", "set 141 38/BaseType/1 20", "set 141 38/BaseEntry/1 1", "set 141 38/BaseLine/1 0", "press 141 1", "close 141"}
            Azienda.Sessione(fattura(10))
            Assert.Equal("1 30 20251220 6010 20 0;1 30 20251220 6011 0 20;2 31 20260110 6010 0 20;2 31 20260110 6011 20 0", Documenti.Valore(
                "SELECT GROUP_CONCAT(H.TransId || ' ' || H.Series || ' ' || H.RefDate || ' ' || L.Account || ' ' || L.Debit || ' ' || L.Credit, ';') FROM OJDT H JOIN JDT1 L ON L.TransId = H.TransId"))
            Assert.Equal("30 1-2", Documenti.Valore("SELECT U_ObjType || ' ' || U_IdOggetto1 || '-' || U_IdOggetto2 FROM [@BRABENEX_DOCLINK]"))

            Azienda.Sessione(fattura(9).Concat({"form 141", "set 141 4 F001", "set 141 38/2/1 6011", "set 141 38/12/1 120", "menu 5907", "close 141"}).ToArray())
            Assert.Equal("2 1", Documenti.Valore("SELECT (SELECT COUNT(*) FROM OPCH) || ' ' || (SELECT COUNT(*) FROM ODRF)"))
            Assert.Equal(2, CInt(Documenti.Valore("SELECT COUNT(*) FROM OJDT")))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' The receipt of December 2025 invoiced in January 2026 for its own 100 leaves nothing to offset: no entry and
    ''' no error.
    ''' </summary>
    <Fact>
    Public Sub CompensazioneContiAcquisti_SenzaDifferenzaNessunaPrimaNota()
        Dim catcher = Documenti.Avvia(Ricevimento)
        Try
            Azienda.Sessione("form 141", "set 141 4 F001", "set 141 10 20260110", "set 141 38/1/1 A1", "set 141 38/2/1 6011", "set 141 38/11/1 10",
                             "set 141 38/12/1 100", "set 141 38/BaseType/1 20", "set 141 38/BaseEntry/1 1", "set 141 38/BaseLine/1 0", "press 141 1", "close 141")
            Assert.Equal("1 0", Documenti.Valore("SELECT (SELECT COUNT(*) FROM OPCH) || ' ' || (SELECT COUNT(*) FROM OJDT)"))
            Assert.DoesNotContain("Errore durante la creazione delle prime nota di compensazione", Azienda.Uscita.ToString())
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' A line's leasing contract is checked against the document its draft is saved for: the draft of an A/P invoice
    ''' with contract CL1 is saved.
    ''' </summary>
    <Fact>
    Public Sub Validazione_BozzaFatturaAcquistoConContratto()
        Dim catcher = Documenti.Avvia("INSERT INTO [@BRABENEX_CONTRLEASIN] (Code, Name, U_CodiceBP, U_NumContratto) VALUES ('1', '1', 'F001', 'CL1')")
        Try
            Azienda.Sessione("menu mnuBRABENEX_BozzaFatturaFornitore", "set 141 4 F001", "set 141 38/2/1 6010", "set 141 38/12/1 100",
                             "set 141 38/U_BRABENEX_ConLeasing/1 CL1", "press 141 BRABENEX_SB")
            Assert.DoesNotContain("Riga 1:", Azienda.Uscita.ToString())
            Assert.Equal("CL1", Documenti.Valore("SELECT U_BRABENEX_ConLeasing FROM DRF1"))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' CatchServiziDocumenti: with "read the payment block from the partner" on, an A/P invoice added for F001, whose
    ''' payments are blocked for reason 3, takes that block; a draft saved from the form (its key 1) leaves invoice 1 unblocked.
    ''' </summary>
    <Fact>
    Public Sub ServiziDocumenti_BloccoPagamentoDalFornitore()
        Dim catcher = Documenti.Avvia("UPDATE OCRD SET PaymBlock = 'Y', PyBlckDesc = 3 WHERE CardCode = 'F001'",
                                      "INSERT INTO [@BRABENEX_RINGPARAMS] (Code, Name, U_ValoreStringa) VALUES ('SEBLPGFA', 'SEBLPGFA', 'S')",
                                      "INSERT INTO OPCH (DocEntry, DocNum, ObjType, DocDate, CardCode, PayBlock) VALUES (1, 1, '18', 20260105, 'F001', 'N')")
        Try
            Azienda.Sessione(Fattura(0, "A22", 100).Concat({"set 141 4 F001", "set 141 38/2/1 6010", "set 141 38/12/1 50", "menu 5907"}).ToArray())
            Assert.Equal("1 N;2 Y 3", Documenti.Valore("SELECT GROUP_CONCAT(DocEntry || ' ' || PayBlock || IFNULL(' ' || PayBlckRef, ''), ';') FROM OPCH"))
            Assert.Equal(1, CInt(Documenti.Valore("SELECT COUNT(*) FROM ODRF")))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>A/P series 10 (FF, group 2) and 12 (FF2, group 1), A/R series 20 (group 2).</summary>
    Private Shared ReadOnly Serie As String() = {
        "INSERT INTO NNM1 (Series, ObjectCode, SeriesName, GroupCode) VALUES (10, '18', 'FF', '2'), (12, '18', 'FF2', '1'), (20, '13', 'FV', '2')",
        "INSERT INTO NNM3 (Series, ObjectCode) VALUES (10, '18'), (12, '18'), (20, '13')"}

    Private Shared Function Fattura(serie As Integer, codiceIva As String, importo As Integer) As String()
        Return {"form 141", "set 141 4 F001", "set 141 10 20260110", $"set 141 88 {serie}", "set 141 38/2/1 6010", $"set 141 38/12/1 {importo}", $"set 141 38/160/1 {codiceIva}", "press 141 1"}
    End Function

    ''' <summary>
    ''' A22 is blocked for series FF2 from the series form; an A/P invoice of that series with A22 is refused by
    ''' the transaction notification and nothing is written, with V22 it is added.
    ''' </summary>
    <Fact>
    Public Sub BloccoIvaPerSerie_FatturaRifiutata()
        Dim catcher = Documenti.Avvia(Serie)
        Try
            Azienda.Sessione("form 185", "select 185 4 2", "rclick 185 4/0/2", "menu mnuBRABENEX_BloccoIvaPerSerie", "set @last grdIva/Sel/0 Y", "press @last cmdOk")
            Assert.Equal("12 A22", Documenti.Valore("SELECT U_Series || ' ' || U_CodiceIva FROM [@BRABENEX_BLOCIVASER]"))

            Azienda.Sessione(Fattura(12, "A22", 100))
            Assert.Contains("Codice IVA bloccato per la serie di numerazione: A22", Azienda.Uscita.ToString())
            Assert.Equal(0, CInt(Documenti.Valore("SELECT COUNT(*) FROM OPCH")))
            Azienda.Sessione("set 141 38/160/1 V22", "press 141 1")
            Assert.Equal("12 V22", Documenti.Valore("SELECT H.Series || ' ' || L.VatGroup FROM OPCH H JOIN PCH1 L ON L.DocEntry = H.DocEntry"))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' With journal entries locked for series group 2, an A/P invoice of series FF is refused; the series form offers
    ''' no unlock on a series of group 1, refuses it on an A/R series, and unlocks FF for the user, after which the invoice is
    ''' added.
    ''' </summary>
    <Fact>
    Public Sub SbloccoTemporaneoSerie_FatturaAccettata()
        Dim catcher = Documenti.Avvia(Serie.Concat({"INSERT INTO [@BRABENEX_RINGPARAMS] (Code, Name, U_ValoreStringa, U_ValoreIntero) VALUES ('COPNSRGR', 'COPNSRGR', 'S', NULL), ('COPNGRUP', 'COPNGRUP', NULL, 2)"}).ToArray())
        Try
            Azienda.Sessione(Fattura(10, "A22", 100))
            Assert.Contains("Serie di numerazione bloccata: la registrazione richiede lo sblocco temporaneo della serie.", Azienda.Uscita.ToString())

            Azienda.Sessione("form 185", "select 185 4 2", "rclick 185 4/0/2", "menu mnuBRABENEX_SbloccASeriePrimaNota",
                             "select 185 4 3", "rclick 185 4/0/3", "menu mnuBRABENEX_SbloccASeriePrimaNota")
            Dim uscita = Azienda.Uscita.ToString()
            Assert.Contains("error: Menu - Not found (mnuBRABENEX_SbloccASeriePrimaNota)", uscita)
            Assert.Contains("È possibile sbloccare solo serie appartenenti a fatture/note di credito d'acquisto.", uscita)

            Azienda.Sessione("select 185 4 1", "rclick 185 4/0/1", "menu mnuBRABENEX_SbloccASeriePrimaNota", "answer 1", "press 141 1")
            Assert.Equal("1 10", Documenti.Valore("SELECT U_IdUtente || ' ' || U_IdSerie FROM [@BRABENEX_SBLOCUTENTE]"))
            Assert.Equal("10 1", Documenti.Valore("SELECT Series || ' ' || UserSign FROM OPCH"))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' F001's declaration of intent for 2026 (up to 1500) is saved from the partner's form, once its amount is given,
    ''' and its consumption is recalculated from invoice 11 (1000 under the declaration's VAT code ADI, 300 under A22).
    ''' An invoice of 800 under ADI would exceed it and is refused until the user suspends the block; then it is added and
    ''' the declaration has consumed 1800.
    ''' </summary>
    <Fact>
    Public Sub DichiarazioniIntento_PlafondEBloccoSospeso()
        Dim catcher = Documenti.Avvia(
            "INSERT INTO OVTG (Code, Name, Rate, Category, U_BRABENEX_PlafondDI) VALUES ('ADI', 'Non imponibile art. 8', 0, 'I', 'Y')",
            "INSERT INTO [@BRABENEX_RINGPARAMS] (Code, Name, U_ValoreStringa) VALUES ('COBLFTDI', 'COBLFTDI', 'S')",
            "INSERT INTO OPCH (DocEntry, DocNum, ObjType, DocDate, CardCode, CANCELED) VALUES (11, 11, '18', 20260105, 'F001', 'N')",
            "INSERT INTO PCH1 (DocEntry, LineNum, AcctCode, LineTotal, VatGroup) VALUES (11, 0, '6010', 1000, 'ADI'), (11, 1, '6010', 300, 'A22')")
        Try
            Azienda.Sessione("form 134", "menu 1281", "set 134 5 F001", "press 134 1", "rclick 134", "menu mnuBRABENEX_DichIntBP", "press @last 5",
                             "set @last 3/Numero/0 DI-1", "set @last 3/Anno/0 2026", "set @last 3/Data/0 20260101", "press @last cmdOk")
            Assert.Contains("Importo non specificato.", Azienda.Uscita.ToString())
            Azienda.Sessione("set @last 3/ImportoCon/0 1500", "press @last cmdOk")
            Assert.Equal("F001 DI-1 1500 1000", Documenti.Valore("SELECT U_CodiceBP || ' ' || U_Dich_Numero || ' ' || U_Dati_ImportoFinoA || ' ' || U_ImportoConsumato FROM [@BRABENEX_DICHINTBP]"))

            Azienda.Sessione(Fattura(0, "ADI", 800))
            Assert.Contains("Plafond della dichiarazione d'intento superato o dichiarazione assente per il BP F001", Azienda.Uscita.ToString())
            Assert.Equal(1, CInt(Documenti.Valore("SELECT COUNT(*) FROM OPCH")))

            Azienda.Sessione("rclick 134", "menu mnuBRABENEX_DichIntBP", "press @last 6", "answer 1", "press 141 1")
            Assert.Equal("F001", Documenti.Valore("SELECT U_CodiceBpDi FROM [@BRABENEX_SBLOCUTENTE]"))
            Assert.Equal(1800, CInt(Documenti.Valore("SELECT U_ImportoConsumato FROM [@BRABENEX_DICHINTBP]")))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

End Class
