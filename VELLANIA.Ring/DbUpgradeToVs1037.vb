' Sets up leasing contracts in three steps: a master-data user table, a user-defined object over
' it, and two PCH1 fields that tie invoice lines to a contract. Upgrade runs these steps in that
' order. The object's TableName points at the table and its find columns name the table's fields,
' so both must already exist. PCH1 lines refer to a contract by its 30-character number.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1037

#Region "Methods"

    Shared Sub Upgrade()

		CreaContrattiLeasingUT()
		CreaContrattoLeasingUDO()

		CreaDocDettagliLeasingUF()

	End Sub

	Private Shared Sub CreaContrattiLeasingUT()

		' bott_MasterData lets this table back the master-data object defined in
		' CreaContrattoLeasingUDO.
		DbUtil.AddUserTable("BRABENEX_CONTRLEASIN", "PRINOFEN: Contratti leasing", SAPbobsCOM.BoUTBTableType.bott_MasterData)

		'BP
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "CodiceBP", "BP", SAPbobsCOM.BoFieldTypes.db_Alpha, 15, True)

		'Numero contratto
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "NumContratto", "Numero contratto", SAPbobsCOM.BoFieldTypes.db_Alpha, 30, True)

		'Descrizione
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "Descrizione", "Descrizione", SAPbobsCOM.BoFieldTypes.db_Alpha, 100)

		'Data inizio
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "DataInizio", "Data inizio", SAPbobsCOM.BoFieldTypes.db_Date, True)

		'Numero rate periodiche
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "NumRatePeriodo", "Numero rate periodiche", SAPbobsCOM.BoFieldTypes.db_Numeric, 2, True)

		'Numero totale rate
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "NumRateTotali", "Numero totale rate", SAPbobsCOM.BoFieldTypes.db_Numeric, 2, True)

		'Importo canone anticipato
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "CanoneAnticipato", "Importo canone anticipato", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

		'Importo canone periodico
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "CanonePeriodico", "Importo canone periodico", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

		'Canone periodico deducibile
		DbUtil.AddUserField("@BRABENEX_CONTRLEASIN", "CanonePeriodDed", "Canone periodico deducibile", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

		' Key on the contract number, and PCH1.BRABENEX_ConLeasing is 30 characters to match
		' NumContratto.
		DbUtil.AddUserKey("BRABENEX_CONTRLEASIN", "IX_0", New String() {"NumContratto"})

	End Sub

	Private Shared Sub CreaContrattoLeasingUDO()

		Dim oUserObjectsMD As SAPbobsCOM.UserObjectsMD = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD)

		' Later upgrades look the object up with GetByKey on this Code, so it must stay
		' BRABENEX_ContrLeasin.
		oUserObjectsMD.Code = "BRABENEX_ContrLeasin"
		oUserObjectsMD.Name = "Contratto Leasing"
		oUserObjectsMD.TableName = "BRABENEX_CONTRLEASIN"
		' The object type matches the table type; records can be deleted and found but not
		' cancelled.
		oUserObjectsMD.ObjectType = SAPbobsCOM.BoUDOObjType.boud_MasterData
		oUserObjectsMD.CanCancel = SAPbobsCOM.BoYesNoEnum.tNO
		oUserObjectsMD.CanDelete = SAPbobsCOM.BoYesNoEnum.tYES
		oUserObjectsMD.CanFind = SAPbobsCOM.BoYesNoEnum.tYES

		' Each alias below, once followed by Add, becomes a column of the object's Find form,
		' starting with the Code key and then each U_ field created above.
		Dim oFC As SAPbobsCOM.UserObjectMD_FindColumns = oUserObjectsMD.FindColumns

		'Codice
		oFC.ColumnAlias = "Code" : oFC.Add()

		'BP
		oFC.ColumnAlias = "U_CodiceBP" : oFC.Add()

		'Numero contratto
		oFC.ColumnAlias = "U_NumContratto" : oFC.Add()

		'Descrizione
		oFC.ColumnAlias = "U_Descrizione" : oFC.Add()

		'Data inizio
		oFC.ColumnAlias = "U_DataInizio" : oFC.Add()

		'Numero rate periodiche
		oFC.ColumnAlias = "U_NumRatePeriodo" : oFC.Add()

		'Numero totale rate
		oFC.ColumnAlias = "U_NumRateTotali" : oFC.Add()

		'Importo canone anticipato
		oFC.ColumnAlias = "U_CanoneAnticipato" : oFC.Add()

		'Importo canone periodico
		oFC.ColumnAlias = "U_CanonePeriodico" : oFC.Add()

		'Canone periodico deducibile
		oFC.ColumnAlias = "U_CanonePeriodDed" : oFC.Add()

		DbUtil.AddUDO(oUserObjectsMD)

	End Sub

	Private Shared Sub CreaDocDettagliLeasingUF()

		DbUtil.AddUserField("PCH1", "BRABENEX_ConLeasing", "N° Contratto leasing", SAPbobsCOM.BoFieldTypes.db_Alpha, 30)

		Dim oValidValues As Hashtable = New Hashtable
		oValidValues.Add("N", "Non includere in prospetto leasing")
		oValidValues.Add("Y", "Includi in prospetto leasing")
		' Lines stay out of the leasing report unless set to Y, since the default is N.
		DbUtil.AddUserField("PCH1", "BRABENEX_IncLeasing", "Incl. in prospetto leasing", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oValidValues, "N")

	End Sub

#End Region

End Class
