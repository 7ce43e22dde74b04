' Replaces the consumption-recalculation procedure that DbUpgradeToVs1048 first created. On HANA
' it drops the procedure and runs the HANA resource; on other databases it runs their resource
' with no separate drop.
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1053
  Public Shared Sub Upgrade()
    Aggiorna_SP_DI_RicalcolaConsumo()
  End Sub

  Private Shared Sub Aggiorna_SP_DI_RicalcolaConsumo()
    If Context.IsHana Then
      ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_DI_RicalcolaConsumo;"))
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1053_HANA))
    Else
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1053))
    End If
  End Sub
End Class
