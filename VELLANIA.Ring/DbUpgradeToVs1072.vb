Friend Class DbUpgradeToVs1072

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        AggiornaContrattiLeasingUF()
    End Sub

#End Region

#Region "Metodi privati"

    ''' <summary>
    ''' Sets the edit size of both instalment-count fields to 5.
    ''' </summary>
    Private Shared Sub AggiornaContrattiLeasingUF()
        Common.DbUtil.ChangeFieldEditSize("@BRABENEX_CONTRLEASIN", "NumRatePeriodo", 5)
        Common.DbUtil.ChangeFieldEditSize("@BRABENEX_CONTRLEASIN", "NumRateTotali", 5)
    End Sub

#End Region

End Class
