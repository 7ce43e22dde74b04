' Widens the user-code field of three tables to an edit size of 25, with one ChangeFieldEditSize
' call per table; the three calls do not depend on each other.
Imports VELLANIA.Common

Friend Class DbUpgradeToVs1046
  Public Shared Sub Upgrade()
    AggiornaRingEccezioniUF()
    AggiornaRegistroModificheUF()
    AggiornaLicenzaUtenteUF()
  End Sub

  Private Shared Sub AggiornaRingEccezioniUF()
    DbUtil.ChangeFieldEditSize("@BRABENEX_RINGECCEZ", "Utente", 25)
  End Sub

  Private Shared Sub AggiornaRegistroModificheUF()
    DbUtil.ChangeFieldEditSize("@BRABENEX_RINGREGMOD", "CodUtente", 25)
  End Sub

  Private Shared Sub AggiornaLicenzaUtenteUF()
    DbUtil.ChangeFieldEditSize("@BRABENEX_RINGLICUTE", "CodUte", 25)
  End Sub
End Class
