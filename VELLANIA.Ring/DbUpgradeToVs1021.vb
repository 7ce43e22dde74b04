Class DbUpgradeToVs1021

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaSerieRegistriIvaUF()

    End Sub

    ''' <summary>
    ''' Aggiunge UF al registro IVA.
    ''' </summary>
    Private Shared Sub CreaSerieRegistriIvaUF()
        Dim validValues As New Hashtable
        validValues.Add("B", "")
        validValues.Add("S", "Solo reverse charge")

        ' New records default to "B", which has an empty description. "S" limits movement
        ' selection to reverse charge.
        Common.DbUtil.AddUserField("@BRABENEX_REGIVASERIE", "SelRevCharge", "Modo sel. mov. reverse charge.", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, validValues, "B")
    End Sub

End Class
