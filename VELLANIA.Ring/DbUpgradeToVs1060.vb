' Replaces two stored procedures with the scripts kept in the resources for this version, choosing
' the HANA or non-HANA script from Common.Context.IsHana. On HANA each procedure is dropped first
' and then its resource script is run; otherwise only the script runs. Every ExecuteQuery result
' goes straight to ComUtils.Release, so no returned COM object is kept.
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common
Friend Class DbUpgradeToVs1060

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        AggiornaStoredProcedure_DI_VerificaPlafond()
        AggiornaRing_TransactionNotification()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub AggiornaStoredProcedure_DI_VerificaPlafond()
        If Common.Context.IsHana Then
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_DI_VerificaPlafond;"))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1060_HANA))
        Else
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1060))
        End If
    End Sub

    Private Shared Sub AggiornaRing_TransactionNotification()
        If Common.Context.IsHana Then
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_TransactionNotification;"))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1060_HANA))
        Else
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1060))
        End If
    End Sub

#End Region

End Class
