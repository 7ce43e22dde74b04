' Creates a change-log user table with columns for the date and time of a change, the user code,
' the table that was changed, and a text description. Upgrade calls a single helper, which creates
' the table and then adds each field through the "@" name.
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1003

    Public Shared Sub Upgrade()

        CreaRegistroModificheUT()

    End Sub

    Private Shared Sub CreaRegistroModificheUT()

        Call DbUtil.AddUserTable("BRABENEX_RINGREGMOD", _
                                 "PRINOFEN: Registro modifiche Ring", _
                                 SAPbobsCOM.BoUTBTableType.bott_NoObject)

        ' As in BRABENEX_RINGECCEZ, the date and the time are two db_Date fields; here the date
        ' field passes no subtype at all.
        Call DbUtil.AddUserField("@BRABENEX_RINGREGMOD", _
                                 "Data", _
                                 "Data modifica", _
                                 SAPbobsCOM.BoFieldTypes.db_Date)

        Call DbUtil.AddUserField("@BRABENEX_RINGREGMOD", _
                                 "Ora", _
                                 "Ora modifica", _
                                 SAPbobsCOM.BoFieldTypes.db_Date, _
                                 SAPbobsCOM.BoFldSubTypes.st_Time)

        ' The user code is limited to 8 characters, the same width as "Utente" in the exception
        ' table.
        Call DbUtil.AddUserField("@BRABENEX_RINGREGMOD", _
                                 "CodUtente", _
                                 "Codice utente", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 8)

        ' "Archivio" stores a table name of at most 20 characters.
        Call DbUtil.AddUserField("@BRABENEX_RINGREGMOD", _
                                 "Archivio", _
                                 "Tabella modificata", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 20)

        ' Alpha 254 caps each description at 254 characters, unlike the memo fields of
        ' BRABENEX_RINGECCEZ.
        Call DbUtil.AddUserField("@BRABENEX_RINGREGMOD", _
                                 "Modifica", _
                                 "Descrizione modifica", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 254)

    End Sub

End Class
