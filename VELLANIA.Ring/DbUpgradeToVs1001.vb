''' <summary>
''' Creates the first set of add-on database objects: an exception log table, a typed parameters
''' table, an attachment index table keyed on three fields, and a 100-character e-mail field on the
''' system table OCRD. Upgrade runs four private helpers in turn, and each helper is a straight
''' sequence of DbUtil calls. A helper first creates a table under its bare name, then adds fields
''' to it with an "@" prefix, and AddUserKey goes back to the bare name. The four helpers create
''' separate objects and none reads what another creates.
''' </summary>
Friend Class DbUpgradeToVs1001

    ''' <summary>
    ''' First step. Later versions add fields to tables created here, as version 1010 does to
    ''' BRABENEX_DOCARCALL.
    ''' </summary>
    Public Shared Sub Upgrade()

        ' The four calls share no tables, so their order carries no dependency; the exception
        ' table simply comes first.
        CreaRingEccezioniUT()
        CreaRingParamsUT()
        CreaDocArcUT()
        CreaBusinessPartnersUF()

    End Sub

    ''' <summary>
    ''' OCRD is a system table, so it is named without the "@" prefix that the user tables below
    ''' need when fields are added.
    ''' </summary>
    Private Shared Sub CreaBusinessPartnersUF()

        Common.DbUtil.AddUserField("OCRD", _
                                      "BRABENEX_IRFMAIL", _
                                      "E-Mail invio riep. fatturato", _
                                      SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                      100)

    End Sub

    Private Shared Sub CreaRingParamsUT()

        ' The table is created as "BRABENEX_RINGPARAMS" but addressed as "@BRABENEX_RINGPARAMS" in
        ' every AddUserField call below, which is how user tables are named once they exist.
        Common.DbUtil.AddUserTable("BRABENEX_RINGPARAMS", _
                                      "Parametrizzazione Ring", _
                                      SAPbobsCOM.BoUTBTableType.bott_NoObject)

        ' The table offers four typed value columns (memo text, 8-digit integer, float, date), so
        ' a parameter row can keep its value in whichever column matches its type.
        Common.DbUtil.AddUserField("@BRABENEX_RINGPARAMS", _
                                      "ValoreStringa", _
                                      "Valore stringa", _
                                      SAPbobsCOM.BoFieldTypes.db_Memo)

        Common.DbUtil.AddUserField("@BRABENEX_RINGPARAMS", _
                                      "ValoreIntero", _
                                      "Valore intero", _
                                      SAPbobsCOM.BoFieldTypes.db_Numeric, _
                                      8)

        ' For the float field, the fifth argument is a subtype (st_Quantity) rather than a size,
        ' as the numeric and alpha fields pass.
        Common.DbUtil.AddUserField("@BRABENEX_RINGPARAMS", _
                                      "ValoreDecimale", _
                                      "Valore decimale", _
                                      SAPbobsCOM.BoFieldTypes.db_Float, _
                                      SAPbobsCOM.BoFldSubTypes.st_Quantity)

        Common.DbUtil.AddUserField("@BRABENEX_RINGPARAMS", _
                                      "ValoreData", _
                                      "Valore data", _
                                      SAPbobsCOM.BoFieldTypes.db_Date)

    End Sub

    Private Shared Sub CreaRingEccezioniUT()

        Common.DbUtil.AddUserTable("BRABENEX_RINGECCEZ", _
                                      "Eccezioni Ring", _
                                      SAPbobsCOM.BoUTBTableType.bott_NoObject)

        ' Date and time of day go into two db_Date fields, told apart only by subtype: st_None
        ' here and st_Time for "Ora".
        Common.DbUtil.AddUserField("@BRABENEX_RINGECCEZ", _
                                      "Data", _
                                      "Data", _
                                      SAPbobsCOM.BoFieldTypes.db_Date, _
                                      SAPbobsCOM.BoFldSubTypes.st_None)

        Common.DbUtil.AddUserField("@BRABENEX_RINGECCEZ", _
                                      "Ora", _
                                      "Ora", _
                                      SAPbobsCOM.BoFieldTypes.db_Date, _
                                      SAPbobsCOM.BoFldSubTypes.st_Time)

        ' The user code is capped at 8 characters.
        Common.DbUtil.AddUserField("@BRABENEX_RINGECCEZ", _
                                      "Utente", _
                                      "Utente", _
                                      SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                      8)

        ' Message, stack and last SQL are memo fields, so unlike the alpha fields they carry no
        ' size argument.
        Common.DbUtil.AddUserField("@BRABENEX_RINGECCEZ", _
                                      "Messaggio", _
                                      "Messaggio", _
                                      SAPbobsCOM.BoFieldTypes.db_Memo)

        Common.DbUtil.AddUserField("@BRABENEX_RINGECCEZ", _
                                      "Stack", _
                                      "Stack", _
                                      SAPbobsCOM.BoFieldTypes.db_Memo)

        Common.DbUtil.AddUserField("@BRABENEX_RINGECCEZ", _
                                      "UltimoSql", _
                                      "Ultimo sql", _
                                      SAPbobsCOM.BoFieldTypes.db_Memo)

    End Sub

    ''' <summary>
    ''' Records archived files linked to documents. Version 1010 adds CodiceAttributo to this same
    ''' table.
    ''' </summary>
    Private Shared Sub CreaDocArcUT()

        Common.DbUtil.AddUserTable("BRABENEX_DOCARCALL", _
                                      "Documenti archiviati allegati", _
                                      SAPbobsCOM.BoUTBTableType.bott_NoObject)

        ' ObjType is stored as 20-character text, not as a number.
        Common.DbUtil.AddUserField("@BRABENEX_DOCARCALL", _
                                      "ObjType", _
                                      "Tipo documento", _
                                      SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                      20)

        Common.DbUtil.AddUserField("@BRABENEX_DOCARCALL", _
                                      "DocEntry", _
                                      "DocEntry", _
                                      SAPbobsCOM.BoFieldTypes.db_Numeric, _
                                      8)

        ' DocProg is the third key field, so one ObjType and DocEntry pair can hold several rows
        ' with DocProg 1, 2, 3 and so on.
        Common.DbUtil.AddUserField("@BRABENEX_DOCARCALL", _
                                      "DocProg", _
                                      "Progressivo documento", _
                                      SAPbobsCOM.BoFieldTypes.db_Numeric, _
                                      8)

        Common.DbUtil.AddUserField("@BRABENEX_DOCARCALL", _
                                      "Descrizione", _
                                      "Descrizione documento", _
                                      SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                      100)

        ' The full path and file name must fit in 254 characters.
        Common.DbUtil.AddUserField("@BRABENEX_DOCARCALL", _
                                      "NomeCompletoFile", _
                                      "Nome e percorso del file", _
                                      SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                      254)

        ' The key call takes the bare table name and the field names without their "U_" column
        ' prefix. It builds IX_0 over ObjType, DocEntry and DocProg in that order.
        Common.DbUtil.AddUserKey("BRABENEX_DOCARCALL", _
                                    "IX_0", _
                                    New String() {"ObjType", _
                                                  "DocEntry", _
                                                  "DocProg"})

    End Sub

End Class
