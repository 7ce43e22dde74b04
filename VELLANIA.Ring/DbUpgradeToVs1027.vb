Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1027

#Region "Methods"

	Shared Sub Upgrade()
		CreaAddonsUF()
	End Sub

	Private Shared Sub CreaAddonsUF()
		DbUtil.AddUserField("@BRABENEX_ADDONS", "ChiaveLicenza", "Chiave di licenza", SAPbobsCOM.BoFieldTypes.db_Alpha, 254)
		' Numeric field, so no size is passed, unlike the 254-character alphanumeric key above.
		DbUtil.AddUserField("@BRABENEX_ADDONS", "NumeroUtenti", "Numero di utenti", SAPbobsCOM.BoFieldTypes.db_Numeric)
	End Sub

#End Region

End Class
