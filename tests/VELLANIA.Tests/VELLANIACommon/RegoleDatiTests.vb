Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports Xunit

''' <summary>The rules and error paths the data side rests on: repeated upgrade steps, queries, valid values, dates.</summary>
<Collection("Azienda")>
Public Class RegoleDatiTests

    ''' <summary>
    ''' One upgrade step that makes a table, a field, a key, a query and a UDO. The query needs the
    ''' Ring category, so CategoriaRing must run first, since a missing category's code is -3.
    ''' </summary>
    Private Shared Sub PassoDiUpgrade()
        DbUtil.AddUserTable("BRABENEX_LIQIVA", "Liquidazioni", SAPbobsCOM.BoUTBTableType.bott_MasterData)
        DbUtil.AddUserField("@BRABENEX_LIQIVA", "Anno", "Anno", SAPbobsCOM.BoFieldTypes.db_Numeric, 4)
        DbUtil.AddUserKey("BRABENEX_LIQIVA", "IX_0", "Anno")
        DbUtil.AddUserQuery(DbUtil.GetQueryCategoryCode("Ring"), "Alert plafond", "SELECT 1")
        ' The result of GetBusinessObject is assigned to the typed variable without a cast.
        Dim udo As SAPbobsCOM.UserObjectsMD = AddOn.GetCompany().GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)
        udo.Code = "BRABENEX_LiqIva"
        udo.Name = "Liquidazione IVA"
        udo.TableName = "BRABENEX_LIQIVA"
        udo.ObjectType = SAPbobsCOM.BoUDOObjType.boud_MasterData
        DbUtil.AddUDO(udo)
    End Sub

    Private Shared Sub CategoriaRing()
        Dim cat As SAPbobsCOM.QueryCategories = AddOn.GetCompany().GetBusinessObject(SAPbobsCOM.BoObjectTypes.oQueryCategories)
        cat.Name = "Ring"
        ' Add returns 0 on success, so a category that fails to be added stops the test here.
        Assert.Equal(0, cat.Add())
    End Sub

    <Fact>
    Public Sub DbUtil_PassoRipetuto_OgniOggettoGiaEsistente()
        Azienda.Nuova()
        CategoriaRing()
        PassoDiUpgrade()

        ' Each kind of object that PassoDiUpgrade already made throws its own exception type.
        Assert.Throws(Of TableAlreadyExistsException)(Sub() DbUtil.AddUserTable("BRABENEX_LIQIVA", "Liquidazioni", SAPbobsCOM.BoUTBTableType.bott_MasterData))
        Assert.Throws(Of FieldAlreadyExistsException)(Sub() DbUtil.AddUserField("@BRABENEX_LIQIVA", "Anno", "Anno", SAPbobsCOM.BoFieldTypes.db_Numeric, 4))
        Assert.Throws(Of KeyAlreadyExistsException)(Sub() DbUtil.AddUserKey("BRABENEX_LIQIVA", "IX_0", "Anno"))
        Assert.Throws(Of QueryAlreadyExistsException)(Function() DbUtil.AddUserQuery(DbUtil.GetQueryCategoryCode("Ring"), "Alert plafond", "SELECT 1"))
        ' A UDO that carries just the code and table name of the existing one is enough to be seen
        ' as already there.
        Dim udo As SAPbobsCOM.UserObjectsMD = AddOn.GetCompany().GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)
        udo.Code = "BRABENEX_LiqIva"
        udo.TableName = "BRABENEX_LIQIVA"
        Assert.Throws(Of UDOAlreadyExistsException)(Sub() DbUtil.AddUDO(udo))
    End Sub

    ''' <summary>Repair mode turns the flags off: a repeated step passes quietly, and the query's key reads -1.</summary>
    <Fact>
    Public Sub DbUtil_PassoRipetutoSenzaEccezioni_NessunErrore()
        Azienda.Nuova()
        CategoriaRing()
        PassoDiUpgrade()
        ' These flags are shared by every test, so the Finally puts them back to True whatever
        ' happens in between.
        DbUtil.ThrowTableAlreadyExistsException = False
        DbUtil.ThrowFieldAlreadyExistsException = False
        DbUtil.ThrowKeyAlreadyExistsException = False
        DbUtil.ThrowQueryAlreadyExistsException = False
        DbUtil.ThrowUDOAlreadyExistsException = False
        Try
            PassoDiUpgrade()
            Assert.Equal(-1, DbUtil.AddUserQuery(DbUtil.GetQueryCategoryCode("Ring"), "Alert plafond", "SELECT 1"))
        Finally
            DbUtil.ThrowTableAlreadyExistsException = True
            DbUtil.ThrowFieldAlreadyExistsException = True
            DbUtil.ThrowKeyAlreadyExistsException = True
            DbUtil.ThrowQueryAlreadyExistsException = True
            DbUtil.ThrowUDOAlreadyExistsException = True
        End Try
    End Sub

    ''' <summary>A field on a table that is not there is an error of its own, not "already exists".</summary>
    <Fact>
    Public Sub DbUtil_CampoSuTabellaMancante_ApplicationException()
        Azienda.Nuova()
        ' The missing table is named in the message.
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() DbUtil.AddUserField("@BRABENEX_MANCA", "Anno", "Anno", SAPbobsCOM.BoFieldTypes.db_Numeric, 4))
        Assert.Contains("BRABENEX_MANCA", ex.Message)
    End Sub

    <Fact>
    Public Sub DbUtil_QueryUtente_ChiaveTrovataERimossa()
        Azienda.Nuova()
        CategoriaRing()
        Dim categoria = DbUtil.GetQueryCategoryCode("Ring")

        ' AddUserQuery returns the query's key, the same value that GetQueryID finds by category
        ' and name.
        Dim chiave = DbUtil.AddUserQuery(categoria, "Alert plafond", "EXEC BRABENEX_SP_Ring_AlertPlafond")

        Assert.Equal(chiave, DbUtil.GetQueryID(categoria, "Alert plafond"))
        ' RemoveUserQuery takes the category by its name, not by its code.
        DbUtil.RemoveUserQuery("Ring", "Alert plafond")
        Assert.Equal(-1, DbUtil.GetQueryID(categoria, "Alert plafond"))
        ' An unknown category gives -3, which is distinct from the -1 of an unknown query.
        Assert.Equal(-3, DbUtil.GetQueryCategoryCode("Nessuna"))
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() DbUtil.RemoveUserQuery("Nessuna", "Alert plafond"))
        Assert.Contains("categoria query non trovata", ex.Message)
    End Sub

    ''' <summary>Values given at creation and added later are kept; a removal takes one occurrence only.</summary>
    <Fact>
    Public Sub DbUtil_ValoriValidi_AggiuntiERimossiUnoAllaVolta()
        Azienda.Nuova()
        ' A field on the system table OCRD, with no "@"; its valid values come as a Hashtable
        ' mapping each value to its description.
        DbUtil.AddUserField("OCRD", "BRABENEX_TIPO", "Tipo", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, New Hashtable From {{"A", "Alfa"}})
        DbUtil.AddFieldValidValues("OCRD", "BRABENEX_TIPO", New Hashtable From {{"B", "Beta"}})
        ' Adding B again with another description keeps both rows.
        DbUtil.AddFieldValidValues("OCRD", "BRABENEX_TIPO", New Hashtable From {{"B", "Beta bis"}})

        ' Of the two B rows, the one left reads "Beta", so the removal took the later "Beta bis".
        DbUtil.RemoveFieldValidValues("OCRD", "BRABENEX_TIPO", "B")

        Dim valori = B1Helper.ExecuteQueryAsNetRecordset("SELECT ""FldValue"", ""Descr"" FROM ""UFD1"" WHERE ""TableID"" = 'OCRD' ORDER BY ""IndexID""").Rows
        Assert.Equal({"A Alfa", "B Beta"}, valori.Select(Function(r) r.GetField("FldValue").Value & " " & r.GetField("Descr").Value))
        ' Changing the size of a field that does not exist throws.
        Assert.Throws(Of ApplicationException)(Sub() DbUtil.ChangeFieldEditSize("OCRD", "BRABENEX_MANCA", 10))
    End Sub

    ''' <summary>The check before an upgrade reads the last backup of the company from msdb.</summary>
    <Fact>
    Public Sub AddOn_UltimoBackup_PiuRecenteDelDatabase()
        Azienda.Nuova()
        ' With no backup rows, the date is Nothing.
        Assert.Null(AddOn.GetLastBackupDate("SBODEMOIT"))
        ' Backup times are stored as yyyyMMddHHmmss numbers. The ALTRO row is later but belongs to
        ' another database and is ignored, so 20260302101500 wins, which is 2 March 2026 at 10:15.
        Azienda.Esegui("INSERT INTO SBO_MSDB_BACKUPSET VALUES ('SBODEMOIT', 20260301093000), ('SBODEMOIT', 20260302101500), ('ALTRO', 20260309000000)")

        Assert.Equal(New Date(2026, 3, 2, 10, 15, 0), AddOn.GetLastBackupDate("SBODEMOIT").Value)
    End Sub

    <Fact>
    Public Sub PeriodsCategoryDM_InizioPeriodo_UltimoEsercizioIniziato()
        Azienda.Nuova()
        ' FinancYear holds the start date of each fiscal year.
        Azienda.Esegui("INSERT INTO OACP (AbsEntry, PeriodCat, FinancYear, Year) VALUES (1, '2025', '20250101', 2025), (2, '2026', '20260101', 2026)")

        ' The start taken is the latest one not after the date: 15/7/2026 gives 1/1/2026,
        ' 31/12/2025 gives 1/1/2025, and a date before every start gives Nothing.
        Assert.Equal(New Date(2026, 1, 1), PeriodsCategoryDM.GetDataInizioPeriodo(New Date(2026, 7, 15)).Value)
        Assert.Equal(New Date(2025, 1, 1), PeriodsCategoryDM.GetDataInizioPeriodo(New Date(2025, 12, 31)).Value)
        Assert.Null(PeriodsCategoryDM.GetDataInizioPeriodo(New Date(2024, 12, 31)))
    End Sub

    <Fact>
    Public Sub PeriodsCategoryDM_PerCategoria_NomeDiTesto()
        Azienda.Nuova()
        Azienda.Esegui("INSERT INTO OACP (AbsEntry, PeriodCat, FinancYear, Year, PeriodName) VALUES (1, 'ES2025', '20250101', 2025, 'Esercizio 2025')")

        ' The category is looked up as text, here a code that is not a bare year.
        Assert.Equal("Esercizio 2025", PeriodsCategoryDM.GetByCategory("ES2025").PeriodName)
    End Sub

    <Fact>
    Public Sub UserTableDM_CodiceSuccessivo_DopoIlMassimoNumerico()
        Azienda.Nuova()
        DbUtil.AddUserTable("BRABENEX_RINGPARAMS", "Parametri", SAPbobsCOM.BoUTBTableType.bott_NoObject)
        ' An empty table gives the first code, eight digits padded with zeros.
        Assert.Equal("00000001", UserTableDM.GetNextCodice("@BRABENEX_RINGPARAMS"))
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RINGPARAMS"" (Code, Name) VALUES ('00000007', '7'), ('00000012', '12')")

        ' The next code is the numeric maximum plus one, so 12 becomes 13; it is not the row count
        ' plus one, which would give 00000003.
        Assert.Equal("00000013", UserTableDM.GetNextCodice("@BRABENEX_RINGPARAMS"))
    End Sub

    ''' <summary>Blank text and the host's null date (30/12/1899) read as no date; yyyyMMdd reads as its date.</summary>
    <Fact>
    Public Sub AddOn_DataDaTesto_VuotaEDataNullaSonoNothing()
        Azienda.Nuova()
        ' Text of whitespace only reads as no date.
        Assert.Null(AddOn.StringToNullableDate(" "))
        Assert.Null(AddOn.StringToNullableDate("18991230"))
        Assert.Equal(New Date(2026, 2, 28), AddOn.StringToNullableDate("20260228").Value)
        ' StringToDate, which returns a plain Date, throws on empty text instead of giving
        ' Nothing.
        Assert.Throws(Of ApplicationException)(Function() AddOn.StringToDate(""))
    End Sub

End Class
