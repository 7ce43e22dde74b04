' Installs the plafond-check stored procedure and replaces the transaction notification procedure,
' taking the HANA or the non-HANA script from resources in each case.
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1049
  Public Shared Sub Upgrade()
    CreaStoredProceduresDichiarazioniIntento()
    AggiornaRing_TransactionNotification()
  End Sub

  Private Shared Sub CreaStoredProceduresDichiarazioniIntento()
    If Context.IsHana Then
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1048_HANA))
    Else
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1048))
    End If
  End Sub

  Private Shared Sub AggiornaRing_TransactionNotification()
    If Context.IsHana Then
      ' On HANA the existing procedure is dropped first, so the resource script can create it
      ' again under the same name; the non-HANA branch runs its script with no separate drop.
      ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_TransactionNotification;"))
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1048_HANA))
    Else
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1048))
    End If
  End Sub
End Class
