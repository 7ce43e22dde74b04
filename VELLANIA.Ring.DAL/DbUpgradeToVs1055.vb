''' <summary>
''' Data step of DB upgrade 1055: the mass-payment batches made before it were all outgoing, open
''' and unlocked.
''' </summary>
Public Class DbUpgradeToVs1055

    Public Shared Sub Upgrade()
        DbUpgradeToVs1040.Esegui("UPDATE ""@BRABENEX_RINGDISPMTE"" SET ""U_TipoPag"" = 'U' WHERE ""U_TipoPag"" IS NULL OR ""U_TipoPag"" = ''")
        DbUpgradeToVs1040.Esegui("UPDATE ""@BRABENEX_RINGDISPMTE"" SET ""U_Bloccata"" = 'N' WHERE ""U_Bloccata"" IS NULL")
        DbUpgradeToVs1040.Esegui("UPDATE ""@BRABENEX_RINGDISPMTE"" SET ""U_Chiusa"" = 'N' WHERE ""U_Chiusa"" IS NULL")
    End Sub

End Class
