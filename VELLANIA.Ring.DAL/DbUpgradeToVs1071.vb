''' <summary>
''' Data step of DB upgrade 1071: the scanner settings are no longer kept. Each settings group has
''' its own two-letter code prefix, and "SC" is the scanner's.
''' </summary>
Public Class DbUpgradeToVs1071

    Public Shared Sub Upgrade()
        DbUpgradeToVs1040.Esegui("DELETE FROM ""@BRABENEX_RINGPARAMS"" WHERE ""Code"" LIKE 'SC%'")
    End Sub

End Class
