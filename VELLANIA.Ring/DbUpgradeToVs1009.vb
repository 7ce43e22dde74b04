' Adds a user table of VAT codes blocked per document series, one more lookup form-type row, a
' "Contabilità" permission branch with a leaf bound to the blocking form, and a CONAI yes/no field
' on OPCH. Upgrade runs these four steps in turn. The permission helper reuses one
' UserPermissionTree object for both nodes and releases it in Finally.
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1009

    Public Shared Sub Upgrade()

        ' The blocking table is created before its permission node, although the node only names a
        ' form type and never refers to the table.
        CreaBloccoIvaPerSerieUT()
        InserisciRecordAutorizzazioniBP()
        CreaAutorizzazioniSupplementari()
        CreaConaiUF()

    End Sub

    Private Shared Sub InserisciRecordAutorizzazioniBP()

        Dim Sql As String

        Dim key As String

        ' Uses the same max-plus-one eight-digit scheme as version 1008. If version 1008's row was
        ' the highest at "00000001", this row becomes "00000002".
        key = (Common.DAL.UserTableDM.GetMaxCodiceUT("@BRABENEX_CFLFRMTYPE") + 1).ToString("00000000")

        Sql = String.Format( _
    "INSERT INTO ""@BRABENEX_CFLFRMTYPE"" (""Code"", ""Name"", ""U_FormType"", ""U_CardCodeColId"") VALUES ('{0}', '{0}', '10017', 'CardCode')", _
    key)

        ComUtils.Release(Common.DAL.B1Helper.ExecuteQuery(Sql))

    End Sub

    Private Shared Sub CreaBloccoIvaPerSerieUT()

        '-------------------
        'Creo tabella utente
        '-------------------

        Call DbUtil.AddUserTable("BRABENEX_BLOCIVASER", _
                                 "PRINOFEN: Blocchi IVA per serie doc.", _
                                 SAPbobsCOM.BoUTBTableType.bott_NoObject)

        ' The series id is numeric with size 10, wider than the 8 used elsewhere in these steps.
        Call DbUtil.AddUserField("@BRABENEX_BLOCIVASER", _
                                 "Series", _
                                 "Id Serie", _
                                 SAPbobsCOM.BoFieldTypes.db_Numeric, _
                                 10)

        ' VAT codes are at most 8 characters.
        Call DbUtil.AddUserField("@BRABENEX_BLOCIVASER", _
                                 "CodiceIva", _
                                 "Codice IVA da bloccare", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 8)

        ' IX_0 covers the series and the VAT code, so each row is looked up by the pair. The same
        ' key name IX_0 is used on BRABENEX_DOCARCALL.
        Call DbUtil.AddUserKey("BRABENEX_BLOCIVASER", _
                               "IX_0", _
                               New String() {"Series", _
                                             "CodiceIva"})

    End Sub

    Private Shared Sub CreaAutorizzazioniSupplementari()

        Dim prm As SAPbobsCOM.UserPermissionTree

        prm = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree), SAPbobsCOM.UserPermissionTree)

        Try
        With prm
            .PermissionID = UID_MY_AUTOR_CONTABILITA
            .Name = "Contabilità"
            .Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
            ' The "Contabilità" node hangs directly under the add-on root and is added first,
            ' because the next node names it as parent.
            .ParentID = UID_MY_AUTOR_RING

            If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
                                                             " " & Company.GetLastErrorDescription)

            ' The same object is reused for the leaf. Only PermissionID, Name, Options, ParentID
            ' and the form type are set again.
            .PermissionID = UID_MY_AUTOR_BLOCCHI_IVA_PER_SERIE
            .Name = "Blocco cod. IVA per serie di numerazione"
            .Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
            .ParentID = UID_MY_AUTOR_CONTABILITA
            .UserPermissionForms.FormType = FORM_TYPE_BLOCCHI_IVA_PER_SERIE

            If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
                                                             " " & Company.GetLastErrorDescription)

        End With

        Finally
            ComUtils.Release(prm)
        End Try

    End Sub

    Private Shared Sub CreaConaiUF()

        Dim vals As Hashtable

        vals = New Hashtable
        vals.Add("N", "No")
        vals.Add("Y", "Si")

        ' A one-character N/Y field on OPCH with default "N", built from the same kind of
        ' Hashtable as the flags of version 1007.
        Call DbUtil.AddUserField("OPCH", "BRABENEX_CONAI", "CONAI", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, vals, "N")

    End Sub

End Class
