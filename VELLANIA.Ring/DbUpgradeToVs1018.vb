''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1018

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaLiquidazioneIvaUF()

    End Sub

    ''' <summary>
    ''' Crea UF per liquidazione IVA.
    ''' </summary>
    Private Shared Sub CreaLiquidazioneIvaUF()
        ' Art. 74 debit and credit VAT amounts are added to the settlement table created in 1017.
        ' st_Sum stores them as amounts.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaArt74D", "IVA Art.74 debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaArt74C", "IVA Art.74 credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
    End Sub

End Class
