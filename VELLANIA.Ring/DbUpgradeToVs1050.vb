' Replaces the plafond-check stored procedure with a newer script. On HANA it first drops the
' procedure that DbUpgradeToVs1049 created, and this DROP runs without any check, so that
' procedure must already exist.
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1050
  Public Shared Sub Upgrade()
    Aggiorna_SP_DI_VerificaPlafond()
  End Sub

  Private Shared Sub Aggiorna_SP_DI_VerificaPlafond()
    If Context.IsHana Then
      ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_DI_VerificaPlafond;"))
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1050_HANA))
    Else
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1050))
    End If
  End Sub
End Class
