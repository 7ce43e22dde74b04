' Replaces the consumption-recalculation procedure once more with the next script version, using
' the same pattern as DbUpgradeToVs1053: HANA drops and then recreates, and other databases run
' only the resource script.
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1054
  Public Shared Sub Upgrade()
    Aggiorna_SP_DI_RicalcolaConsumo()
  End Sub

  Private Shared Sub Aggiorna_SP_DI_RicalcolaConsumo()
    If Context.IsHana Then
      ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_DI_RicalcolaConsumo;"))
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1054_HANA))
    Else
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1054))
    End If
  End Sub
End Class
