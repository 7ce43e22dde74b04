Class DbUpgradeToVs1025

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaLiquidazioneIvaUF()

    End Sub

    ''' <summary>
    ''' Aggiunge UF su testata liq. IVA.
    ''' </summary>
    Private Shared Sub CreaLiquidazioneIvaUF()
        Dim validValues As New Hashtable
        validValues.Add("R", "Data registrazione")
        validValues.Add("D", "Data documento")

        ' New records default to "R", the posting date. "D" makes the Plafond calculation use the
        ' document date instead.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "DataCalcoloPlafond", "Data per calcolo Plafond", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, validValues, "R", True)
    End Sub

End Class
