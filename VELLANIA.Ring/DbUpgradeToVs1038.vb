' Extends the leasing contract table with more fields and adds them to the find columns of the
' existing BRABENEX_ContrLeasin object. The fields are created first because the object update
' names them by their U_ aliases. If the object is not found, the fields are still added but the
' object is left unchanged.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1038

#Region "Methods"

	Shared Sub Upgrade()

		CreaContrattiLeasingUF()
		AggiornaDefinizioneContrattoLeasingUDO()

	End Sub

	Private Shared Sub CreaContrattiLeasingUF()

		'Descrizione
		DbUtil.ChangeFieldEditSize("@BRABENEX_CONTRLEASIN", "Descrizione", 254)

		'Valore del bene
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "ValoreBene", "Valore del bene", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

		'Valore del contratto
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "ValoreContratto", "Valore del contratto", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

		'Periodicità
		Dim oValidValues As Hashtable = New Hashtable
		oValidValues.Add("M", "Mensile")
		oValidValues.Add("T", "Trimestrale")
		oValidValues.Add("A", "Annuale")
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "Periodicita", "Periodicità", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oValidValues, "M", True)

		'Data del contratto
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "DataContratto", "Data contratto", SAPbobsCOM.BoFieldTypes.db_Date)

		'Data fine contratto
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "DataFineContratto", "Data fine contratto", SAPbobsCOM.BoFieldTypes.db_Date)

		'Codice iva
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "CodiceIva", "Codice IVA", SAPbobsCOM.BoFieldTypes.db_Alpha, 8)

		'Id banca d'appoggio
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "IdBanca", "Id banca d'appoggio", SAPbobsCOM.BoFieldTypes.db_Numeric)

	End Sub


	Private Shared Sub AggiornaDefinizioneContrattoLeasingUDO()

		Dim oUserObjectsMD As SAPbobsCOM.UserObjectsMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

		' GetByKey loads the stored definition, so Update changes that definition in place rather
		' than adding a new object.
		If oUserObjectsMD.GetByKey("BRABENEX_ContrLeasin") Then
			Dim oFC As SAPbobsCOM.UserObjectMD_FindColumns = oUserObjectsMD.FindColumns

			'Valore del bene
			oFC.Add()
			oFC.ColumnAlias = "U_ValoreBene" : oFC.Add()

			'Valore del contratto
			oFC.ColumnAlias = "U_ValoreContratto" : oFC.Add()

			'Periodicità
			oFC.ColumnAlias = "U_Periodicita" : oFC.Add()

			'Data del contratto
			oFC.ColumnAlias = "U_DataContratto" : oFC.Add()

			'Data fine contratto
			oFC.ColumnAlias = "U_DataFineContratto" : oFC.Add()

			'Codice iva
			oFC.ColumnAlias = "U_CodiceIva" : oFC.Add()

			'Id banca d'appoggio
			oFC.ColumnAlias = "U_IdBanca"

			' The result is kept before Release, so the object is freed on both success and
			' failure. Any nonzero value is an error whose code and text are read back from
			' Company.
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
