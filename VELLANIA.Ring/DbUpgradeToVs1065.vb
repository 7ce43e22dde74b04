' Adds the RING_RR_RichIns flag to the chart of accounts table OACT and refreshes the transaction
' notification procedure from this version's scripts.
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common
Friend Class DbUpgradeToVs1065

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        CreaPrianoContiUF()
        AggiornaRing_TransactionNotification()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub CreaPrianoContiUF()
        Dim ht As New Hashtable

        ' The yes value here is Y, with N as the default, in a one-character field.
        ht.Add("N", "No")
        ht.Add("Y", "Si")
        Common.DbUtil.AddUserField("OACT", "RING_RR_RichIns", "Rich. ins. info rateo/risconto", _
                                     SAPbobsCOM.BoFieldTypes.db_Alpha, 1, ht, "N")
    End Sub

    Private Shared Sub AggiornaRing_TransactionNotification()
        ' On HANA the old procedure is dropped before its script runs; elsewhere only the script
        ' runs.
        If Common.Context.IsHana Then
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery("DROP PROCEDURE BRABENEX_SP_Ring_TransactionNotification;"))
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1065_HANA))
        Else
            AppFX.Utils.ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1065))
        End If
    End Sub

#End Region

End Class
