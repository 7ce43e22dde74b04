' Relabels the PCH1 flag added earlier and adds the same three fields to JDT1 journal lines: an
' N/Y Rateo flag that defaults to N, plus start and end dates.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1029

#Region "Methods"

	Shared Sub Upgrade()
		CambiaDescrizioneCampoRateiRisconti()

		CreaRateiUF_PrimaNota()
	End Sub

	Private Shared Sub CambiaDescrizioneCampoRateiRisconti()
		' Only the label changes and the field name stays, so existing data and references to
		' BRABENEX_RateoRisc still hold.
		DbUtil.ChangeFieldDescription("PCH1", "BRABENEX_RateoRisc", "Rateo")
	End Sub

	Private Shared Sub CreaRateiUF_PrimaNota()

		Dim oValidValues As Hashtable = New Hashtable
		oValidValues.Add("N", "No")
		oValidValues.Add("Y", "Si")
		' On JDT1 the flag is named BRABENEX_Rateo, while the two date fields reuse the PCH1 names
		' BRABENEX_RatDataIni and BRABENEX_RatDataFin.
		DbUtil.AddUserField("JDT1", "BRABENEX_Rateo", "Rateo", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oValidValues, "N")

		DbUtil.AddUserField("JDT1", "BRABENEX_RatDataIni", "Data inizio competenza", SAPbobsCOM.BoFieldTypes.db_Date, SAPbobsCOM.BoFldSubTypes.st_None)
		DbUtil.AddUserField("JDT1", "BRABENEX_RatDataFin", "Data fine competenza", SAPbobsCOM.BoFieldTypes.db_Date, SAPbobsCOM.BoFldSubTypes.st_None)

	End Sub

#End Region

End Class
