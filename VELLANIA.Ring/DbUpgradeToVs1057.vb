' Adds a field for credits claimed as refund or offset to the VAT settlement table. Then, if the
' VAT settlement UDO exists, it appends the field to the UDO's find columns and saves, throwing
' with the company's last error when Update returns nonzero. This follows the same pattern as the
' split-payment field in DbUpgradeToVs1045.
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1057
  Public Shared Sub Upgrade()
    CreaLiquidazioneIvaUF()
    AggiornaLiquidazioneIvaUDO()
  End Sub

  Private Shared Sub CreaLiquidazioneIvaUF()
    DbUtil.AddUserField("@BRABENEX_LIQIVA", "RimbCompD", "Crediti chiesti a rimborso o in compensazione", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
  End Sub

  Private Shared Sub AggiornaLiquidazioneIvaUDO()
    Dim lRetCode As Integer
    Dim oUserObjMD As SAPbobsCOM.UserObjectsMD

    oUserObjMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

    If oUserObjMD.GetByKey("BRABENEX_LiqIva") Then
      With oUserObjMD.FindColumns
        ' Add first appends a row after the find columns loaded by GetByKey, and the alias then
        ' fills that row.
        .Add()
        .ColumnAlias = "U_RimbCompD"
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
