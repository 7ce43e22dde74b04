' Adds an obsolete flag to the VAT register definition table, with N meaning Not obsolete and Y
' meaning Obsolete, defaulting to N. It then appends the flag to the find columns of the register
' UDO. Unlike the earlier find-column updates in this document, this one also sets a column
' description.
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1058
  Public Shared Sub Upgrade()
    CreaDefinizioneRegistriIvaUF()
    AggiornaDefinizioneRegistriIvaUDO()
  End Sub

  Private Shared Sub CreaDefinizioneRegistriIvaUF()
    Dim oFieldVals As New Hashtable

    oFieldVals.Add("N", "Non obsoleto")
    oFieldVals.Add("Y", "Obsoleto")

    DbUtil.AddUserField("@BRABENEX_REGIVADEF", "Obsoleto", "Obsoleto", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oFieldVals, "N")
  End Sub

  Private Shared Sub AggiornaDefinizioneRegistriIvaUDO()
    Dim lRetCode As Integer
    Dim oUserObjMD As SAPbobsCOM.UserObjectsMD

    oUserObjMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

    ' If the UDO is missing, the field still exists but is never added to the find columns, and no
    ' error is raised.
    If oUserObjMD.GetByKey("BRABENEX_RegIvaDef") Then
      With oUserObjMD.FindColumns
        .Add()
        .ColumnAlias = "U_Obsoleto"
        .ColumnDescription = "Obsoleto"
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
