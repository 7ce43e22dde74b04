''' <summary>
''' Creates the user table that records each add-on's name (30-character text) and numeric database
''' version. The "already exists" errors for tables, fields and keys are switched off while it runs,
''' so a rerun over an existing table does not fail, and are switched back on at the end.
''' </summary>
Friend Class DbUpgradeToVs1000
    Public Shared Sub Upgrade()
        Common.DbUtil.ThrowTableAlreadyExistsException = False
        Common.DbUtil.ThrowFieldAlreadyExistsException = False
        Common.DbUtil.ThrowKeyAlreadyExistsException = False
        CreaAddonsUT()
        Common.DbUtil.ThrowFieldAlreadyExistsException = True
        Common.DbUtil.ThrowTableAlreadyExistsException = True
        Common.DbUtil.ThrowKeyAlreadyExistsException = True

    End Sub

    Private Shared Sub CreaAddonsUT()
        Common.DbUtil.AddUserTable("BRABENEX_ADDONS", "PRINOFEN: Info-bit Addons", SAPbobsCOM.BoUTBTableType.bott_NoObject)

        Common.DbUtil.AddUserField("@BRABENEX_ADDONS", "Nome", "Nome", SAPbobsCOM.BoFieldTypes.db_Alpha, 30)
        Common.DbUtil.AddUserField("@BRABENEX_ADDONS", "VersioneDb", "VersioneDb", SAPbobsCOM.BoFieldTypes.db_Numeric)
    End Sub
End Class
