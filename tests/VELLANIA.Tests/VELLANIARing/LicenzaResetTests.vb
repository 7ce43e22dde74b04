Imports VELLANIA.Common.DAL
Imports Xunit

''' <summary>The user seats screen and the DB reset wizard on a company the add-on's DB upgrade has prepared.</summary>
<Collection("Azienda")>
Public Class LicenzaResetTests

    Private Shared Function Conta(tabella As String) As Integer
        Return CInt(B1Helper.ExecuteQuery($"SELECT COUNT(*) FROM ""{tabella}""").Fields.Item(0).Value)
    End Function

    ''' <summary>
    ''' In the demo the installation has no seats (they come with the licence key): with manager and utente assigned, 0 - 2
    ''' = -2 are left; a seat taken away is saved, one given is refused.
    ''' </summary>
    <Fact>
    Public Sub GestioneLicenza_SenzaPostiNellaDemo()
        Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RINGLICUTE"" (Code, Name, U_CodUte) VALUES ('00000001', '00000001', 'utente'), ('00000002', '00000002', 'manager')")
        Dim f As New Ring.frmGestioneLicenza()
        f.Show()
        Azienda.Sessione("dump @last", "select BRABENEX_GestLicenza grdAssegna 1", "press BRABENEX_GestLicenza cmdRimuovi",
                         "select BRABENEX_GestLicenza grdUtenti 0", "press BRABENEX_GestLicenza cmdAggiung", "press BRABENEX_GestLicenza cmdOk")

        Assert.Contains("txtDisponi edit disabled: -2", Azienda.Uscita.ToString())
        Assert.Contains("Licenze disponibili esaurite.", Azienda.Uscita.ToString())
        Assert.Equal({"manager"}, Ring.Servizi.ServiziLicenzaUtente.GetAll().Select(Function(l) l.CodiceUtente))
    End Sub

    ''' <summary>
    ''' The wizard goes on only with every condition accepted and the transaction hook said removed; then the company's
    ''' journal entries and vouchers, documents and the add-on's records are deleted, its settings, installation and master data kept,
    ''' each step written to the log.
    ''' </summary>
    <Fact>
    Public Sub DbReset_EliminaLeTransazioni()
        Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        For Each comando In {"INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('C001', 'Cliente Uno', 'C')",
                             "INSERT INTO OINV (DocEntry, DocNum, CardCode) VALUES (1, 1, 'C001')", "INSERT INTO INV1 (DocEntry, LineNum) VALUES (1, 0), (1, 1)",
                             "INSERT INTO OJDT (TransId) VALUES (1)", "INSERT INTO JDT1 (TransId, Line_ID) VALUES (1, 0), (1, 1)",
                             "INSERT INTO OBTF (TransId, BatchNum) VALUES (1, 1)", "INSERT INTO BTF1 (TransId, Line_ID, BatchNum) VALUES (1, 0, 1), (1, 1, 1)",
                             "INSERT INTO ""@BRABENEX_RINGATTRALL"" (Code, Name) VALUES ('00000001', 'Contratto')",
                             "INSERT INTO ""@BRABENEX_RINGPARAMS"" (Code, Name, U_ValoreStringa) VALUES ('ABABILIT', 'ABABILIT', 'S')"}
            Azienda.Esegui(comando)
        Next
        Dim f As New Ring.frmDbReset()
        f.Show()
        Azienda.Sessione("press @last 8", "set @last 13 Y", "set @last 16 Y", "set @last 14 Y", "set @last 17 Y", "press @last 8")
        Assert.Contains("E' necessario accettare tutte le condizioni.", Azienda.Uscita.ToString())

        Azienda.Sessione("set @last 19 Y", "press @last 8", "set @last 23 Y", "press @last 8", "press @last 8", "answer 1", "dump @last", "close @last")

        Assert.Contains("8 button: Fine", Azienda.Uscita.ToString())
        Assert.Equal((0, 0, 0, 0, 0, 0, 0), (Conta("OINV"), Conta("INV1"), Conta("OJDT"), Conta("JDT1"), Conta("OBTF"), Conta("BTF1"), Conta("@BRABENEX_RINGATTRALL")))
        Assert.Equal((1, 1, 1), (Conta("OCRD"), Conta("@BRABENEX_RINGPARAMS"), Conta("@BRABENEX_ADDONS")))
        Dim log = IO.File.ReadAllText(Ring.ServiziDbReset.LogFile)
        For Each riga In {"INV1: 2 righe eliminate", "OJDT: 1 righe eliminate", "@BRABENEX_RINGATTRALL: 1 righe eliminate", "DB reset completato."}
            Assert.Contains(riga, log)
        Next
    End Sub

End Class
