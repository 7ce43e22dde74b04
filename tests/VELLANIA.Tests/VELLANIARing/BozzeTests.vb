Imports VELLANIA.Common.DAL
Imports Xunit

''' <summary>
''' Drafts of invoices and credit notes: made from the add-on's menus on the client's document forms,
''' saved and turned into documents there or all at once.
''' </summary>
<Collection("Azienda")>
Public Class BozzeTests

    ''' <summary>
    ''' "Nuova bozza fattura fornitore" opens the A/P invoice form as a new draft ("Crea bozza" in place of Add);
    ''' the draft saved is an A/P invoice draft of the supplier with its line (100). Opened again, the draft refuses the
    ''' client's navigation menus, saves itself with "Salva bozza", and becomes the invoice only once the warning is
    ''' confirmed: the invoice has the draft's line and the reference typed since, the draft is gone.
    ''' </summary>
    <Fact>
    Public Sub NuovaBozza_SalvataPoiDocumentoEffettivo()
        Dim catcher = Documenti.Avvia()
        Try
            Azienda.Sessione("menu mnuBRABENEX_BozzaFatturaFornitore", "set 141 4 F001", "set 141 10 20260315",
                             "set 141 38/2/1 6010", "set 141 38/12/1 100", "dump 141", "press 141 BRABENEX_SB", "close 141")
            Assert.Contains("(141) ""Fattura fornitore - Nuova bozza documento""", Azienda.Uscita.ToString())
            Assert.Contains("1 button hidden: Add", Azienda.Uscita.ToString())
            Assert.Equal("18 F001 100", Documenti.Valore("SELECT H.ObjType || ' ' || H.CardCode || ' ' || L.LineTotal FROM ODRF H JOIN DRF1 L ON L.DocEntry = H.DocEntry"))

            Azienda.Sessione("form 141", "set 141 4 F001", "press 141 lnkBozze", "menu 1282", "set @last 14 A-99", "press @last BRABENEX_SB")
            Dim uscita = Azienda.Uscita.ToString()
            Assert.Contains("Non consentito in gestione bozze.", uscita)
            Assert.Contains("FormDataEvent et_FORM_DATA_UPDATE", uscita)
            Assert.Equal("A-99", Documenti.Valore("SELECT NumAtCard FROM ODRF"))

            ' The save leaves both buttons disabled: the draft is opened again to be added.
            Azienda.Sessione("close @last", "form 141", "set 141 4 F001", "press 141 lnkBozze", "press @last 1", "answer 2")
            Assert.Equal(0, CInt(Documenti.Valore("SELECT COUNT(*) FROM OPCH")))
            Azienda.Sessione("press @last 1", "answer 1")
            Assert.Contains("ATTENZIONE: si sta per creare un nuovo documento effettivo e non un bozza!", Azienda.Uscita.ToString())
            Assert.Equal("F001 A-99 100", Documenti.Valore("SELECT H.CardCode || ' ' || H.NumAtCard || ' ' || L.LineTotal FROM OPCH H JOIN PCH1 L ON L.DocEntry = H.DocEntry"))
            Assert.Equal(0, CInt(Documenti.Valore("SELECT COUNT(*) FROM ODRF")))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' On a new A/P invoice the supplier's drafts are counted beside its code (two); the link lists them and the
    ''' second one opens in the invoice form as a draft. A supplier without drafts shows no hint.
    ''' </summary>
    <Fact>
    Public Sub FatturaAcquisto_BozzeDelFornitore()
        Dim catcher = Documenti.Avvia(Documenti.DueBozze)
        Try
            Azienda.Sessione("form 141", "set 141 4 F001", "dump 141")
            Assert.Contains("txtBozze edit disabled: 2", Azienda.Uscita.ToString())

            Azienda.Sessione("press 141 lnkBozze", "press @last grdDoc/DocEntry/1", "dump @last")
            Dim uscita = Azienda.Uscita.ToString()
            Assert.Contains("(BRABENEX_ElencoBozze) made by the add-on", uscita)
            Assert.Contains("14 edit: A-18", uscita)
            Assert.Contains("81 combo_box: 6 (Bozza)", uscita)
            Assert.Contains("BRABENEX_SB button: Salva bozza", uscita)

            Azienda.Sessione("form 141", "set 141 4 C001", "dump 141")
            Assert.EndsWith("txtBozze edit hidden disabled: 0", Documenti.Riga(Azienda.Uscita.ToString(), "txtBozze"))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' Of the two drafts of March (122 and 61) the first is checked and turned into an A/P invoice (122), the second
    ''' stays; the check lists each draft's lines by account and VAT code (100 + 22 = 122); the list of documents made shows
    ''' the invoice. Transforming with no draft chosen is refused, and so is the second, which has no document date.
    ''' </summary>
    <Fact>
    Public Sub TrasformazioneMassiva_BozzeInDocumenti()
        Dim catcher = Documenti.Avvia(Documenti.DueBozze.Concat({"UPDATE ODRF SET TaxDate = NULL WHERE DocEntry = 2"}).ToArray())
        Try
            Azienda.Sessione("menu mnuBRABENEX_TrasformazioneBozze", "press @last cmdCaricaB", "set @last grdBozze/Sel/0 Y", "press @last cmdVerific", "dump @last")
            Assert.Contains("0 Fattura da fornitore | 1 | 10 | FF | A-17 | 1 | 20260310 | 20260305 | F001 | Fornitore Uno Srl | 6010 | Acquisti merci | A22 | IVA 22% acquisti | EUR | 100 | 22 | 122 | EUR | 122", Azienda.Uscita.ToString())

            Azienda.Sessione("close @last", "press BRABENEX_TrasfBozze cmdTrasfor", "answer 1", "dump @last")
            Dim uscita = Azienda.Uscita.ToString()
            Assert.Contains("Trasformate 1 bozze su 1 selezionate.", uscita)
            Assert.Contains("0 18 | Fattura da fornitore | 1 | 1 | 20260310 | F001 | Fornitore Uno Srl", uscita)
            Assert.Equal("F001 A-17 122 100", Documenti.Valore("SELECT H.CardCode || ' ' || H.NumAtCard || ' ' || H.DocTotal || ' ' || L.LineTotal FROM OPCH H JOIN PCH1 L ON L.DocEntry = H.DocEntry"))
            Assert.Equal("2", Documenti.Valore("SELECT GROUP_CONCAT(DocEntry) FROM ODRF"))

            Azienda.Sessione("press BRABENEX_TrasfBozze cmdTrasfor", "answer 1")
            Assert.Contains("Selezionare almeno un documento.", Azienda.Uscita.ToString())
            Azienda.Sessione("set BRABENEX_TrasfBozze grdBozze/Sel/0 Y", "press BRABENEX_TrasfBozze cmdTrasfor", "answer 1")
            Assert.Contains("Data documento mancante, richiamare la bozza e inserirla.", Azienda.Uscita.ToString())
            Assert.Equal(1, CInt(Documenti.Valore("SELECT COUNT(*) FROM OPCH")))
            Assert.Equal("2", Documenti.Valore("SELECT GROUP_CONCAT(DocEntry) FROM ODRF"))
        Finally
            Documenti.Chiudi(catcher)
        End Try
    End Sub

End Class

''' <summary>
''' A company for the document jobs: the ERP's rows, the add-on's DB upgrade, a supplier and a customer, three accounts,
''' two VAT codes, the rows each test adds, the add-on's settings read again, its event filters, menus and catchers on.
''' </summary>
Friend NotInheritable Class Documenti

    ''' <summary>Two A/P invoice drafts of F001 (March 2026): 100 + 22 VAT and 50 + 11, series 10 (FF).</summary>
    Public Shared ReadOnly DueBozze As String() = {
        "INSERT INTO NNM1 (Series, ObjectCode, SeriesName, SeriesType, Indicator) VALUES (10, '18', 'FF', 'B', 'Default')",
        "INSERT INTO ODRF (DocEntry, DocNum, ObjType, DocType, DocStatus, CANCELED, Series, DocDate, TaxDate, CardCode, CardName, NumAtCard, DocCur, DocTotal) VALUES " &
            "(1, 1, '18', 'S', 'O', 'N', 10, 20260310, 20260305, 'F001', 'Fornitore Uno Srl', 'A-17', 'EUR', 122), (2, 2, '18', 'S', 'O', 'N', 10, 20260312, 20260311, 'F001', 'Fornitore Uno Srl', 'A-18', 'EUR', 61)",
        "INSERT INTO DRF1 (DocEntry, LineNum, Dscription, AcctCode, LineTotal, VatGroup, VatSum, GTotal, Currency) VALUES " &
            "(1, 0, 'Merce', '6010', 100, 'A22', 22, 122, 'EUR'), (2, 0, 'Merce', '6010', 50, 'A22', 11, 61, 'EUR')"}

    Shared Function Avvia(ParamArray righe As String()) As Ring.CatchEvents
        Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        For Each istruzione As String In {"INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('F001', 'Fornitore Uno Srl', 'S'), ('C001', 'Cliente Uno Spa', 'C')",
                         "INSERT INTO OACT (AcctCode, AcctName, FormatCode, Postable) VALUES ('6010', 'Acquisti merci', '6010', 'Y'), ('6011', 'Fatture da ricevere', '6011', 'Y'), ('4010', 'Ricavi', '4010', 'Y')",
                         "INSERT INTO OVTG (Code, Name, Rate, Category) VALUES ('A22', 'IVA 22% acquisti', 22, 'I'), ('V22', 'IVA 22% vendite', 22, 'O')"}.Concat(righe)
            Azienda.Esegui(istruzione)
        Next
        Ring.Servizi.Context.Load()
        Ring.Servizi.Context.LoadRingParams()
        Avvio.Passo("SetEventFilters")
        Avvio.Passo("CreateMenu")
        Return New Ring.CatchEvents()
    End Function

    Shared Sub Chiudi(catcher As Ring.CatchEvents)
        Avvio.Stacca(catcher)
        Avvio.Passo("RemoveMenu")
    End Sub

    Shared Function Valore(sql As String) As Object
        Return B1Helper.ExecuteQuery(sql).Fields.Item(0).Value
    End Function

    ''' <summary>The last printed line holding this text.</summary>
    Shared Function Riga(uscita As String, testo As String) As String
        Return uscita.Split({vbLf}, StringSplitOptions.None).Last(Function(r) r.Contains(testo)).TrimEnd()
    End Function

End Class
