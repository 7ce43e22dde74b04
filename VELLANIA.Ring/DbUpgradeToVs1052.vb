' On HANA only, drops and recreates the transaction notification procedure from its resource
' script; on any other database Upgrade makes no change.
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1052
  Public Shared Sub Upgrade()
    AggiornaRing_TransactionNotification()
  End Sub

  Private Shared Sub AggiornaRing_TransactionNotification()
    If Context.IsHana Then
      ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_TransactionNotification;"))
      ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1052_HANA))
    End If
  End Sub
End Class
