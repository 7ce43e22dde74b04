Imports SAPbobsCOM
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.ServiceLayerClient.Exceptions
Imports Xunit

''' <summary>
''' The group VAT settlement reads its subsidiaries through the Service Layer: a parent company and two
''' subsidiaries, each prepared as the add-on's DB upgrade leaves it, with a user "sl" whose password the parent's group
''' settings hold (encrypted, as the settings screen stores it), and the amounts each subsidiary's January settlement
''' transferred to the parent. The Service Layer's stand-in serves the subsidiaries' databases; its URL is in the parent's
''' settings, saved and read back through ParametriDM.
''' </summary>
<Collection("Azienda")>
Public Class LiquidazioneIvaDiGruppoTests
    Implements IDisposable

    Private ReadOnly ServiceLayer As New ServiceLayer.Server()
    Private ReadOnly Alfa As Company = Controllata("Alfa Srl", 0D, 120.5D)
    Private ReadOnly Beta As Company = Controllata("Beta Spa", 80D, 0D)

    Public Sub New()
        Dim company = Azienda.Nuova()
        Context.InitializeCompany(company)
        StrutturaRing.Prepara()
        Azienda.Esegui("INSERT INTO OADM (CompnyName) VALUES ('Capogruppo Spa')")
        StrutturaRing.Parametro("LIMODALI", "M")
        StrutturaRing.Parametro("SFANNINI", intero:=2024)
        StrutturaRing.Parametro("SFPERINI", "M01")
        Context.Load()
        Context.LoadRingParams()
        Context.RingParams.ServiceLayer.BaseUrl = ServiceLayer.BaseUrl
        Ring.DAL.ParametriDM.Salva(Context.RingParams)
        Context.LoadRingParams()
        Azienda.Esegui("INSERT INTO ""@BRABENEX_PALIIVAGR"" (""Code"", ""Name"", ""U_TipoSoc"", ""U_CreditoPrec"", ""U_UltPagPrec"") VALUES ('00000001', '00000001', 'T', 0, 0)")
        Socio(1, Alfa, "segreta")
        Socio(2, Beta, "segreta")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ServiceLayer.Dispose()
    End Sub

    ''' <summary>A subsidiary: its name, its user, its group settings (type C) and what its January settlement transferred.</summary>
    Private Shared Function Controllata(nome As String, trasferitoDebito As Decimal, trasferitoCredito As Decimal) As Company
        Dim company = Azienda.Nuova()
        Context.InitializeCompany(company)
        StrutturaRing.Prepara()
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Azienda.Esegui($"INSERT INTO OADM (CompnyName) VALUES ('{nome}')")
        Azienda.Esegui("INSERT INTO OUSR (USERID, USER_CODE, U_NAME, PASSWORD) VALUES (1, 'sl', 'Service Layer', 'segreta')")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_PALIIVAGR"" (""Code"", ""Name"", ""U_TipoSoc"") VALUES ('00000001', '00000001', 'C')")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_LIQIVA"" (""Code"", ""Name"", ""U_Periodo"", ""U_Anno"", ""U_TrasfContrD"", ""U_TrasfContrC"") " &
                       $"VALUES ('1', '1', 'M01', 2024, {trasferitoDebito.ToString(inv)}, {trasferitoCredito.ToString(inv)})")
        Return company
    End Function

    ''' <summary>A subsidiary in the parent's group settings, for 2024, with the password as the settings screen encrypts it.</summary>
    Private Shared Sub Socio(riga As Integer, controllata As Company, password As String)
        Dim criptata = New Common.Servizi.ServiziCrittografia("<ENCRYPTION_KEY>").EncryptData(password)
        Azienda.Esegui("DELETE FROM ""@BRABENEX_PALIIVAGRS"" WHERE ""LineId"" = " & riga)
        Azienda.Esegui("INSERT INTO ""@BRABENEX_PALIIVAGRS"" (""Code"", ""LineId"", ""U_NomeDB"", ""U_CodUtenteB1"", ""U_PasswordB1"", ""U_DataInizio"", ""U_DataFine"") " &
                       $"VALUES ('00000001', {riga}, '{controllata.CompanyDB}', 'sl', '{criptata}', 20240101, 20241231)")
        Context.LoadParametriLiquidazioneIvaDiGruppo()
    End Sub

    Private Shared Sub EseguiSu(company As Company, sql As String)
        Dim rs As Recordset = company.GetBusinessObject(BoObjectTypes.BoRecordset)
        rs.DoQuery(sql)
    End Sub

    ''' <summary>
    ''' January's group settlement lists the parent (whose own settlement is missing) and each subsidiary under the
    ''' name its Service Layer gives, with the amounts its settlement transferred (the transferred credit as the
    ''' subsidiary's debit, the transferred debit as its credit), in name order.
    ''' </summary>
    <Fact>
    Public Sub LiquidazioneIvaDiGruppo_DatiDelleControllate()
        Dim liq = ServiziLiquidazioneIvaDiGruppo.CalcolaLiquidazioneIvaDiGruppo("M01", 2024)

        Assert.Equal({"Alfa Srl", "Beta Spa", "Capogruppo Spa"}, liq.ElencoSocieta.Select(Function(s) s.RagioneSociale))
        Dim prima = liq.ElencoSocieta(0)
        Assert.Equal(Alfa.CompanyDB, prima.NomeDatabase)
        Assert.True(prima.LiquidazioneIvaPresente)
        Assert.Equal(120.5D, prima.ImportoIvaDebito)
        Assert.Equal(0D, prima.ImportoIvaCredito)
        Assert.Equal(80D, liq.ElencoSocieta(1).ImportoIvaCredito)
        Assert.False(liq.ElencoSocieta(2).LiquidazioneIvaPresente)
        Assert.Equal(1, liq.PaginaIniziale)
    End Sub

    ''' <summary>Both subsidiaries log in and are set up as subsidiaries.</summary>
    <Fact>
    Public Sub VerificaConfigurazione_ControllateConfigurate()
        ServiziParametriLiquidazioneIvaDiGruppo.VerificaConfigurazioneSocietaControllate(Context.ParametriLiquidazioneIvaDiGruppo)
    End Sub

    ''' <summary>
    ''' A subsidiary whose stored password is wrong: its Service Layer refuses the login (401), which the check reports as
    ''' a connection error naming its database, and which stops the settlement.
    ''' </summary>
    <Fact>
    Public Sub PasswordErrata()
        Socio(2, Beta, "sbagliata")

        Dim ex = Assert.Throws(Of ValidationException)(Sub() ServiziParametriLiquidazioneIvaDiGruppo.VerificaConfigurazioneSocietaControllate(Context.ParametriLiquidazioneIvaDiGruppo))
        Assert.StartsWith($"Errore di connessione alla società '{Beta.CompanyDB}'", ex.Message)
        Assert.Contains("Login failed", ex.Message)

        Dim slEx = Assert.Throws(Of ServiceLayerHttpException)(Sub() ServiziLiquidazioneIvaDiGruppo.CalcolaLiquidazioneIvaDiGruppo("M01", 2024))
        Assert.Equal(Net.HttpStatusCode.Unauthorized, slEx.StatusCode)
    End Sub

    ''' <summary>
    ''' A subsidiary whose own group settings say it takes no part (N) is refused by the check and by the settlement; with
    ''' no Service Layer URL in the parent's settings the check is refused before any login.
    ''' </summary>
    <Fact>
    Public Sub ControllataNonConfigurata()
        EseguiSu(Beta, "UPDATE ""@BRABENEX_PALIIVAGR"" SET ""U_TipoSoc"" = 'N'")

        Dim ex = Assert.Throws(Of ValidationException)(Sub() ServiziParametriLiquidazioneIvaDiGruppo.VerificaConfigurazioneSocietaControllate(Context.ParametriLiquidazioneIvaDiGruppo))
        Assert.Equal($"La società '{Beta.CompanyDB}' non è configurata come società controllata nella relativa parametrizzazione.", ex.Message)
        ex = Assert.Throws(Of ValidationException)(Sub() ServiziLiquidazioneIvaDiGruppo.CalcolaLiquidazioneIvaDiGruppo("M01", 2024))
        Assert.Equal("La società 'Beta Spa' non è configurata come società controllata nella relativa parametrizzazione.", ex.Message)

        Context.RingParams.ServiceLayer.BaseUrl = ""
        ex = Assert.Throws(Of ValidationException)(Sub() ServiziParametriLiquidazioneIvaDiGruppo.VerificaConfigurazioneSocietaControllate(Context.ParametriLiquidazioneIvaDiGruppo))
        Assert.StartsWith("Non è possibile eseguire il test di connessione", ex.Message)
    End Sub

End Class
