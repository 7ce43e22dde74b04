' Adds the N/Y Collegabile flag to OJDT journal headers, defaulting to N and using the same field
' name BRABENEX_COLLEGABIL as on OPCH.
Option Explicit On

Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1032

#Region "Methods"

    Shared Sub Upgrade()

        CreaPrimaNotaCollegabileUF()

    End Sub

    Private Shared Sub CreaPrimaNotaCollegabileUF()

        Dim oValidValues As Hashtable = New Hashtable
        oValidValues.Add("N", "No")
        oValidValues.Add("Y", "Si")
        DbUtil.AddUserField("OJDT", "BRABENEX_COLLEGABIL", "Collegabile", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oValidValues, "N")

    End Sub

#End Region

End Class
