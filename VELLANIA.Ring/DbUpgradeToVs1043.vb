' Adds redemption, bank debit day, insurance and asset book fields to the leasing contract table.
' It then updates the BRABENEX_ContrLeasin object to search on them and to keep a change log.
' Fields are added before the object update because the find columns name them. If the object is
' absent, it is released untouched.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1043

#Region "Methods"

    Shared Sub Upgrade()

        CreaContrattiLeasingUF()
        AggiornaDefinizioneContrattoLeasingUDO()

    End Sub

    Private Shared Sub CreaContrattiLeasingUF()

		'Data riscatto
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "DataRiscatto", "Data riscatto", SAPbobsCOM.BoFieldTypes.db_Date)

		'Valore riscatto
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "ValoreRiscatto", "Valore riscatto", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

		'Giorno di addebito in banca
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "GiornoAddebito", "Giorno di addebito in banca", SAPbobsCOM.BoFieldTypes.db_Numeric)

		'Assicurazione compresa
		Dim oValidValues As Hashtable = New Hashtable
		oValidValues.Add("N", "No")
		' Insurance uses N and S, not the N and Y of the other flags, so code reading it must test
		' for S.
		oValidValues.Add("S", "Si")
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "AssicurazComp", "Assicurazione compresa", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oValidValues, "N")

		'Descrizione assicurazione
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "AssicurazDes", "Descrizione assicurazione", SAPbobsCOM.BoFieldTypes.db_Alpha, 200)

		'Numero libro cespiti
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "NumLibroCes", "Numero libro cespiti", SAPbobsCOM.BoFieldTypes.db_Alpha, 100)

		'Numero libro cespiti officina
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "NumLibroCesOff", "Numero libro cespiti officina", SAPbobsCOM.BoFieldTypes.db_Alpha, 100)

	End Sub

	Private Shared Sub AggiornaDefinizioneContrattoLeasingUDO()

		Dim oUserObjectsMD As SAPbobsCOM.UserObjectsMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

		If oUserObjectsMD.GetByKey("BRABENEX_ContrLeasin") Then
			' oUDO is the same object as oUserObjectsMD, so the log settings made through it are
			' part of the Update below.
			Dim oUDO As SAPbobsCOM.UserObjectsMD = oUserObjectsMD
			Dim oFC As SAPbobsCOM.UserObjectMD_FindColumns = oUserObjectsMD.FindColumns

			'Data riscatto
			oFC.Add() : oFC.ColumnAlias = "U_DataRiscatto"

			'Valore riscatto
			oFC.Add() : oFC.ColumnAlias = "U_ValoreRiscatto"

			'Giorno di addebito in banca
			oFC.Add() : oFC.ColumnAlias = "U_GiornoAddebito"

			'Assicurazione compresa
			oFC.Add() : oFC.ColumnAlias = "U_AssicurazComp"

			'Descrizione assicurazione
			oFC.Add() : oFC.ColumnAlias = "U_AssicurazDes"

			'Numero libro cespiti
			oFC.Add() : oFC.ColumnAlias = "U_NumLibroCes"

			'Numero libro cespiti officina
			oFC.Add() : oFC.ColumnAlias = "U_NumLibroCesOff"

			' Turns on change logging for contracts into the ABRABENEX_CONTRLEASI table.
			oUDO.CanLog = SAPbobsCOM.BoYesNoEnum.tYES
			oUDO.LogTableName = "ABRABENEX_CONTRLEASI"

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
