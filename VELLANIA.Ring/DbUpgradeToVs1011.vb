''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1011

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        CreaDistintaPagamentoMassivoUT()

        CreaDistintaPagamentoMassivoRateUT()

    End Sub

    ''' <summary>
    ''' Crea tabella "Distinta pag. massivi tes."
    ''' </summary>
    Private Shared Sub CreaDistintaPagamentoMassivoUT()
        ' The header table has only the standard Code and Name columns. It must exist before the
        ' rows table links to it.
        Common.DbUtil.AddUserTable("BRABENEX_RINGDISPMTE", "PRINOFEN: Distinta pag. massivi tes.", SAPbobsCOM.BoUTBTableType.bott_NoObject)
    End Sub

    ''' <summary>
    ''' Crea tabella "Distinta pag. massivi rate"
    ''' </summary>
    Private Shared Sub CreaDistintaPagamentoMassivoRateUT()
        Common.DbUtil.AddUserTable("BRABENEX_RINGDISPMDE", "PRINOFEN: Distinta pag. massivi rate", SAPbobsCOM.BoUTBTableType.bott_NoObject)
        ' IdDistinta is linked to the header table, and its 8 characters match that table's Code.
        Common.DbUtil.AddUserField("@BRABENEX_RINGDISPMDE", "IdDistinta", "Id distinta", SAPbobsCOM.BoFieldTypes.db_Alpha, 8, "BRABENEX_RINGDISPMTE")
        Common.DbUtil.AddUserField("@BRABENEX_RINGDISPMDE", "ObjType", "Tipo documento", SAPbobsCOM.BoFieldTypes.db_Alpha, 20)
        Common.DbUtil.AddUserField("@BRABENEX_RINGDISPMDE", "DocEntry", "DocEntry", SAPbobsCOM.BoFieldTypes.db_Numeric, 8)
        ' Together with ObjType and DocEntry, this field identifies one installment of a document.
        Common.DbUtil.AddUserField("@BRABENEX_RINGDISPMDE", "InstallmentId", "Identificativo rata", SAPbobsCOM.BoFieldTypes.db_Numeric, 8)
        ' The amount uses the price subtype.
        Common.DbUtil.AddUserField("@BRABENEX_RINGDISPMDE", "Importo", "Importo che verrà corrisposto", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Price)

    End Sub

End Class
