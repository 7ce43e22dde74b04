' Creates a plain user table of journal-book progressives for each year and period. Each row holds
' the page and row ranges and the closing debit and credit balances. The table is created before
' its fields and key, since both refer to it.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1030

#Region "Methods"

	Shared Sub Upgrade()
		CreaGiornaleBollatoProgressiviUT()
	End Sub

	Private Shared Sub CreaGiornaleBollatoProgressiviUT()

		DbUtil.AddUserTable("BRABENEX_GIOBOLPROGR", "PRINOFEN: Progress. giornale bollato", SAPbobsCOM.BoUTBTableType.bott_NoObject)

		' Fields name the table with the @ prefix, while AddUserTable and AddUserKey take the bare
		' name.
		DbUtil.AddUserField("@BRABENEX_GIOBOLPROGR", "PeriodCategoryId", "Id categoria periodo", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
		DbUtil.AddUserField("@BRABENEX_GIOBOLPROGR", "Anno", "Anno", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
		DbUtil.AddUserField("@BRABENEX_GIOBOLPROGR", "Periodo", "Periodo", SAPbobsCOM.BoFieldTypes.db_Alpha, 3)
		DbUtil.AddUserField("@BRABENEX_GIOBOLPROGR", "PaginaInizio", "Pagina iniziale", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
		DbUtil.AddUserField("@BRABENEX_GIOBOLPROGR", "PaginaFine", "Pagina finale", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
		DbUtil.AddUserField("@BRABENEX_GIOBOLPROGR", "RigaInizio", "Riga iniziale", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
		DbUtil.AddUserField("@BRABENEX_GIOBOLPROGR", "RigaFine", "Riga finale", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
		DbUtil.AddUserField("@BRABENEX_GIOBOLPROGR", "SaldoDare", "Saldo finale dare", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
		DbUtil.AddUserField("@BRABENEX_GIOBOLPROGR", "SaldoAvere", "Saldo finale avere", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

		' IX_0 over Anno and Periodo allows one row per year and period, so a second row with the
		' same Anno and Periodo is rejected. PeriodCategoryId is not part of the key.
		DbUtil.AddUserKey("BRABENEX_GIOBOLPROGR", "IX_0", New String() {"Anno", "Periodo"})

	End Sub

#End Region

End Class
