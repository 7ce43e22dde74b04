''' <summary>
''' Data step of DB upgrade 1063: the VAT settlements made before it selected their postings by
''' posting date ("P").
''' </summary>
Public Class DbUpgradeToVs1063

    Public Shared Sub Upgrade()
        DbUpgradeToVs1040.Esegui("UPDATE ""@BRABENEX_LIQIVA"" SET ""U_TipoData"" = 'P' WHERE ""U_TipoData"" IS NULL OR ""U_TipoData"" = ''")
    End Sub

End Class
