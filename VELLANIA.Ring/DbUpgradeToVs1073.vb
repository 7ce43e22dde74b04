Friend Class DbUpgradeToVs1073

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        CreaAddonsUF()
    End Sub

#End Region

#Region "Metodi privati"

    ''' <summary>
    ''' Alphanumeric field of up to 254 characters on the add-ons table, holding the API licence
    ''' key.
    ''' </summary>
    Private Shared Sub CreaAddonsUF()
        Common.DbUtil.AddUserField("@BRABENEX_ADDONS", "ChiaveLicenzaAPI", "Chiave di licenza per API", _
              SAPbobsCOM.BoFieldTypes.db_Alpha, 254)
    End Sub

#End Region

End Class
