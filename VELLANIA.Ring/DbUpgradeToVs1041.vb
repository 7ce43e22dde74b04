' Adds supplier, serial number, fixed-asset account and notes fields to the leasing contract
' table, then appends the four as find columns of the BRABENEX_ContrLeasin object. The fields come
' first because the object update refers to them by alias. When GetByKey finds no object, the
' object is released and no update happens.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1041

#Region "Methods"

	Shared Sub Upgrade()

		CreaContrattiLeasingUF()
		AggiornaDefinizioneContrattoLeasingUDO()

	End Sub

	Private Shared Sub CreaContrattiLeasingUF()

		'Fornitore del bene
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "FornitoreBene", "Fornitore del bene", SAPbobsCOM.BoFieldTypes.db_Alpha, 15)

		'Matricola del bene
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "MatricolaBene", "Matricola del bene", SAPbobsCOM.BoFieldTypes.db_Alpha, 100)

		'Conto immobilizzazione
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "ContoImmob", "Conto immobilizzazione", SAPbobsCOM.BoFieldTypes.db_Alpha, 15)

		'Note
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "Note", "Note", SAPbobsCOM.BoFieldTypes.db_Alpha, 254)

	End Sub

	Private Shared Sub AggiornaDefinizioneContrattoLeasingUDO()

		Dim oUserObjectsMD As SAPbobsCOM.UserObjectsMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

		If oUserObjectsMD.GetByKey("BRABENEX_ContrLeasin") Then
			Dim oFC As SAPbobsCOM.UserObjectMD_FindColumns = oUserObjectsMD.FindColumns

			'Fornitore del bene
			oFC.Add()
			oFC.ColumnAlias = "U_FornitoreBene" : oFC.Add()

			'Matricola del bene
			oFC.ColumnAlias = "U_MatricolaBene" : oFC.Add()

			'Conto immobilizzazione
			oFC.ColumnAlias = "U_ContoImmob" : oFC.Add()

			'Note
			oFC.ColumnAlias = "U_Note"

			' Update's result is read before the COM object is released. A nonzero code becomes an
			' ApplicationException carrying Company's last error code and text.
			Dim retValue As Integer = oUserObjectsMD.Update
			ComUtils.Release(oUserObjectsMD)

			If retValue <> 0 Then
				Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
			End If
		Else
			ComUtils.Release(oUserObjectsMD)
		End If


	End Sub

#End Region

End Class
