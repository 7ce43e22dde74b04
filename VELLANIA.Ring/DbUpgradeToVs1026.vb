' Installs the alert-plafond stored procedure and registers a saved user query that runs it.
' Upgrade creates the procedure first. It then reads the Ring query category code and stores the
' query under that category. Both steps pick HANA or SQL Server syntax from Context.IsHana.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL

Friend Class DbUpgradeToVs1026

#Region "Methods"

	Shared Sub Upgrade()
		CreaRing_AlertPlafondSP()
		CreaAlertPlafondUQ()
	End Sub

	Private Shared Sub CreaRing_AlertPlafondSP()

		If Context.IsHana Then
			' The object ExecuteQuery returns is released at once, since only the script's effect
			' is needed.
			ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_AlertPlafond_Vs1026_HANA))
		Else
			ComUtils.Release(B1Helper.ExecuteQuery(My.Resources.BRABENEX_SP_Ring_AlertPlafond_Vs1026))
		End If

	End Sub

	Private Shared Sub CreaAlertPlafondUQ()

		Dim Categoria As Integer = DbUtil.GetQueryCategoryCode(DbUpgraderConst.RING_QUERY_CATEGORY_DESC)

		Dim sql As String
		If (Context.IsHana) Then
			sql = "CALL BRABENEX_SP_Ring_AlertPlafond;"
		Else
			sql = "EXEC BRABENEX_SP_Ring_AlertPlafond"
		End If

		DbUtil.AddUserQuery(Categoria, "Alert plafond", sql)

	End Sub

#End Region

End Class
