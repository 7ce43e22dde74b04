' Reworks the VAT register definitions for reverse charge. Upgrade first adds the Y and Z Tipo
' codes and a new category field, then runs DAL.DbUpgradeToVs1040 to update the stored
' definitions. Only after that does it remove the S, T, Q and R Tipo codes, so the data step runs
' while both old and new codes are listed. Last, the new field joins the find columns of the
' BRABENEX_RegIvaDef object, and two reverse-charge totals are added to the VAT settlement table.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1040

#Region "Methods"

    Shared Sub Upgrade()

		AggiornaDefinizioneRegistriIvaUF()
		AggiornaDatiDefinizioniRegistriIVA()

		RimuoviValidValuesDefinizioneRegistriIva()
		AggiornaDefinizioneRegistriIvaUDO()
		CreaLiquidazioneIvaUF()

	End Sub

	Private Shared Sub AggiornaDefinizioneRegistriIvaUF()

		'Tipo
		Dim oValidValues As Hashtable = New Hashtable

		oValidValues.Add("Y", "Reverse charge acquisti")
		oValidValues.Add("Z", "Reverse charge vendite")

		DbUtil.AddFieldValidValues("@BRABENEX_REGIVADEF", "Tipo", oValidValues)

		'Cat. reverse charge liq. IVA
		oValidValues = New Hashtable

		oValidValues.Add("N", "Nessuna")
		oValidValues.Add("U", "Transazioni UE")
		oValidValues.Add("A", "Autofatture")
		oValidValues.Add("7", "Reverse charge art.74 c.7/8")
		oValidValues.Add("R", "Reverse charge")

		' Category N is the default. The R here is a code of this new field, separate from the
		' Tipo code R removed later.
		DbUtil.AddUserField("@BRABENEX_REGIVADEF", "CatRevChargeLiqIva", "Cat. reverse charge liq. IVA", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oValidValues, "N", True)

	End Sub

	Private Shared Sub RimuoviValidValuesDefinizioneRegistriIva()

		'Acquisti intra's
		DbUtil.RemoveFieldValidValues("@BRABENEX_REGIVADEF", "Tipo", "S")

		'Acquisti ex art.17 c.2
		DbUtil.RemoveFieldValidValues("@BRABENEX_REGIVADEF", "Tipo", "T")

		'Vendite ex art.21 c.4
		DbUtil.RemoveFieldValidValues("@BRABENEX_REGIVADEF", "Tipo", "Q")

		'Acquisti esercizio pro rata
		DbUtil.RemoveFieldValidValues("@BRABENEX_REGIVADEF", "Tipo", "R")

	End Sub

	Private Shared Sub AggiornaDatiDefinizioniRegistriIVA()

		' The DAL qualifier selects the class of the same name in the DAL namespace rather than
		' this class.
		DAL.DbUpgradeToVs1040.Upgrade()

	End Sub

	Private Shared Sub AggiornaDefinizioneRegistriIvaUDO()

		Dim oUserObjectsMD As SAPbobsCOM.UserObjectsMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

		If oUserObjectsMD.GetByKey("BRABENEX_RegIvaDef") Then
			Dim oFC As SAPbobsCOM.UserObjectMD_FindColumns = oUserObjectsMD.FindColumns

			'Cat. reverse charge liq. IVA
			oFC.Add()
			oFC.ColumnAlias = "U_CatRevChargeLiqIva"

			Dim retValue As Integer = oUserObjectsMD.Update
			ComUtils.Release(oUserObjectsMD)

			If retValue <> 0 Then
				Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
			End If
		Else
			ComUtils.Release(oUserObjectsMD)
		End If

	End Sub

	Private Shared Sub CreaLiquidazioneIvaUF()
		DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaRevChaD", "IVA reverse charge debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
		DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaRevChaC", "IVA reverse charge credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
	End Sub

#End Region

End Class
