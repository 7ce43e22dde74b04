' Replaces the Ring transaction-notification stored procedure with the script from resources. It
' picks the HANA or SQL Server script by Context.IsHana and releases the object ExecuteQuery
' returns.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL

Friend Class DbUpgradeToVs1042

#Region "Methods"

	Shared Sub Upgrade()

		AggiornaRing_TransactionNotification()

	End Sub

	Private Shared Sub AggiornaRing_TransactionNotification()

		If Context.IsHana Then
			ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1042_HANA))
		Else
			ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_TransactionNotification_Vs1042))
		End If

	End Sub

#End Region

End Class
