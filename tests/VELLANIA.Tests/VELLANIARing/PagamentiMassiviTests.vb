Imports System.Xml.Linq
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports Xunit

''' <summary>
''' Mass payments and the catchers of the client's payment forms, on a company the DB upgrade has
''' installed the add-on on, with a house bank (10201), two suppliers and a customer with their bank accounts, and open
''' instalments: A/P invoice 1 of F001 in two of 610 (due 15/12/2026 and 15/01/2027), 2 of F002 of 500 (20/12), 3 of F001
''' of 300 whose payment is blocked, 4 of F001 of 300 (30/12); A/R invoice 1 of C001 in two of 500.
''' </summary>
<Collection("Azienda")>
Public Class PagamentiMassiviTests

    Private Const USCITA As String = "BRABENEX_PagMassivUsc"

    Private Shared Function Prepara(Optional utente As String = "manager") As SAPbouiCOM.Application
        Dim app = Avvio.NuovaAzienda(utente)
        Avvio.AggiornaDb()
        For Each istruzione In {
            "INSERT INTO OACT (AcctCode, AcctName, Postable, Finanse) VALUES ('10201', 'Banca c/c', 'Y', 'Y')",
            "INSERT INTO ODSC (BankCode, BankName) VALUES ('03069', 'Banca Uno')",
            "INSERT INTO DSC1 (AbsEntry, BankCode, Account, IBAN, GLAccount, BankKey, SwiftNum) VALUES (1, '03069', '100', 'IT60X0542811101000000123456', '10201', '03069', 'BCITITMM')",
            "INSERT INTO OCRD (CardCode, CardName, CardType, CmpPrivate, Country, LicTradNum, BankCode, DflAccount, DflIBAN) VALUES ('F001', 'Alfa Srl', 'S', 'C', 'IT', '01234567897', '03069', '555', 'IT02L1234512345123456789012'), ('F002', 'Beta Spa', 'S', 'C', 'IT', '09876543210', '03069', '777', 'IT40S0542811101000000654321'), ('C001', 'Gamma Srl', 'C', 'C', 'IT', '11122233344', '', '', '')",
            "INSERT INTO OCRB (CardCode, LineNum, BankCode, Account, IBAN) VALUES ('F001', 0, '03069', '555', 'IT02L1234512345123456789012'), ('F002', 0, '03069', '777', 'IT40S0542811101000000654321')",
            "INSERT INTO OCTG (GroupNum, PymntGroup) VALUES (1, '30 gg')",
            "INSERT INTO OCRG (GroupCode, GroupName, GroupType) VALUES (101, 'Fornitori', 'S'), (102, 'Clienti', 'C')",
            "INSERT INTO OPYM (PayMethCod, Descript, Type, BnkActKey, GLAccount, BankTransf) VALUES ('BONIF', 'Bonifico', 'O', 1, '10201', 'T'), ('BONIFI', 'Bonifico in entrata', 'I', 1, '10201', 'T')",
            "INSERT INTO NNM1 (Series, ObjectCode, SeriesName, Indicator, Locked) VALUES (15, '46', 'Primario', 'Default', 'N'), (16, '24', 'Primario', 'Default', 'N')",
            "INSERT INTO ONNM (ObjectCode, DfltSeries) VALUES ('46', 15), ('24', 16)",
            "INSERT INTO OFPR (AbsEntry, Code, Indicator, F_RefDate, T_RefDate) VALUES (1, '2026', 'Default', 20260101, 20261231)",
            "INSERT INTO OPCH (DocEntry, DocNum, ObjType, CardCode, CardName, NumAtCard, TaxDate, DocCur, DocTotal, PaidToDate, PayBlock, PeyMethod, Installmnt, GroupNum) VALUES (1, 1, '18', 'F001', 'Alfa Srl', 'FA-101', 20261031, 'EUR', 1220, 0, 'N', 'BONIF', 2, 1), (2, 2, '18', 'F002', 'Beta Spa', 'B-55', 20261104, 'EUR', 500, 0, 'N', 'BONIF', 1, 1), (3, 3, '18', 'F001', 'Alfa Srl', 'FA-107', 20261109, 'EUR', 300, 0, 'Y', 'BONIF', 1, 1), (4, 4, '18', 'F001', 'Alfa Srl', 'FA-112', 20261119, 'EUR', 300, 0, 'N', 'BONIF', 1, 1)",
            "INSERT INTO PCH6 (DocEntry, InstlmntID, ObjType, DueDate, InsTotal, PaidToDate, Status) VALUES (1, 1, '18', 20261215, 610, 0, 'O'), (1, 2, '18', 20270115, 610, 0, 'O'), (2, 1, '18', 20261220, 500, 0, 'O'), (3, 1, '18', 20261225, 300, 0, 'O'), (4, 1, '18', 20261230, 300, 0, 'O')",
            "INSERT INTO OINV (DocEntry, DocNum, ObjType, CardCode, CardName, TaxDate, DocCur, DocTotal, PaidToDate, PayBlock, PeyMethod, Installmnt, GroupNum) VALUES (1, 1, '13', 'C001', 'Gamma Srl', 20261101, 'EUR', 1000, 0, 'N', 'BONIFI', 2, 1)",
            "INSERT INTO INV6 (DocEntry, InstlmntID, ObjType, DueDate, InsTotal, PaidToDate, Status) VALUES (1, 1, '13', 20261201, 500, 0, 'O'), (1, 2, '13', 20270101, 500, 0, 'O')"}
            Azienda.Esegui(istruzione)
        Next
        Return app
    End Function

    Private Shared Function Schermata(tipo As String) As SAPbouiCOM.Form
        Return AddOn.sboApp.Forms.Cast(Of SAPbouiCOM.Form).Last(Function(f) f.TypeEx = tipo)
    End Function

    Private Shared Function Griglia(tipo As String) As SAPbouiCOM.DataTable
        Return CType(Schermata(tipo).Items.Item("grdPagamen").Specific, SAPbouiCOM.Grid).DataTable
    End Function

    Private Shared Function Valore(sql As String) As Object
        Return B1Helper.ExecuteQuery(sql).Fields.Item(0).Value
    End Function

    Private Shared Function Dopo(inizio As Integer) As String
        Return Azienda.Uscita.ToString().Substring(inizio)
    End Function

    ''' <summary>
    ''' The mass outgoing payments screen opens on suppliers, its combos listing the outgoing payment methods and the suppliers' groups; the
    ''' open, unblocked A/P instalments are listed by due date; registering three of them makes one vendor payment
    ''' a supplier in one transaction (F001: 610 + 610 = 1220 on instalments 1 and 2 of invoice 1; F002: 500), and those
    ''' instalments are then paid.
    ''' </summary>
    <Fact>
    Public Sub Uscita_RegistraUnPagamentoPerFornitore()
        Prepara()
        Dim frm As New Ring.frmPagamentiMassiviUscita()
        Dim valori = Function(uid As String) String.Join(",", CType(Schermata(USCITA).Items.Item(uid).Specific, SAPbouiCOM.ComboBox).ValidValues.Cast(Of SAPbouiCOM.ValidValue).Select(Function(v) v.Value))
        Assert.Equal({",BONIF", ",101"}, {valori("cboPagamen"), valori("51")})
        Azienda.Sessione($"press {USCITA} cmdCarDoc")
        Dim dt = Griglia(USCITA)
        Assert.Equal({"1/1", "2/1", "4/1", "1/2"}, Enumerable.Range(0, dt.Rows.Count).Select(Function(i) $"{dt.GetValue("DocEntry", i)}/{dt.GetValue("NumRata", i)}"))

        Azienda.Sessione($"set {USCITA} grdPagamen/Sel/0 Y", $"set {USCITA} grdPagamen/Sel/1 Y", $"set {USCITA} grdPagamen/Sel/3 Y",
                         $"set {USCITA} txtDataBon 20261215", $"set {USCITA} cboConto 10201", $"set {USCITA} txtRiferim RIF-DIC",
                         "answer 1", $"press {USCITA} cmdRegPaga", "answer 2")

        Dim pagamenti = B1Helper.ExecuteQuery("SELECT CardCode || ' ' || TrsfrSum || ' ' || TrsfrAcct || ' ' || Series || ' ' || (SELECT GROUP_CONCAT(InstId || ':' || SumApplied) FROM VPM2 WHERE VPM2.DocNum = OVPM.DocEntry) FROM OVPM ORDER BY DocEntry")
        Dim righe As New List(Of String)
        While Not pagamenti.EoF
            righe.Add(pagamenti.Fields.Item(0).Value)
            pagamenti.MoveNext()
        End While
        Assert.Equal({"F001 1220 10201 15 1:610,2:610", "F002 500 10201 15 1:500"}, righe)
        Assert.Equal("C", Valore("SELECT DocStatus FROM OPCH WHERE DocEntry = 1"))
        Assert.Equal("O", Valore("SELECT Status FROM PCH6 WHERE DocEntry = 4"))
        frm.Close()
    End Sub

    ''' <summary>
    ''' What registering rests on: without a transfer date nothing is posted; "one payment per instalment" splits F001's
    ''' two instalments into two payments; a user who lacks the PAMASUR permission gets no registration button (nor the
    ''' batch menu), one who has it in full does.
    ''' </summary>
    <Theory>
    <InlineData("senzaData")>
    <InlineData("perRata")>
    <InlineData("utente")>
    <InlineData("utenteAutorizzato")>
    Public Sub Uscita_RegoleDellaRegistrazione(caso As String)
        Prepara(If(caso.StartsWith("utente"), "utente", "manager"))
        If caso = "utenteAutorizzato" Then Azienda.Esegui("INSERT INTO USR3 (UserLink, PermId, Permission) VALUES (2, 'BRABENEX_RING_PAMASUR', 'F')")
        Dim frm As New Ring.frmPagamentiMassiviUscita()
        Dim inizio = Azienda.Uscita.ToString().Length
        Azienda.Sessione($"press {USCITA} cmdCarDoc", $"set {USCITA} grdPagamen/Sel/0 Y", $"set {USCITA} grdPagamen/Sel/3 Y",
                         $"set {USCITA} cboConto 10201", If(caso = "perRata", $"set {USCITA} 47 Y", "#"), If(caso = "senzaData", "#", $"set {USCITA} txtDataBon 20261215"))
        Select Case caso
            Case "senzaData", "perRata"
                Azienda.Sessione("answer 1", $"press {USCITA} cmdRegPaga", "answer 2")
                Assert.Equal(If(caso = "perRata", 2, 0), CInt(Valore("SELECT COUNT(*) FROM OVPM")))
                Assert.Equal(caso = "senzaData", Dopo(inizio).Contains("Indicare la data del bonifico."))
            Case Else
                Assert.Equal(caso = "utenteAutorizzato", Schermata(USCITA).Items.Item("cmdRegPaga").Enabled)
                Azienda.Sessione($"rclick {USCITA} grdPagamen/Sel/0", "answer 1", "menu mnuBRABENEX_DistintaPM_Genera", "answer 1")
                Assert.Equal(caso = "utenteAutorizzato", Dopo(inizio).Contains("Generata distinta numero"))
        End Select
        frm.Close()
    End Sub

    ''' <summary>
    ''' ValidaRegistraPagamento: an amount of 0 or above the instalment's residual is refused, and so are instalments of
    ''' more than one batch, or of a batch with ones of none; one batch alone passes.
    ''' </summary>
    <Fact>
    Public Sub Uscita_ValidaRegistraPagamento()
        Dim rata = Function(importo As Decimal, distinta As String) New Ring.BO.DtoPagamentoMassivoUscita With {.ImportoPagamento = importo, .ResiduoRata = 100, .IdDistinta = distinta}
        Dim msg As String = ""
        Assert.False(Ring.ServiziPagamentoMassivoUscita.ValidaRegistraPagamento({rata(0, "")}, msg))
        Assert.Equal("Indicare l'importo del pagamento.", msg)
        Assert.False(Ring.ServiziPagamentoMassivoUscita.ValidaRegistraPagamento({rata(100.01D, "")}, msg))
        Assert.Equal("L'importo del pagamento supera il residuo.", msg)
        Assert.False(Ring.ServiziPagamentoMassivoUscita.ValidaRegistraPagamento({rata(50, "00000001"), rata(50, "")}, msg))
        Assert.Equal("In presenza di una distinta le rate selezionate devono riguardare una sola distinta.", msg)
        Assert.True(Ring.ServiziPagamentoMassivoUscita.ValidaRegistraPagamento({rata(100, "00000001"), rata(50, "00000001")}, msg))
    End Sub

    ''' <summary>
    ''' A batch made from two instalments (00000001), a third added by its number, one removed (not all: that is
    ''' refused), unlocked, found again in the list of open batches; paying the whole batch closes it; another batch is
    ''' deleted with its instalments.
    ''' </summary>
    <Fact>
    Public Sub Distinte_GeneraAggiungiRimuoviChiudiElimina()
        Prepara()
        Dim frm As New Ring.frmPagamentiMassiviUscita()
        Dim rateDistinta = Function(id As String) CInt(Valore($"SELECT COUNT(*) FROM ""@BRABENEX_RINGDISPMDE"" WHERE U_IdDistinta = '{id}'"))
        Azienda.Sessione($"press {USCITA} cmdCarDoc", $"set {USCITA} grdPagamen/Sel/0 Y", $"set {USCITA} grdPagamen/Sel/1 Y",
                         $"rclick {USCITA} grdPagamen/Sel/0", "answer 1", "menu mnuBRABENEX_DistintaPM_Genera", "answer 1")
        Assert.Contains("Generata distinta numero: 00000001", Azienda.Uscita.ToString())
        Assert.Equal(1110.0, CDbl(Valore("SELECT SUM(U_Importo) FROM ""@BRABENEX_RINGDISPMDE"" WHERE U_IdDistinta = '00000001'")))

        Azienda.Sessione($"press {USCITA} cmdCarDoc", $"set {USCITA} grdPagamen/Sel/3 Y", $"rclick {USCITA} grdPagamen/Sel/3",
                         "menu mnuBRABENEX_DistintaPM_AggiungiRate", "set @last txtInput 1", "answer 1", "press @last cmdConferm")
        Assert.Equal(3, rateDistinta("00000001"))

        Dim inizio = Azienda.Uscita.ToString().Length
        Azienda.Sessione($"press {USCITA} cmdCarDoc", $"press {USCITA} cmdSelTutt", $"set {USCITA} grdPagamen/Sel/2 N", $"rclick {USCITA} grdPagamen/Sel/0", "answer 1", "menu mnuBRABENEX_DistintaPM_RimuoviRate")
        Assert.Contains("Non è possibile rimuovere TUTTE le rate dalla distinta 00000001", Dopo(inizio))
        Azienda.Sessione($"press {USCITA} cmdDeselTu", $"set {USCITA} grdPagamen/Sel/3 Y", $"rclick {USCITA} grdPagamen/Sel/3", "answer 1", "menu mnuBRABENEX_DistintaPM_RimuoviRate")
        Assert.Equal(2, rateDistinta("00000001"))

        Azienda.Sessione($"press {USCITA} 44", "select @last grdDoc 0", "press @last cmdOk", $"press {USCITA} cmdCarDoc",
                         $"press {USCITA} cmdSelTutt", $"rclick {USCITA} grdPagamen/Sel/0", "answer 1", "menu mnuBRABENEX_DistintaPM_Sblocca")
        Assert.Equal("00000001", Schermata(USCITA).DataSources.UserDataSources.Item("UDS_15").Value)
        Assert.Equal(2, Griglia(USCITA).Rows.Count)
        Assert.Equal("N", Valore("SELECT U_Bloccata FROM ""@BRABENEX_RINGDISPMTE"" WHERE Code = '00000001'"))
        Azienda.Sessione($"set {USCITA} txtDataBon 20261215", $"set {USCITA} cboConto 10201", "answer 1", $"press {USCITA} cmdRegPaga", "answer 2")
        Assert.Equal("Y", Valore("SELECT U_Chiusa FROM ""@BRABENEX_RINGDISPMTE"" WHERE Code = '00000001'"))
        Assert.Equal(1110.0, CDbl(Valore("SELECT SUM(TrsfrSum) FROM OVPM")))

        Azienda.Sessione($"set {USCITA} txtDistint ", $"press {USCITA} cmdCarDoc", $"set {USCITA} grdPagamen/Sel/0 Y", $"rclick {USCITA} grdPagamen/Sel/0",
                         "answer 1", "menu mnuBRABENEX_DistintaPM_Genera", "answer 1", $"press {USCITA} cmdCarDoc", $"set {USCITA} grdPagamen/Sel/0 Y",
                         $"rclick {USCITA} grdPagamen/Sel/0", "answer 1", "menu mnuBRABENEX_DistintaPM_Elimina")
        Assert.Equal(0, CInt(Valore("SELECT COUNT(*) FROM ""@BRABENEX_RINGDISPMTE"" WHERE Code = '00000002'")))
        Assert.Equal(0, rateDistinta("00000002"))
        frm.Close()
    End Sub

    ''' <summary>
    ''' The batch filter stands alone, an unknown batch is refused, and instalments are added only to a batch that exists.
    ''' </summary>
    <Fact>
    Public Sub Distinte_FiltriEBatchSconosciuta()
        Prepara()
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RINGDISPMTE"" (Code, Name, U_Bloccata, U_Chiusa, U_TipoPag) VALUES ('00000005', '00000005', 'N', 'N', 'U')")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RINGDISPMDE"" (Code, Name, U_IdDistinta, U_ObjType, U_DocEntry, U_InstallmentId, U_Importo) VALUES ('00000001', '00000001', '00000005', '18', 4, 1, 300)")
        Dim frm As New Ring.frmPagamentiMassiviUscita()
        Dim inizio = Azienda.Uscita.ToString().Length
        Azienda.Sessione($"set {USCITA} txtDistint 00000009", $"press {USCITA} cmdCarDoc", $"set {USCITA} txtDistint 00000005", $"set {USCITA} txtCodBp F001",
                         $"press {USCITA} cmdCarDoc", $"set {USCITA} txtDistint ", $"press {USCITA} cmdCarDoc", $"set {USCITA} grdPagamen/Sel/0 Y",
                         $"rclick {USCITA} grdPagamen/Sel/0", "menu mnuBRABENEX_DistintaPM_AggiungiRate", "set @last txtInput 7", "press @last cmdConferm")
        Dim testo = Dopo(inizio)
        Assert.Contains("Distinta sconosciuta.", testo)
        Assert.Contains("Non è possibile utilizzare il filtro distinta contemporaneamente ad altri filtri.", testo)
        Assert.Contains("Distinta non esistente.", testo)
        frm.Close()
    End Sub

    ''' <summary>
    ''' The SEPA payment request of a batch of all four instalments, grouped as the settings store it (PMURGFSE): N one
    ''' transfer an instalment (610, 500, 300, 610), D one a document (invoice 1: 1220), F one a supplier (F001: 1520);
    ''' the grouping shows on the screen, the file holds the total 2020, and the batch is then locked on the house bank's
    ''' account with the execution date. A grouping the user chooses instead (scelta) makes the file and is saved as the
    ''' default (salvato) when the screen closes.
    ''' </summary>
    <Theory>
    <InlineData("N", "23", "610 500 300 610", "23", "N")>
    <InlineData("D", "1000006", "1220 500 300", "1000006", "D")>
    <InlineData("F", "25", "1520 500", "25", "F")>
    <InlineData("N", "23", "1520 500", "25", "F")>
    Public Sub FileSepa_RaggruppamentoDaiParametri(codice As String, opzione As String, importi As String, scelta As String, salvato As String)
        Prepara()
        Dim cartella = IO.Path.Combine(IO.Path.GetTempPath(), "sepa-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(cartella)
        Azienda.Esegui($"UPDATE OADM SET XmlPath = '{cartella}'")
        Azienda.Esegui($"INSERT INTO ""@BRABENEX_RINGPARAMS"" (Code, Name, U_ValoreStringa) VALUES ('PMURGFSE', 'PMURGFSE', '{codice}')")
        Ring.Servizi.Context.LoadRingParams()
        Dim frm As New Ring.frmPagamentiMassiviUscita()
        Azienda.Sessione($"press {USCITA} cmdCarDoc", $"press {USCITA} cmdSelTutt", $"press {USCITA} 43")
        Assert.Contains("L'operazione è supportata solo a fronte di una singola distinta.", Azienda.Uscita.ToString())
        Azienda.Sessione($"rclick {USCITA} grdPagamen/Sel/0", "answer 1", "menu mnuBRABENEX_DistintaPM_Genera", "answer 1",
                         $"set {USCITA} txtDistint 1", $"press {USCITA} cmdCarDoc", $"press {USCITA} cmdSelTutt", $"press {USCITA} 43",
                         "set @last txtDataEs 20261218", "set @last cboMetPag TRF", "set @last cboBanca 1", "set @last 24 SUPP")
        Assert.True(CType(Schermata("BRABENEX_PagMaUscSepa").Items.Item(opzione).Specific, SAPbouiCOM.OptionBtn).Selected)
        Azienda.Sessione($"press @last {scelta}", "answer 1", "press @last cmdOk", "answer 2")
        Assert.Equal(salvato, Valore("SELECT U_ValoreStringa FROM ""@BRABENEX_RINGPARAMS"" WHERE Code = 'PMURGFSE'"))

        Dim file = XDocument.Load(IO.Directory.GetFiles(IO.Path.Combine(cartella, "FilesSEPA")).Single())
        Dim ns As XNamespace = "urn:CBI:xsd:CBIPaymentRequest.00.04.01"
        Assert.Equal("2020", file.Descendants(ns + "CtrlSum").Single().Value)
        Assert.Equal(importi, String.Join(" ", file.Descendants(ns + "InstdAmt").Select(Function(e) e.Value)))
        Assert.Equal("Y 10201 20261218", Valore("SELECT U_Bloccata || ' ' || U_ContoBancaInt || ' ' || U_DataRichEsec FROM ""@BRABENEX_RINGDISPMTE"" WHERE Code = '00000001'"))
        Assert.False(Schermata(USCITA).Items.Item("43").Enabled)
        frm.Close()
        IO.Directory.Delete(cartella, True)
    End Sub

    ''' <summary>
    ''' A company address of 80 characters fills the SEPA file's first address line with its first 70 and goes on
    ''' in the second.
    ''' </summary>
    <Fact>
    Public Sub FileSepa_IndirizzoLungoSuDueRighe()
        Prepara()
        Dim cartella = IO.Path.Combine(IO.Path.GetTempPath(), "sepa-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(cartella)
        Azienda.Esegui($"UPDATE OADM SET XmlPath = '{cartella}', CompnyAddr = 'Centro Direzionale Milano Due, Palazzo Canova, Scala B, Piano 3 - 20054 Segrate MI'")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RINGPARAMS"" (Code, Name, U_ValoreStringa) VALUES ('PMURGFSE', 'PMURGFSE', 'N')")
        Ring.Servizi.Context.LoadRingParams()
        Dim frm As New Ring.frmPagamentiMassiviUscita()
        Azienda.Sessione($"press {USCITA} cmdCarDoc", $"press {USCITA} cmdSelTutt", $"rclick {USCITA} grdPagamen/Sel/0", "answer 1", "menu mnuBRABENEX_DistintaPM_Genera", "answer 1",
                         $"set {USCITA} txtDistint 1", $"press {USCITA} cmdCarDoc", $"press {USCITA} cmdSelTutt", $"press {USCITA} 43",
                         "set @last txtDataEs 20261218", "set @last cboMetPag TRF", "set @last cboBanca 1", "set @last 24 SUPP", "answer 1", "press @last cmdOk", "answer 2")
        Dim file = XDocument.Load(IO.Directory.GetFiles(IO.Path.Combine(cartella, "FilesSEPA")).Single())
        Dim ns As XNamespace = "urn:CBI:xsd:CBIPaymentRequest.00.04.01"
        Assert.Equal({"Centro Direzionale Milano Due, Palazzo Canova, Scala B, Piano 3 - 2005", "4 Segrate MI"},
                     file.Descendants(ns + "Dbtr").Descendants(ns + "AdrLine").Select(Function(e) e.Value))
        frm.Close()
        IO.Directory.Delete(cartella, True)
    End Sub

    ''' <summary>
    ''' An incoming payment of 495 on a customer's instalment of 500 takes the remaining 5 as discount and pays the
    ''' instalment in full; a payment above the residual is refused.
    ''' </summary>
    <Fact>
    Public Sub Entrata_PagamentoConSconto()
        Prepara()
        Dim frm As New Ring.frmPagamentiMassiviEntrata()
        Const ENTRATA As String = "BRABENEX_PagMassivEnt"
        Dim inizio = Azienda.Uscita.ToString().Length
        Azienda.Sessione($"press {ENTRATA} cmdCarDoc", $"set {ENTRATA} grdPagamen/Sel/0 Y", $"set {ENTRATA} grdPagamen/TotPag/0 500.01")
        Assert.Contains("L'importo del pagamento non può superare il residuo della rata.", Dopo(inizio))
        Azienda.Sessione($"set {ENTRATA} grdPagamen/TotPag/0 495", $"set {ENTRATA} txtDataBon 20261215", $"set {ENTRATA} txtRiferim INC",
                         "answer 1", $"press {ENTRATA} cmdRegPaga", "answer 1", "answer 2")
        Assert.Equal(5.0, CDbl(Griglia(ENTRATA).GetValue("ImpSconto", 0)))
        Assert.Equal("C001 495 10201 16 13:1:495:5", Valore("SELECT CardCode || ' ' || TrsfrSum || ' ' || TrsfrAcct || ' ' || Series || ' ' || InvType || ':' || InstId || ':' || SumApplied || ':' || DcntSum FROM ORCT JOIN RCT2 ON RCT2.DocNum = ORCT.DocEntry"))
        Assert.Equal("500 C", Valore("SELECT PaidToDate || ' ' || Status FROM INV6 WHERE DocEntry = 1 AND InstlmntID = 1"))
        frm.Close()
    End Sub

    ''' <summary>On the client's outgoing payment (426) ticking a payment-blocked A/P invoice is refused; another is ticked.</summary>
    <Fact>
    Public Sub PagamentoUscita_FatturaBloccataRifiutata()
        Prepara()
        Dim catcher As New Ring.CatchEvents()
        Try
            Dim inizio = Azienda.Uscita.ToString().Length
            Azienda.Sessione("form 426", "set 426 5 F001", "set 426 20/0/1 3", "set 426 20/45/1 18", "set 426 20/10000127/1 Y")
            Dim matrice = CType(Schermata("426").Items.Item("20").Specific, SAPbouiCOM.Matrix)
            Dim spunta = Function() CType(matrice.Columns.Item("10000127").Cells.Item(1).Specific, SAPbouiCOM.CheckBox).Checked
            Assert.Contains("La fattura selezionata risulta bloccata.", Dopo(inizio))
            Assert.False(spunta())
            Azienda.Sessione("set 426 20/0/1 1", "set 426 20/10000127/1 Y", "close 426")
            Assert.True(spunta())
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    ''' <summary>
    ''' After a payment is added on 426 (outgoing) or 170 (incoming), the settings enabled for that direction, the user
    ''' is asked for the bank charges and the journal entry opens prefilled from the payment (dates, number, reference, the
    ''' settings' transaction code, the partner's name, the transfer account); not enabled, nothing is asked.
    ''' </summary>
    <Theory>
    <InlineData("426", "OBABILPU", True)>
    <InlineData("170", "OBABILPI", True)>
    <InlineData("426", "OBABILPI", False)>
    Public Sub OneriBancari_PrimaNotaPrecompilata(forma As String, parametro As String, chiesto As Boolean)
        Prepara()
        Azienda.Esegui("INSERT INTO OTRC (TrnsCode, TrnsCodDsc) VALUES ('GIR', 'Giroconto'), ('SPB', 'Spese bancarie')")
        Azienda.Esegui($"INSERT INTO ""@BRABENEX_RINGPARAMS"" (Code, Name, U_ValoreStringa) VALUES ('{parametro}', '{parametro}', 'S'), ('OBCAUSAL', 'OBCAUSAL', 'SPB')")
        Ring.Servizi.Context.LoadRingParams()
        Dim catcher As New Ring.CatchEvents()
        Try
            Azienda.Sessione($"form {forma}", $"set {forma} 5 {If(forma = "426", "F002", "C001")}", $"set {forma} 6 20261215", $"set {forma} 102 20261216",
                             $"set {forma} 8 RIF-53", $"set {forma} 39 10201", "answer 1", $"press {forma} 1")
            Assert.Equal(chiesto, Azienda.Uscita.ToString().Contains("Si desidera inserire gli oneri bancari ?"))
            Assert.Equal(chiesto, AddOn.sboApp.Forms.Cast(Of SAPbouiCOM.Form).Any(Function(f) f.TypeEx = "392"))
            If chiesto Then
                Dim pn = Schermata("392")
                Dim campo = Function(uid As String) CType(pn.Items.Item(uid).Specific, Object).Value.ToString()
                Assert.Equal({"20261215", "20261216", "1", "RIF-53", "SPB", If(forma = "426", " Beta Spa", " Gamma Srl"), "10201"},
                             {"6", "102", "7", "8", "9", "10", "39"}.Select(campo))
                pn.Close()
            End If
            Schermata(forma).Close()
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

End Class
