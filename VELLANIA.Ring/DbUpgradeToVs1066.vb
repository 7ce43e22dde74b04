Friend Class DbUpgradeToVs1066

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        CreaDistintaPagamentoMassivoUF()
    End Sub

#End Region

#Region "Metodi privati"

    ''' <summary>
    ''' Date field on the mass payment list table for the requested execution date.
    ''' </summary>
    Private Shared Sub CreaDistintaPagamentoMassivoUF()
        Common.DbUtil.AddUserField("@BRABENEX_RINGDISPMTE", "DataRichEsec", "Data rich. per esecuzione", _
                                   SAPbobsCOM.BoFieldTypes.db_Date)
    End Sub

#End Region

End Class
