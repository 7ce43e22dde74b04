Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports Xunit

''' <summary>The start on a new company database: its DB upgrade and repair and the superuser gate of the menus.</summary>
<Collection("Azienda")>
Public Class AvvioTests

    ''' <summary>
    ''' An empty company is brought from nothing to version 1073: the add-on's tables, fields on the ERP's tables, objects,
    ''' queries and stored procedures are there, and the installation is recorded; a second start finds nothing to do.
    ''' </summary>
    <Fact>
    Public Sub AggiornamentoDb_AziendaVuota_Fino1073()
        Avvio.NuovaAzienda("manager")

        Avvio.AggiornaDb(copia:=False)

        Assert.Equal(1073, AddonsDM.GetCurrDbVersion("Ring"))
        Assert.Contains("Aggiornamento database Add-On Ring (versione 1000) in corso...", Azienda.Uscita.ToString())
        Assert.Contains("Aggiornamento database Add-On Ring completato.", Azienda.Uscita.ToString())
        Dim conta = Function(sql As String) CInt(B1Helper.ExecuteQuery(sql).Fields.Item(0).Value)
        Assert.Equal(1, conta("SELECT COUNT(*) FROM OUTB WHERE TableName = 'BRABENEX_SBLOCUTENTE'"))
        Assert.Equal(1, conta("SELECT COUNT(*) FROM CUFD WHERE TableID = 'PCH1' AND AliasID = 'BRABENEX_RatDataIni'"))
        Assert.Equal(1, conta("SELECT COUNT(*) FROM OUDO WHERE Code = 'BRABENEX_RegIvaDef'"))
        Assert.Equal(1, conta("SELECT COUNT(*) FROM SBO_PROCEDURES WHERE Name = 'BRABENEX_SP_Ring_TransactionNotification'"))
        Assert.True(conta("SELECT COUNT(*) FROM OUQR") > 0)
        Assert.NotEqual("", AddonsDM.GetByName("Ring").Installazione)

        Dim prima = Azienda.Uscita.ToString().Length
        Avvio.AggiornaDb()
        Assert.DoesNotContain("Aggiornamento database", Azienda.Uscita.ToString().Substring(prima))
    End Sub

    ''' <summary>The leasing contract object keeps its first search column (Code) and gets those of later versions added.</summary>
    <Fact>
    Public Sub AggiornamentoDb_ContrattoLeasing_ColonneDiRicercaAggiunte()
        Avvio.NuovaAzienda("manager")

        Avvio.AggiornaDb(copia:=False)

        Assert.Equal(3, CInt(B1Helper.ExecuteQuery("SELECT COUNT(*) FROM UDO2 WHERE Code = 'BRABENEX_ContrLeasin' AND ColAlias IN ('Code', 'U_DataRiscatto', 'U_AliqAmmortam')").Fields.Item(0).Value))
    End Sub

    ''' <summary>The VAT register object loses the search column of the field 1017 removes (added by 1016) and keeps the others.</summary>
    <Fact>
    Public Sub AggiornamentoDb_RegistriIva_ColonnaDiRicercaRimossaColCampo()
        Avvio.NuovaAzienda("manager")

        Avvio.AggiornaDb(copia:=False)

        Dim conta = Function(sql As String) CInt(B1Helper.ExecuteQuery(sql).Fields.Item(0).Value)
        Assert.Equal(0, conta("SELECT COUNT(*) FROM UDO2 WHERE Code = 'BRABENEX_RegIvaDef' AND ColAlias = 'U_SoloAcqRegRetr'"))
        Assert.Equal(3, conta("SELECT COUNT(*) FROM UDO2 WHERE Code = 'BRABENEX_RegIvaDef' AND ColAlias IN ('Code', 'U_Tipo', 'U_DataAttivaz')"))
    End Sub

    ''' <summary>
    ''' With an upgrade pending (SQL Server), the start goes on only after a backup of the company in the last 60 minutes;
    ''' without one it tells the user to make one and stops (mdlMain.CanUpgradeDb).
    ''' </summary>
    <Theory>
    <InlineData(Nothing, False)>
    <InlineData(30, True)>
    <InlineData(61, False)>
    Public Sub AggiornamentoDb_SoloDopoBackupRecente(minutiFa As Integer?, consentito As Boolean)
        Avvio.NuovaAzienda("manager")
        If minutiFa.HasValue Then
            Azienda.Esegui($"INSERT INTO SBO_MSDB_BACKUPSET VALUES ('{SAPbobsCOM.StandIn.CompanyDB}', {Date.Now.AddMinutes(-minutiFa.Value):yyyyMMddHHmmss})")
        End If

        Assert.Equal(consentito, CBool(Avvio.Passo("CanUpgradeDb")))

        Assert.Equal(Not consentito, Azienda.Uscita.ToString().Contains("Prima di effettuare l'aggiornamento del DB è necessario effettuare un backup"))
        Assert.Equal(minutiFa Is Nothing, Azienda.Uscita.ToString().Contains("(backup mai eseguito)"))
    End Sub

    ''' <summary>/DbRepair on a new company: the same versions without a transaction, with its own messages.</summary>
    <Fact>
    Public Sub RiparazioneDb_AziendaVuota_Fino1073()
        Avvio.NuovaAzienda("manager")

        Avvio.AggiornaDb(riparazione:=True)

        Assert.Equal(1073, AddonsDM.GetCurrDbVersion("Ring"))
        Assert.Contains("Riparazione database Add-On Ring (versione 1073) in corso...", Azienda.Uscita.ToString())
        Assert.Contains("Riparazione database Add-On Ring terminata.", Azienda.Uscita.ToString())
    End Sub

    ''' <summary>
    ''' A menu whose caption starts with BRABENEX is refused to a user who is no superuser, before its screen opens; a
    ''' superuser gets the screen (the settings).
    ''' </summary>
    <Theory>
    <InlineData("utente", False)>
    <InlineData("manager", True)>
    Public Sub MenuBrabenex_SoloSuperuser(utente As String, consentito As Boolean)
        Dim app = Avvio.NuovaAzienda(utente)
        Avvio.AggiornaDb()
        Dim catcher As New Ring.CatchEvents()
        Try
            app.LoadBatchActions(Ring.My.Resources.Menu)
            Assert.StartsWith("BRABENEX", app.Menus.Item("mnuBRABENEX_ParamRing").String)
            Dim prima = Azienda.Uscita.ToString().Length

            Azienda.Sessione("menu mnuBRABENEX_ParamRing")

            Dim uscita = Azienda.Uscita.ToString().Substring(prima)
            Assert.Equal(Not consentito, uscita.Contains("Utente non abilitato, necessari diritti di superuser."))
            Assert.Equal(consentito, uscita.Contains("MenuEvent mnuBRABENEX_ParamRing after"))
            Assert.Equal(consentito, app.Forms.Cast(Of SAPbouiCOM.Form).Any(Function(f) f.TypeEx = "BRABENEX_ParametrRing"))
        Finally
            Avvio.Stacca(catcher)
            app.Menus.RemoveEx("mnuBRABENEX_Ring")
        End Try
    End Sub

End Class
