Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports Xunit

''' <summary>001's data side on the data API stand-in: user tables made by DbUtil, the DAL reading and writing them.</summary>
<Collection("Azienda")>
Public Class DatiTests

    ''' <summary>The add-on register as an upgrade step makes it: table, fields and key, then a row written and read back.</summary>
    <Fact>
    Public Sub DbUtil_TabellaCampiEChiave_AddonsDMScriveERilegge()
        ' Each test starts from a new company, so the table below does not exist yet; adding it a
        ' second time would throw, as RegoleDatiTests shows.
        Azienda.Nuova()
        ' AddUserTable and AddUserKey take the table name without "@", while AddUserField and the
        ' DAL calls take it with the "@".
        DbUtil.AddUserTable("BRABENEX_ADDONS", "Add-on installati", SAPbobsCOM.BoUTBTableType.bott_NoObject)
        DbUtil.AddUserField("@BRABENEX_ADDONS", "Nome", "Nome", SAPbobsCOM.BoFieldTypes.db_Alpha, 50)
        DbUtil.AddUserField("@BRABENEX_ADDONS", "VersioneDb", "Versione DB", SAPbobsCOM.BoFieldTypes.db_Numeric, 8)
        DbUtil.AddUserField("@BRABENEX_ADDONS", "Installazione", "Installazione", SAPbobsCOM.BoFieldTypes.db_Alpha, 254)
        ' Memo fields are added with no size argument, unlike the alpha and numeric ones.
        DbUtil.AddUserField("@BRABENEX_ADDONS", "ChiaveLicenza", "Chiave", SAPbobsCOM.BoFieldTypes.db_Memo)
        DbUtil.AddUserField("@BRABENEX_ADDONS", "NumeroUtenti", "Utenti", SAPbobsCOM.BoFieldTypes.db_Numeric, 4)
        DbUtil.AddUserField("@BRABENEX_ADDONS", "ChiaveLicenzaAPI", "Chiave API", SAPbobsCOM.BoFieldTypes.db_Memo)
        DbUtil.AddUserKey("BRABENEX_ADDONS", "IX_0", "Nome")

        ' No row yet: 999, so UpdateVersion inserts through UserTables; the second call updates.
        Assert.Equal(999, AddonsDM.GetCurrDbVersion("Ring"))
        AddonsDM.UpdateVersion("Ring", 1005)
        AddonsDM.UpdateVersion("Ring", 1006)
        ' The apostrophe in the value checks that the write and the read-back keep a quote as it
        ' is.
        AddonsDM.UpdateInstallazione("Ring", "x'y")

        Dim aii = AddonsDM.GetByName("Ring")
        Assert.Equal("Ring", aii.Nome)
        Assert.Equal(1006, aii.VersioneDb)
        Assert.Equal("x'y", aii.Installazione)
        ' NumeroUtenti was never written, and it reads back as 0.
        Assert.Equal(0, aii.NumeroUtenti)
        ' There is still one row: the second UpdateVersion updated the row that the first one
        ' inserted.
        Assert.Equal(1, AddonsDM.GetNumeroAddons())
        ' A name with no row gives an AddonInstallInfoSconosciuto object, not Nothing.
        Assert.IsType(Of BO.AddonInstallInfoSconosciuto)(AddonsDM.GetByName("Altro"))
        Assert.Equal({"Nome", "VersioneDb", "Installazione", "ChiaveLicenza", "NumeroUtenti", "ChiaveLicenzaAPI"}, UserFieldsDM.GetFieldsList("@BRABENEX_ADDONS"))
        ' Field IDs count from 0 in the order the fields were made: Nome is 0 and VersioneDb is 1.
        Assert.Equal(1, DbUtil.GetUserFieldID("@BRABENEX_ADDONS", "VersioneDb"))
        ' GetKeyIdByName answers -1 for a key it cannot find.
        Assert.NotEqual(-1, UserKeyDM.GetKeyIdByName("@BRABENEX_ADDONS", "IX_0"))
    End Sub

    <Fact>
    Public Sub B1Helper_ExecuteQueryAsNetRecordset_TestoNumeriEDate()
        Azienda.Nuova()
        Azienda.Esegui("INSERT INTO OACP (AbsEntry, PeriodCat, FinancYear, Year, PeriodName) VALUES (1, '2025', '20250101', 2025, 'Esercizio 2025')")
        Azienda.Esegui("INSERT INTO OACP (AbsEntry, PeriodCat, FinancYear, Year, PeriodName) VALUES (2, '2026', '20260101', 2026, 'Esercizio 2026')")
        Azienda.Esegui("INSERT INTO OVTG (Code, Name, Rate) VALUES ('I22', 'Iva 22%', 22.5)")

        ' Two OACP rows times one OVTG row give two joined rows; TOP 1 with Year DESC keeps the
        ' 2026 one.
        Dim recs = B1Helper.ExecuteQueryAsNetRecordset("SELECT TOP 1 A.""PeriodName"", A.""Year"", A.""FinancYear"", B.""Rate"" FROM ""OACP"" A, ""OVTG"" B ORDER BY A.""Year"" DESC")

        Dim riga = Assert.Single(recs.Rows)
        ' The field lookup ignores case: "periodname" finds PeriodName.
        Assert.Equal("Esercizio 2026", riga.GetField("periodname").Value)
        Assert.Equal(2026, riga.GetField("Year").GetIntValue())
        Assert.Equal(New Date(2026, 1, 1), riga.GetField("FinancYear").GetDateValue().Value)
        Assert.Equal(22.5D, riga.GetField("Rate").GetDecimalValue())
        ' A query that matches nothing gives an empty Rows, not an error.
        Assert.Empty(B1Helper.ExecuteQueryAsNetRecordset("SELECT * FROM ""OACP"" WHERE ""Year"" = 1999").Rows)
    End Sub

    <Fact>
    Public Sub B1Helper_IstruzioneErrata_LastSqlExceptionConIlTesto()
        Azienda.Nuova()
        Dim sql = "SELECT ""Manca"" FROM ""OACT"""

        ' The failing statement comes back as a LastSqlException that carries the SQL text, holds
        ' the COMException inside and names the missing column in its message.
        Dim ex = Assert.Throws(Of LastSqlException)(Function() B1Helper.ExecuteQueryAsNetRecordset(sql))

        Assert.Equal(sql, ex.UltimoSql)
        Assert.IsType(Of Runtime.InteropServices.COMException)(ex.InnerException)
        Assert.Contains("Manca", ex.Message)
    End Sub

End Class
