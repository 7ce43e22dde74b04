''' <summary>
''' Adds to OJDT a two-character alpha field, RING_RR_TipoRett, whose valid values are NN, RA and
''' RI, defaulting to NN; the size of 2 fits each code exactly.
''' </summary>
Friend Class DbUpgradeToVs1061

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        CreaPrimaNotaTipoRettificaRateoRiscontoUF()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub CreaPrimaNotaTipoRettificaRateoRiscontoUF()
        Dim ht As New Hashtable

        ht.Add("NN", "Nessuno")
        ht.Add("RA", "Rateo")
        ht.Add("RI", "Risconto")
        Common.DbUtil.AddUserField("OJDT", "RING_RR_TipoRett", _
                                   "Ratei/risconti: tipo rettifica", SAPbobsCOM.BoFieldTypes.db_Alpha, 2, ht, "NN")
    End Sub

#End Region

End Class
