' Adds three fields to PCH1 lines: a one-character N/Y Rateo/Risconto flag that defaults to N, and
' two dates marking the start and end of the period the line covers.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1028

#Region "Methods"

	Shared Sub Upgrade()
        CreaRateiRiscontiUF()
	End Sub

    Private Shared Sub CreaRateiRiscontiUF()

        Dim oValidValues As Hashtable = New Hashtable
        oValidValues.Add("N", "No")
        oValidValues.Add("Y", "Si")
        DbUtil.AddUserField("PCH1", "BRABENEX_RateoRisc", "Rateo/Risconto", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oValidValues, "N")

        DbUtil.AddUserField("PCH1", "BRABENEX_RatDataIni", "Data inizio competenza", SAPbobsCOM.BoFieldTypes.db_Date, SAPbobsCOM.BoFldSubTypes.st_None)
        DbUtil.AddUserField("PCH1", "BRABENEX_RatDataFin", "Data fine competenza", SAPbobsCOM.BoFieldTypes.db_Date, SAPbobsCOM.BoFldSubTypes.st_None)

	End Sub

#End Region

End Class
