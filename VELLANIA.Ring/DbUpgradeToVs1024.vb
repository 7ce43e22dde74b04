Imports PRINOFEN.Common
''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1024

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        AggiornaRing_TransactionNotification()

    End Sub

    ''' <summary>
    ''' Aggiorna la SP Ring_TransactionNotification.
    ''' </summary>
    Private Shared Sub AggiornaRing_TransactionNotification()

        ' The stored procedure script runs only on non-HANA databases. On HANA this step changes
        ' nothing. The returned recordset is released.
        If Not Common.Context.IsHana Then
            AppFX.Utils.ComUtils.Release(Common.DAL.B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1024))
        End If

    End Sub

End Class
