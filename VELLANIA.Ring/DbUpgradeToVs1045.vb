' Runs two field-then-UDO pairs: a split-payment credit amount for the VAT settlement table, and
' an extra print text for the VAT register definitions, each field then appended to the find
' columns of its UDO. In each pair the field must exist before the Update that names its U_ alias.
' Both UDO updates do nothing when GetByKey finds no UDO, and they throw with the company's last
' error when Update returns nonzero.
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1045
  Public Shared Sub Upgrade()
    CreaLiquidazioneIvaUF()
    AggiornaLiquidazioneIvaUDO()
    CreaDefinizioneRegistriIvaUF()
    AggiornaDefinizioneRegistriIvaUDO()
  End Sub

  Private Shared Sub CreaLiquidazioneIvaUF()
    DbUtil.AddUserField("@BRABENEX_LIQIVA", "ScissionePagC", "Scissione pagamenti credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
  End Sub

  Private Shared Sub AggiornaLiquidazioneIvaUDO()
    Dim lRetCode As Integer
    Dim oUserObjMD As SAPbobsCOM.UserObjectsMD

    oUserObjMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

    If oUserObjMD.GetByKey("BRABENEX_LiqIva") Then
      ' Add comes first because GetByKey has already loaded the existing find columns; it appends
      ' a row, and the alias then fills that row.
      With oUserObjMD.FindColumns
        .Add()
        .ColumnAlias = "U_ScissionePagC"
      End With

      lRetCode = oUserObjMD.Update()

      ComUtils.Release(oUserObjMD)

      If lRetCode <> 0 Then
        Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
      End If
    Else
      ComUtils.Release(oUserObjMD)
    End If
  End Sub

  Private Shared Sub CreaDefinizioneRegistriIvaUF()
    ' Adds a 200-character text field to the definition table that DbUpgradeToVs1012 created.
    DbUtil.AddUserField("@BRABENEX_REGIVADEF", "TestoAggStampa", "Testo aggiuntivo stampa", SAPbobsCOM.BoFieldTypes.db_Alpha, 200)
  End Sub

  Private Shared Sub AggiornaDefinizioneRegistriIvaUDO()
    Dim lRetCode As Integer
    Dim oUserObjMD As SAPbobsCOM.UserObjectsMD

    oUserObjMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

    If oUserObjMD.GetByKey("BRABENEX_RegIvaDef") Then
      With oUserObjMD.FindColumns
        .Add()
        .ColumnAlias = "U_TestoAggStampa"
      End With

      lRetCode = oUserObjMD.Update()

      ComUtils.Release(oUserObjMD)

      If lRetCode <> 0 Then
        Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
      End If
    Else
      ComUtils.Release(oUserObjMD)
    End If
  End Sub
End Class
