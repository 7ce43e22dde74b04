' Adds the ordinary and first-year depreciation rate fields to the leasing contract table. Then,
' if the leasing contract UDO exists, it appends both fields to the UDO's find columns and turns
' on logging before saving. The fields are created first because the find columns point to their
' U_ aliases.
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1044
  Public Shared Sub Upgrade()
    CreaContrattiLeasingUF()
    AggiornaDefinizioneContrattoLeasingUDO()
  End Sub

  Private Shared Sub CreaContrattiLeasingUF()
    DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "AliqAmmortam", "Aliquota ammortamento", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Percentage)
    DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "AliqAmmort1A", "Aliquota ammort. primo anno", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Percentage)
  End Sub

  Private Shared Sub AggiornaDefinizioneContrattoLeasingUDO()
    Dim lRetCode As Integer
    Dim oUserObjMD As SAPbobsCOM.UserObjectsMD

    oUserObjMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

    ' When the UDO is not found, nothing changes and no error is raised.
    If oUserObjMD.GetByKey("BRABENEX_ContrLeasin") Then
      With oUserObjMD
        With oUserObjMD.FindColumns
          ' GetByKey has already loaded the existing find columns, so Add comes before each alias
          ' and appends a new row instead of overwriting the last one.
          .Add()
          .ColumnAlias = "U_AliqAmmortam"
          .Add()
          .ColumnAlias = "U_AliqAmmort1A"
        End With

        .CanLog = SAPbobsCOM.BoYesNoEnum.tYES
        ' The log table name is the UDO's table name with an A in front, cut to 20 characters.
        .LogTableName = "ABRABENEX_CONTRLEASI"
      End With

      lRetCode = oUserObjMD.Update()

      ' The object is released before the return code is checked; the error text is read from
      ' Company, not from this object, so releasing first loses nothing.
      ComUtils.Release(oUserObjMD)

      If lRetCode <> 0 Then
        Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
      End If
    Else
      ComUtils.Release(oUserObjMD)
    End If
  End Sub
End Class
