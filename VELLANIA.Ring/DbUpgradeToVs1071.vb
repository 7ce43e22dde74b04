' Runs this version's step, EliminaParametriScansione, entirely through
' DAL.DbUpgradeToVs1071.Upgrade, a separate class with the same name.
Imports VELLANIA.Common
Imports VELLANIA.Ring.DAL
Friend Class DbUpgradeToVs1071

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        EliminaParametriScansione()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub EliminaParametriScansione()
        DAL.DbUpgradeToVs1071.Upgrade()
    End Sub

#End Region

End Class
