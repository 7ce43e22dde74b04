''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1015

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaTipoBozzaUF()

        CreaDocTitoloEstensioneUT()

    End Sub

    Private Shared Sub CreaTipoBozzaUF()
        Dim validValues As New Hashtable()

        validValues.Add("B", "Bozza")
        validValues.Add("M", "Modello")

        ' Drafts in ODRF get a one-character kind, B or M, with B as the default.
        Common.DbUtil.AddUserField("ODRF", "BRABENEX_TIPOBOZZA", "Tipo bozza", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, validValues, "B")
    End Sub

    Private Shared Sub CreaDocTitoloEstensioneUT()
        ' bott_NoObject makes a plain table with no UDO, and each row points to a document through
        ' ObjType and DocEntry.
        Common.DbUtil.AddUserTable("BRABENEX_DOCTESTEST", "PRINOFEN: Estensione titolo doc.", SAPbobsCOM.BoUTBTableType.bott_NoObject)

        Common.DbUtil.AddUserField("@BRABENEX_DOCTESTEST", "ObjType", "Tipo documento", SAPbobsCOM.BoFieldTypes.db_Alpha, 20)
        Common.DbUtil.AddUserField("@BRABENEX_DOCTESTEST", "DocEntry", "Doc entry", SAPbobsCOM.BoFieldTypes.db_Numeric, 8)

        Dim validValues As New Hashtable
        validValues.Add("N", "No")
        validValues.Add("Y", "Si")
        Common.DbUtil.AddUserField("@BRABENEX_DOCTESTEST", "CONAI", "CONAI", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, validValues, "N")

        ' The key comes last because it names ObjType and DocEntry, which must already exist. The
        ' key call takes the table name without the '@'.
        Common.DbUtil.AddUserKey("BRABENEX_DOCTESTEST", "IX_0", "ObjType", "DocEntry")
    End Sub
End Class
