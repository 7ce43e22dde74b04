' Refreshes the transaction notification procedure from this version's scripts. On HANA it drops
' the procedure and runs the HANA script; elsewhere it runs the other script alone. Each query
' result is released.
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common
Friend Class DbUpgradeToVs1070

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        AggiornaRing_TransactionNotification()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub AggiornaRing_TransactionNotification()
        If Common.Context.IsHana Then
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_TransactionNotification;"))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1070_HANA))
        Else
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1070))
        End If
    End Sub

#End Region

End Class
