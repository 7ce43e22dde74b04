Imports System.Net
Imports VELLANIA.Ring.DAL
Imports Xunit

''' <summary>
''' The settings screen with every tab, the BP and account-grouping authorisations per user, the attachment
''' attributes table, and the BP rights they give on data load, choose-from-lists and report grids, on a
''' company the add-on's DB upgrade has prepared. Business partners: C001 and F001 have property 1, C002 and C003 none.
''' </summary>
<Collection("Azienda")>
Public Class ParametriAutorizzazioniTests

    Private App As SAPbouiCOM.Application

    Private Sub Nuova(Optional utente As String = "manager")
        App = Avvio.NuovaAzienda(utente)
        Avvio.AggiornaDb()
        Azienda.Esegui("INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('C001', 'Cliente Uno', 'C'), ('C002', 'Cliente Due', 'C'), ('C003', 'Cliente Tre', 'C'), ('F001', 'Fornitore Uno', 'S')")
        Azienda.Esegui("UPDATE OCRD SET " & String.Join(", ", Enumerable.Range(1, 64).Select(Function(i) $"QryGroup{i} = 'N'")))
        Azienda.Esegui("UPDATE OCRD SET QryGroup1 = 'Y' WHERE CardCode IN ('C001', 'F001')")
    End Sub

    Private Function Uscita(da As Integer) As String
        Return Azienda.Uscita.ToString().Substring(da)
    End Function

    ''' <summary>
    ''' Every tab is shown and filled (the previous year's credit typed 12.345,67), the SMTP test mail reaches the mail server
    ''' on this machine, the connection string is pasted; the save is refused while the purchase date range lacks its end and
    ''' while the pasted connection has no credentials (nothing written), then saved to the settings table and handed to the add-on's context.
    ''' </summary>
    <Fact>
    Public Sub Parametri_TutteLeSchede_Salvate()
        Nuova()
        Azienda.Esegui("UPDATE OUSR SET E_Mail = 'manager@azienda.it' WHERE USER_CODE = 'manager'")
        Dim posta As New ServerPosta()
        Dim f As New Ring.frmParametri()
        f.Show()
        Azienda.Sessione("set BRABENEX_ParametriStampeFiscali txtAnno 2024", "set BRABENEX_ParametriStampeFiscali cboModalit T", "set BRABENEX_ParametriStampeFiscali txtCredPre 12.345,67",
                         "press BRABENEX_ParametrRing fldArchivi", "press BRABENEX_ParametrRing fldInRiFat", "set BRABENEX_ParametriInvioRiepilogoFatturato txtIRFOGMA Fatturato del mese",
                         "press BRABENEX_ParametrRing fldServer", "set BRABENEX_ParametriServer txtServer 127.0.0.1", $"set BRABENEX_ParametriServer txtPorta {posta.Porta}",
                         "press BRABENEX_ParametriServer cmdMailTes", "answer 1", "press BRABENEX_ParametriServer 21",
                         "press BRABENEX_ParametrRing fldControl", "set BRABENEX_ParametriControlli chkCOACQRN Y", "set BRABENEX_ParametriControlli txtCOACQD1 20240101",
                         "press BRABENEX_ParametrRing fldOnBanca", "press BRABENEX_ParametrRing fldServizi", "press BRABENEX_ParametrRing fldRatei", "press BRABENEX_ParametrRing fldPagMass",
                         "press BRABENEX_ParametrRing fldAutorBP", "set BRABENEX_ParametriAutorizzazioniBP chkABABILI Y", "press BRABENEX_ParametriAutorizzazioniBP cmdOk")

        Assert.Contains("e-mail inviata con successo.", Azienda.Uscita.ToString())
        Dim mail = posta.Ricevuto.Result
        Assert.Contains("RCPT TO:<manager@azienda.it>", mail)
        Assert.Contains("Subject: Test invio e-mail da Addon Ring", mail)
        Assert.Contains("Specificare l'intervallo di date per i documenti di acquisto.", Azienda.Uscita.ToString())
        Assert.Equal("", ParametriDM.CaricaParametri().ServerSmtp.Server)

        Dim prima = Azienda.Uscita.ToString().Length
        Azienda.Sessione("press BRABENEX_ParametrRing fldControl", "set BRABENEX_ParametriControlli txtCOACQD2 20241231", "press BRABENEX_ParametriControlli cmdOk")
        Assert.Contains("Server, connessione database: impostare le credenziali accesso.", Uscita(prima))
        Azienda.Sessione("press BRABENEX_ParametrRing fldServer", "set BRABENEX_ParametriServer txtDbUtent sa", "set BRABENEX_ParametriServer txtDbPassw segreto", "press BRABENEX_ParametriServer cmdOk")

        Assert.Contains("Operazione terminata.", Uscita(prima))
        Assert.False(App.Forms.Cast(Of SAPbouiCOM.Form).Any(Function(x) x.TypeEx.StartsWith("BRABENEX_Parametr")))
        Dim p = ParametriDM.CaricaParametri()
        Assert.Equal((2024, "Trimestrale", 12345.67D), (p.StampeFiscali.AnnoInizio, p.LiquidazioneIVA.Modalita.ToString(), p.LiquidazioneIVA.CreditoAnnoPrecedente))
        Assert.Equal(("127.0.0.1", posta.Porta, "Fatturato del mese"), (p.ServerSmtp.Server, p.ServerSmtp.Porta, p.InvioRiepilogoFatturato.OggettoMail))
        Assert.Equal(($"Driver={{Sql Server Native Client 11.0}};SERVER=;DATABASE={SAPbobsCOM.StandIn.CompanyDB};", "sa"), (p.ConnessioneDb.StringaConnessione, p.ConnessioneDb.Utente))
        Assert.Equal((#1/1/2024#, #12/31/2024#), (p.Controlli.DataAcqInizio.Value, p.Controlli.DataAcqFine.Value))
        Assert.True(p.AutorizzazioniBp.Abilitate)
        Assert.True(Ring.Servizi.Context.RingParams.AutorizzazioniBp.Abilitate)
    End Sub

    ''' <summary>
    ''' The user's BP rights: property 1 (C001, F001), C002 included, F001 excluded give C001 and C002. A partner both
    ''' included and excluded (typed in lower case) is refused and nothing is saved.
    ''' </summary>
    <Fact>
    Public Sub AutorizzazioniBp_SalvateDopoIControlli()
        Nuova()
        Dim f As New Ring.frmParamAutorizBpUtente()
        f.Show()
        Azienda.Sessione("select @last grdUtenti 0", "set @last chkAbilRes Y", "set @last grdProprie/Sel/0 Y",
                         "rclick @last grdBpInclu", "menu 1292", "set BRABENEX_ParAutoBpUte grdBpInclu/CardCode/0 C002",
                         "rclick @last grdBpEsclu", "menu 1292", "set BRABENEX_ParAutoBpUte grdBpEsclu/CardCode/0 c002", "press BRABENEX_ParAutoBpUte cmdOk")

        Assert.Contains("Il bp C002 è indicato sia nella lista dei bp inclusi che dei bp esclusi.", Azienda.Uscita.ToString())
        Assert.False(UtenteDM.GetByKey(2).AbilitaRestrizioniBp)

        Azienda.Sessione("set BRABENEX_ParAutoBpUte grdBpEsclu/CardCode/0 F001", "press BRABENEX_ParAutoBpUte cmdOk", "close BRABENEX_ParAutoBpUte")
        Dim u = UtenteDM.GetByKey(2)
        Assert.True(u.RestrizioniBpAttive)
        Assert.Equal({"C001", "C002"}, u.BpConsentiti.OrderBy(Function(c) c))
    End Sub

    ''' <summary>
    ''' After a save the user still shown is given property 1, another user (Zeta) is shown, then this one again: the
    ''' property is kept and saved.
    ''' </summary>
    <Fact>
    Public Sub AutorizzazioniBp_ModificaDopoIlSalvataggio_Salvata()
        Nuova()
        Azienda.Esegui("INSERT INTO OUSR (USERID, USER_CODE, U_NAME, SUPERUSER, GROUPS, Locked) VALUES (3, 'zeta', 'Zeta', 'N', 0, 'N')")
        Dim f As New Ring.frmParamAutorizBpUtente()
        f.Show()
        Azienda.Sessione("select @last grdUtenti 0", "set @last chkAbilRes Y", "press @last cmdOk", "set @last grdProprie/Sel/0 Y",
                         "select @last grdUtenti 1", "select @last grdUtenti 0", "press @last cmdOk", "close @last")

        Assert.True(UtenteDM.GetByKey(2).BpProprieta(0))
    End Sub

    ''' <summary>The user's account groupings: restrictions on, the second and third grouping allowed.</summary>
    <Fact>
    Public Sub AutorizzazioniRaggruppamenti_Salvate()
        Nuova()
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RAGPIANOCON"" (Code, Name) VALUES ('R01', 'Personale'), ('R02', 'Spese generali'), ('R03', 'Consulenze')")
        Dim f As New Ring.frmParamAutorizRaggrContiUtente()
        f.Show()
        Azienda.Sessione("select @last grdUtenti 0", "set @last chkAbilRes Y", "set @last grdRaggrup/Sel/1 Y", "set @last grdRaggrup/Sel/2 Y", "press @last cmdOk", "close @last")

        Dim u = UtenteDM.GetByKeyRaggruppamentoConti(2)
        Assert.True(u.RestrizioniRaggruppamentoContiAttive)
        Assert.Equal({"R02", "R03"}, u.CodiciRaggruppamentoContiConsentiti)
    End Sub

    ''' <summary>
    ''' After a save the user still shown is given the second grouping, another user (Zeta) is shown, then this one again:
    ''' the grouping is kept and saved.
    ''' </summary>
    <Fact>
    Public Sub AutorizzazioniRaggruppamenti_ModificaDopoIlSalvataggio_Salvata()
        Nuova()
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RAGPIANOCON"" (Code, Name) VALUES ('R01', 'Personale'), ('R02', 'Spese generali')")
        Azienda.Esegui("INSERT INTO OUSR (USERID, USER_CODE, U_NAME, SUPERUSER, GROUPS, Locked) VALUES (3, 'zeta', 'Zeta', 'N', 0, 'N')")
        Dim f As New Ring.frmParamAutorizRaggrContiUtente()
        f.Show()
        Azienda.Sessione("select @last grdUtenti 0", "set @last chkAbilRes Y", "press @last cmdOk", "set @last grdRaggrup/Sel/1 Y",
                         "select @last grdUtenti 1", "select @last grdUtenti 0", "press @last cmdOk", "close @last")

        Assert.Equal({"R02"}, UtenteDM.GetByKeyRaggruppamentoConti(2).CodiciRaggruppamentoContiConsentiti)
    End Sub

    ''' <summary>
    ''' Attributes get the next code when added (00000001, 00000002); one that an archived attachment uses can't be deleted,
    ''' another one can.
    ''' </summary>
    <Fact>
    Public Sub AttributiAllegato_CodiciEEliminazione()
        Nuova()
        Dim f As New Ring.frmAttributiAllegato()
        f.Show()
        Azienda.Sessione("set @last txtDescriz Fattura firmata", "press BRABENEX_AttributiAll 1", "set BRABENEX_AttributiAll txtDescriz Contratto", "press BRABENEX_AttributiAll 1")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_DOCARCALL"" (Code, Name, U_ObjType, U_DocEntry, U_DocProg, U_CodiceAttributo) VALUES ('00000001', '00000001', '18', 1, 1, '00000002')")

        Azienda.Sessione("menu 1281", "set BRABENEX_AttributiAll txtCodice 00000002", "press BRABENEX_AttributiAll 1", "menu 1283", "answer 1",
                         "menu 1281", "set BRABENEX_AttributiAll txtCodice 00000001", "press BRABENEX_AttributiAll 1", "menu 1283", "answer 1", "close BRABENEX_AttributiAll")

        Assert.Contains("Eliminazione impossibile: l'attributo è associato a degli allegati.", Azienda.Uscita.ToString())
        Dim rs = Common.DAL.B1Helper.ExecuteQuery("SELECT Code || '=' || Name FROM ""@BRABENEX_RINGATTRALL""")
        Assert.Equal("00000002=Contratto", rs.Fields.Item(0).Value)
        Assert.Equal(1, rs.RecordCount)
    End Sub

    ''' <summary>
    ''' BP rights on (settings), utente restricted to C001 and C002 (property 1, C002 included, F001 excluded), lists of
    ''' partners (10001, column CardCode) and, by the row the DB upgrade ships, the purchase analysis by supplier (20251, grid 3,
    ''' column 8) checked; the start's steps read them and let their forms' events through, and the three catchers are attached.
    ''' </summary>
    Private Function DirittiBp(utente As String) As Object()
        Nuova(utente)
        Dim proprieta(63) As Boolean
        proprieta(0) = True
        UtenteDM.SalvaBp(New Ring.BO.Utente With {.Id = 2, .AbilitaRestrizioniBp = True, .BpProprieta = proprieta, .BpInclusi = New List(Of String) From {"C002"}, .BpEsclusi = New List(Of String) From {"F001"}})
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RINGPARAMS"" (Code, Name, U_ValoreStringa) VALUES ('ABABILIT', 'ABABILIT', 'S')")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_CFLFRMTYPE"" (Code, Name, U_FormType, U_CardCodeColId) VALUES ('1', '1', '10001', 'CardCode')")
        Azienda.Esegui("INSERT INTO OPCH (DocEntry, DocNum, ObjType, CardCode, CardName, DocDate, DocTotal, VatSum) VALUES (1, 1, '18', 'C001', 'Cliente Uno', 20240110, 122, 22), (2, 2, '18', 'F001', 'Fornitore Uno', 20240111, 244, 44), (3, 3, '18', 'C002', 'Cliente Due', 20240112, 366, 66)")
        Azienda.Esegui("INSERT INTO OINV (DocEntry, DocNum, ObjType, CardCode, CardName, DocDate, DocTotal) VALUES (1, 1, '13', 'C001', 'Cliente Uno', 20240110, 122), (2, 2, '13', 'C003', 'Cliente Tre', 20240111, 244), (3, 3, '13', 'C002', 'Cliente Due', 20240112, 366)")
        Ring.Servizi.Context.LoadRingParams()
        Avvio.Passo("LoadBpAuthorizationDatas")
        Avvio.Passo("SetEventFilters")
        Return {New Ring.CatchAutorBpDataLoad(), New Ring.CatchAutorBpCfl(), New Ring.CatchAutorBpRpt()}
    End Function

    ''' <summary>
    ''' On data load a restricted user is refused a partner (F001) and a document of a partner (invoice 2, C003) outside
    ''' the rights, and gets C001; a superuser gets them all.
    ''' </summary>
    <Theory>
    <InlineData("utente", True)>
    <InlineData("manager", False)>
    Public Sub DirittiBp_CaricamentoDati(utente As String, rifiutato As Boolean)
        Dim catchers = DirittiBp(utente)
        Try
            Azienda.Sessione("form 134", "menu 1281", "set 134 5 F001", "press 134 1", "menu 1281", "set 134 5 C001", "press 134 1", "close 134",
                             "form 133", "menu 1281", "set 133 8 2", "press 133 1", "close 133")

            Dim uscita = Azienda.Uscita.ToString()
            Assert.Equal(rifiutato, uscita.Contains("Non si hanno diritti sul Business Partner 'F001'."))
            Assert.Equal(rifiutato, uscita.Contains("Non si hanno diritti sul Business Partner 'C003'."))
            Assert.DoesNotContain("'C001'", uscita)
        Finally
            For Each c In catchers : Avvio.Stacca(c) : Next
        End Try
    End Sub

    ''' <summary>
    ''' The list of partners a restricted user opens (the leasing summary's partner field) and the purchase analysis by
    ''' supplier keep only the rows of C001 and C002.
    ''' </summary>
    <Fact>
    Public Sub DirittiBp_ListeEReport()
        Dim catchers = DirittiBp("utente")
        Try
            Dim f As New Ring.frmProspettoLeasing()
            f.Show()
            Azienda.Sessione("choose BRABENEX_ProLeasing 5")
            Threading.Thread.Sleep(1500)
            Dim lista = CType(App.Forms.ActiveForm.Items.Item("7").Specific, SAPbouiCOM.Matrix)
            Assert.Equal({"C001", "C002"}, Enumerable.Range(1, lista.RowCount).Select(Function(r) CType(lista.Columns.Item("CardCode").Cells.Item(r).Specific, SAPbouiCOM.EditText).Value))
            Azienda.Sessione("press @last 2", "close BRABENEX_ProLeasing", "form 20251")

            Dim report = CType(App.Forms.ActiveForm.Items.Item("3").Specific, SAPbouiCOM.Matrix)
            Assert.Equal({"C001", "C002"}, Enumerable.Range(1, report.RowCount).Select(Function(r) CType(report.Columns.Item("8").Cells.Item(r).Specific, SAPbouiCOM.EditText).Value))
            Assert.Contains("Operazione completata. (Righe eliminate: 1,", Azienda.Uscita.ToString())
            Azienda.Sessione("close 20251")
        Finally
            For Each c In catchers : Avvio.Stacca(c) : Next
        End Try
    End Sub

    ''' <summary>
    ''' A report whose partner column the settings name wrongly (20251, column 9, which its grid lacks) shows the error and
    ''' can still be closed.
    ''' </summary>
    <Fact>
    Public Sub DirittiBp_ReportSenzaColonnaBp_SiChiude()
        Dim catchers = DirittiBp("utente")
        Try
            Azienda.Esegui("UPDATE ""@BRABENEX_RPTFRMTYPE"" SET U_CardCodeColId = '9' WHERE U_FormType = '20251'")
            Avvio.Passo("LoadBpAuthorizationDatas")
            Azienda.Sessione("form 20251", "close 20251")
            Assert.False(App.Forms.Cast(Of SAPbouiCOM.Form).Any(Function(f) f.TypeEx = "20251"))
        Finally
            For Each c In catchers : Avvio.Stacca(c) : Next
        End Try
    End Sub

    ''' <summary>A mail server on this machine (SMTP on 127.0.0.1, a free port) for one connection: the lines it was sent.</summary>
    Private Class ServerPosta
        Private ReadOnly _ascolto As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Public ReadOnly Ricevuto As Task(Of String)
        Public ReadOnly Porta As Integer

        Sub New()
            _ascolto.Start()
            Porta = CType(_ascolto.LocalEndpoint, IPEndPoint).Port
            Ricevuto = Task.Run(AddressOf Ricevi)
        End Sub

        Private Function Ricevi() As String
            Dim testo As New Text.StringBuilder()
            Using c = _ascolto.AcceptTcpClient(), s = c.GetStream(), r As New IO.StreamReader(s), w As New IO.StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                w.WriteLine("220 localhost")
                Dim dati = False
                Do
                    Dim riga = r.ReadLine()
                    If riga Is Nothing Then Exit Do
                    testo.AppendLine(riga)
                    If dati Then
                        If riga = "." Then dati = False : w.WriteLine("250 OK")
                    ElseIf riga.StartsWith("DATA") Then
                        dati = True : w.WriteLine("354 Avanti")
                    ElseIf riga.StartsWith("QUIT") Then
                        w.WriteLine("221 Arrivederci") : Exit Do
                    Else
                        w.WriteLine("250 OK")
                    End If
                Loop
            End Using
            _ascolto.Stop()
            Return testo.ToString()
        End Function
    End Class

End Class
