' Adds attachment attributes: a master-data user table, a user-defined object registered on that
' table, a field on BRABENEX_DOCARCALL linked to it, and a "Tabelle > Archiviazione > Attributi
' allegato" permission branch bound to the attribute form. The permission nodes are added parent
' first on one reused UserPermissionTree object, which is released in Finally.
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1010

    ''' <summary>
    ''' The user table goes first because the UDO and the new attachment field both name
    ''' BRABENEX_RINGATTRALL.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaAttributiAllegatoUT()
        CreaAttributiAllegatoUDO()
        CreaDocArcAllUF()
        CreaAutorizzazioniSupplementari()

    End Sub

    ''' <summary>
    ''' Unlike the other tables in these steps, this one is bott_MasterData, which matches the
    ''' boud_MasterData object type registered on it below.
    ''' </summary>
    Private Shared Sub CreaAttributiAllegatoUT()

        Call DbUtil.AddUserTable("BRABENEX_RINGATTRALL", _
                                    "PRINOFEN: Attributi allegato", _
                                    SAPbobsCOM.BoUTBTableType.bott_MasterData)

    End Sub

    Private Shared Sub CreaAttributiAllegatoUDO()

        '--------------------------------------------------------------------------------------
        'CREO UDO
        '--------------------------------------------------------------------------------------

        Dim udo As SAPbobsCOM.UserObjectsMD

        ' The UDO's Code and TableName are both "BRABENEX_RINGATTRALL", the bare name of the table
        ' created just before.
        udo = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD), SAPbobsCOM.UserObjectsMD)

        udo.Code = "BRABENEX_RINGATTRALL"
        udo.Name = "Attributi allegato"
        udo.TableName = "BRABENEX_RINGATTRALL"
        udo.ObjectType = SAPbobsCOM.BoUDOObjType.boud_MasterData
        ' Cancel, close, delete and find are all enabled for this object.
        udo.CanCancel = SAPbobsCOM.BoYesNoEnum.tYES
        udo.CanClose = SAPbobsCOM.BoYesNoEnum.tYES
        udo.CanDelete = SAPbobsCOM.BoYesNoEnum.tYES
        udo.CanFind = SAPbobsCOM.BoYesNoEnum.tYES

        ' The find-columns collection begins with one line. Add appends a second line, so "Code"
        ' goes on the first line and "Name" on the second.
        With udo.FindColumns
            .ColumnAlias = "Code"
            .Add()
            .ColumnAlias = "Name"
        End With

        ' Registration goes through DbUtil.AddUDO after all properties and find columns are set.
        Call DbUtil.AddUDO(udo)

    End Sub

    Private Shared Sub CreaDocArcAllUF()

        ' Adds the attribute code to the attachment table created in version 1001, naming
        ' BRABENEX_RINGATTRALL as its table.
        Call DbUtil.AddUserField("@BRABENEX_DOCARCALL", _
                                 "CodiceAttributo", _
                                 "Attributo", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 8, _
                                 "BRABENEX_RINGATTRALL")

    End Sub

    ''' <summary>
    ''' Builds three nested nodes. Only the last one is bound to a form type.
    ''' </summary>
    Private Shared Sub CreaAutorizzazioniSupplementari()

        Dim prm As SAPbobsCOM.UserPermissionTree

        prm = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree), SAPbobsCOM.UserPermissionTree)

        Try
        With prm
            .PermissionID = UID_MY_AUTOR_TABELLE
            .Name = "Tabelle"
            .Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
            ' "Tabelle" hangs under the add-on root and is added before the two nodes beneath it.
            .ParentID = UID_MY_AUTOR_RING

            If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
                                                             " " & Company.GetLastErrorDescription)

            .PermissionID = UID_MY_AUTOR_TABS_ARCHIVIAZIONE
            .Name = "Archiviazione"
            .Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
            .ParentID = UID_MY_AUTOR_TABELLE

            If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
                                                             " " & Company.GetLastErrorDescription)

            ' The leaf under "Archiviazione" sets the only form type in this branch.
            .PermissionID = UID_MY_AUTOR_TAB_ATTR_ALL
            .Name = "Attributi allegato"
            .Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
            .ParentID = UID_MY_AUTOR_TABS_ARCHIVIAZIONE
            .UserPermissionForms.FormType = FORM_TYPE_ATTRIBUTI_ALLEGATO

            If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
                                                             " " & Company.GetLastErrorDescription)

        End With

        Finally
            ComUtils.Release(prm)
        End Try

    End Sub

End Class
