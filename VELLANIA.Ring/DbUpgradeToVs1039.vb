' Adds a leasing account and a first-year instalment count to the leasing contract table, then
' appends both as find columns of the BRABENEX_ContrLeasin object. It uses the same load, append,
' update and release steps as the earlier leasing upgrades. When the object is missing, nothing is
' updated.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1039

#Region "Methods"

	Shared Sub Upgrade()

		CreaContrattiLeasingUF()
		AggiornaDefinizioneContrattoLeasingUDO()

	End Sub

	Private Shared Sub CreaContrattiLeasingUF()

		'Conto leasing
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "ContoLeasing", "Conto leasing", SAPbobsCOM.BoFieldTypes.db_Alpha, 15)

		'N° rate primo anno
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "NumRatePrimoAnno", "N° rate primo anno", SAPbobsCOM.BoFieldTypes.db_Numeric)

	End Sub

	Private Shared Sub AggiornaDefinizioneContrattoLeasingUDO()

		Dim oUserObjectsMD As SAPbobsCOM.UserObjectsMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

		If oUserObjectsMD.GetByKey("BRABENEX_ContrLeasin") Then
			Dim oFC As SAPbobsCOM.UserObjectMD_FindColumns = oUserObjectsMD.FindColumns

			'Conto leasing
			oFC.Add()
			oFC.ColumnAlias = "U_ContoLeasing" : oFC.Add()

			'N° rate primo anno
			oFC.ColumnAlias = "U_NumRatePrimoAnno"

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
