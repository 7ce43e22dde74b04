''' <summary>
''' Rebuilds the user key IX_0 of the per-user unlock table over IdUtente, IdSerie and CodiceBpDi.
''' The old key is removed first so the same name can be added again.
''' </summary>
Friend Class DbUpgradeToVs1069

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        AggiornaSblocchiPerUtenteUK()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub AggiornaSblocchiPerUtenteUK()
        Common.DbUtil.RemoveUserKey("@BRABENEX_SBLOCUTENTE", "IX_0")
        Common.DbUtil.AddUserKey("BRABENEX_SBLOCUTENTE", "IX_0", _
                                 New String() {"IdUtente", _
                                               "IdSerie", _
                                               "CodiceBpDi"})
    End Sub

#End Region

End Class
