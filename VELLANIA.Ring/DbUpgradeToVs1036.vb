' Creates a plain user table of licensed user codes, one eight-character CodUte per row, with IX_0
' on CodUte so each user code appears once.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1036

#Region "Methods"

    Shared Sub Upgrade()

		CreaLicenzaUtenteUT()

	End Sub

	Private Shared Sub CreaLicenzaUtenteUT()

		DbUtil.AddUserTable("BRABENEX_RINGLICUTE", "PRINOFEN: Licenze utente", SAPbobsCOM.BoUTBTableType.bott_NoObject)

		DbUtil.AddUserField("@BRABENEX_RINGLICUTE", "CodUte", "Codice utente", SAPbobsCOM.BoFieldTypes.db_Alpha, 8, True)

		DbUtil.AddUserKey("BRABENEX_RINGLICUTE", "IX_0", New String() {"CodUte"})

	End Sub

#End Region

End Class
