' Adds a one-character No/Yes flag to the OVTG system table, defaulting to N, which marks the
' entries to exclude from the VAT settlement communication.
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1047
  Public Shared Sub Upgrade()
    CreaCodiciIvaUF()
  End Sub

  Private Shared Sub CreaCodiciIvaUF()
    Dim oFieldVals As New Hashtable

    oFieldVals.Add("N", "No")
    oFieldVals.Add("Y", "Si")

    DbUtil.AddUserField("OVTG", "BRABENEX_EsclLiqIva", "Escludi da comunicazione liquidazione IVA", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, oFieldVals, "N")
  End Sub
End Class
