' Removes the formatted searches on two form types, a user field on PCH1 and a user query as one
' upgrade step, each through Common.DbUtil.
Imports VELLANIA.Common
Friend Class DbUpgradeToVs1059

#Region "Metodi pubblici"

    ''' <summary>
    ''' The formatted searches on U_BRABENEX_DESCCONTO are removed before the field they read.
    ''' </summary>
    Public Shared Sub Upgrade()
        RimuoviDescrizioneContoFattAcqServizioFS()
        RimuoviDescrizioneContoUF()
        RimuoviDescrizioneContoDocServizioUQ()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub RimuoviDescrizioneContoFattAcqServizioFS()
        Try
            ' Each form type has its own Try, so an ApplicationException on 141 still lets 181 be
            ' processed. Any other exception is rethrown unchanged by the bare Throw. The
            ' ApplicationException clause must come first, or the general clause would catch it.
            Common.DbUtil.RemoveFormattedSearch("141", "39", _
                                                "U_BRABENEX_DESCCONTO")
        Catch ex As ApplicationException
        Catch ex As Exception
            Throw
        End Try
        Try
            Common.DbUtil.RemoveFormattedSearch("181", "39", _
                                                "U_BRABENEX_DESCCONTO")
        Catch ex As ApplicationException
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Shared Sub RimuoviDescrizioneContoUF()
        Try
            ' Same pattern: only ApplicationException is ignored, so a failure of that type does
            ' not stop the later removal of the user query.
            Common.DbUtil.RemoveUserField("PCH1", "BRABENEX_DESCCONTO")
        Catch ex As ApplicationException
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Shared Sub RimuoviDescrizioneContoDocServizioUQ()
        Try
            Common.DbUtil.RemoveUserQuery(DbUpgraderConst.RING_QUERY_CATEGORY_DESC, "Descrizione conto doc servizio")
        Catch ex As ApplicationException
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
