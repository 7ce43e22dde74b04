' Sets up storage for VAT register definitions: a master-data table holding each register's report
' path and last previous page, a lines table of document series, a master-data UDO that joins the
' two as parent and child, and a separate table of page ranges per register, period and year.
' Upgrade runs the steps in this order because the UDO names both tables, so they and their fields
' must already exist when it is added.
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1012
  Public Shared Sub Upgrade()
    CreaDefinizioneRegistriIvaUT()
    CreaSerieRegistriIvaUT()
    CreaDefinizioneRegistriIvaUDO()
    CreaRegistriIvaProgressiviUT()
  End Sub

  Private Shared Sub CreaDefinizioneRegistriIvaUT()
    DbUtil.AddUserTable("BRABENEX_REGIVADEF", "PRINOFEN: Definizione registri IVA", SAPbobsCOM.BoUTBTableType.bott_MasterData)
    DbUtil.AddUserField("@BRABENEX_REGIVADEF", "Report", "Path completo report", SAPbobsCOM.BoFieldTypes.db_Alpha, 254)
    DbUtil.AddUserField("@BRABENEX_REGIVADEF", "UltPagPrec", "Ultima pagina precedente", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
  End Sub

  Private Shared Sub CreaSerieRegistriIvaUT()
    ' The lines table type is what lets this table serve as the child table of the master-data UDO
    ' built below.
    DbUtil.AddUserTable("BRABENEX_REGIVASERIE", "PRINOFEN: Series registro IVA", SAPbobsCOM.BoUTBTableType.bott_MasterDataLines)
    DbUtil.AddUserField("@BRABENEX_REGIVASERIE", "Serie", "Serie documento", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
  End Sub

  Private Shared Sub CreaDefinizioneRegistriIvaUDO()
    Dim oUserObjMD As SAPbobsCOM.UserObjectsMD

    oUserObjMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

    With oUserObjMD
      .Code = "BRABENEX_RegIvaDef"
      .Name = "Definizione registri IVA"
      .TableName = "BRABENEX_REGIVADEF"
      .ObjectType = SAPbobsCOM.BoUDOObjType.boud_MasterData
      .CanCancel = SAPbobsCOM.BoYesNoEnum.tYES
      .CanDelete = SAPbobsCOM.BoYesNoEnum.tYES
      .CanFind = SAPbobsCOM.BoYesNoEnum.tYES
      .CanLog = SAPbobsCOM.BoYesNoEnum.tYES

      ' The first alias fills the row the collection already holds, and each Add appends a row for
      ' the next alias, which gives three find columns with no trailing Add.
      With .FindColumns
        .ColumnAlias = "Code"
        .Add()

        .ColumnAlias = "Name"
        .Add()

        .ColumnAlias = "U_Report"
      End With

      .ChildTables.TableName = "BRABENEX_REGIVASERIE"
      ' The log table name is the child table name with an A in front, cut to 20 characters.
      .ChildTables.LogTableName = "ABRABENEX_REGIVASERI"
    End With

    DbUtil.AddUDO(oUserObjMD)
  End Sub

  Private Shared Sub CreaRegistriIvaProgressiviUT()
    DbUtil.AddUserTable("BRABENEX_REGIVAPROGR", "PRINOFEN: Progressivi registri IVA", SAPbobsCOM.BoUTBTableType.bott_NoObject)
    DbUtil.AddUserField("@BRABENEX_REGIVAPROGR", "CodRegIva", "Codice registro IVA", SAPbobsCOM.BoFieldTypes.db_Alpha, 8, "BRABENEX_REGIVADEF")
    DbUtil.AddUserField("@BRABENEX_REGIVAPROGR", "Periodo", "Periodo", SAPbobsCOM.BoFieldTypes.db_Alpha, 3)
    DbUtil.AddUserField("@BRABENEX_REGIVAPROGR", "Anno", "Anno", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
    DbUtil.AddUserField("@BRABENEX_REGIVAPROGR", "PaginaInizio", "Pagina iniziale", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
    DbUtil.AddUserField("@BRABENEX_REGIVAPROGR", "PaginaFine", "Pagina finale", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
    ' This key covers register code, period and year, and it takes the table name without the @
    ' prefix that the field calls use.
    DbUtil.AddUserKey("BRABENEX_REGIVAPROGR", "IX_0", "CodRegIva", "Periodo", "Anno")
  End Sub
End Class
