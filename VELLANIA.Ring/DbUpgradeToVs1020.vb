Imports PRINOFEN.Common
''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1020

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaSblocchiPerUtenteUT()
        ' This runs after the unlock table exists. As in the other versions, the script is skipped
        ' on HANA.
        AggiornaRing_TransactionNotification()

    End Sub

    ''' <summary>
    ''' Crea tabella Sblocchi per utente.
    ''' </summary>
    Private Shared Sub CreaSblocchiPerUtenteUT()

        Common.DbUtil.AddUserTable("BRABENEX_SBLOCUTENTE", "PRINOFEN: Sblocchi per utente", SAPbobsCOM.BoUTBTableType.bott_NoObject)
        Common.DbUtil.AddUserField("@BRABENEX_SBLOCUTENTE", "IdUtente", "ID utente", SAPbobsCOM.BoFieldTypes.db_Numeric)
        Common.DbUtil.AddUserField("@BRABENEX_SBLOCUTENTE", "IdSerie", "ID Serie documento", SAPbobsCOM.BoFieldTypes.db_Numeric)
        ' Key IX_0 spans user ID and document series ID. Both fields must be added before the key,
        ' hence this order.
        Common.DbUtil.AddUserKey("BRABENEX_SBLOCUTENTE", "IX_0", "IdUtente", "IdSerie")

    End Sub

    ''' <summary>
    ''' Aggiorna la SP Ring_TransactionNotification.
    ''' </summary>
    Private Shared Sub AggiornaRing_TransactionNotification()

        If Not Common.Context.IsHana Then
            AppFX.Utils.ComUtils.Release(Common.DAL.B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1020))
        End If

    End Sub
End Class
