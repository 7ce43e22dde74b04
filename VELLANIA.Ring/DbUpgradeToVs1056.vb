' Adds a 15-character field to the mass payment batch table that holds the general-ledger account
' of the internal bank.
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1056
  Public Shared Sub Upgrade()
    CreaDistintaPagamentoMassivoUF()
  End Sub

  Private Shared Sub CreaDistintaPagamentoMassivoUF()
    DbUtil.AddUserField("@BRABENEX_RINGDISPMTE", "ContoBancaInt", "Conto Co.Ge. banca interna", SAPbobsCOM.BoFieldTypes.db_Alpha, 15)
  End Sub
End Class
