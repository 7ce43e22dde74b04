''' <summary>
''' Creates the BRABENEX_VALDEF24TEL user table for telematic F24 default values and adds its fields
''' in groups: header SIA codes, taxpayer data, tax domicile, payment, payment certification and
''' print destination. The table is created before any field because every field is attached to it.
''' </summary>
Friend Class DbUpgradeToVs1067

#Region "Metodi pubblici"

    Public Shared Sub Upgrade()
        CreaValoriDefaultF24TelematicoUT()
    End Sub

#End Region

#Region "Metodi privati"

    Private Shared Sub CreaValoriDefaultF24TelematicoUT()
        ' The table name is passed without the @ prefix, while every AddUserField call below names
        ' it @BRABENEX_VALDEF24TEL, the form under which user-table fields are addressed.
        ' bott_NoObject makes it a plain table not tied to a UDO type.
        Common.DbUtil.AddUserTable("BRABENEX_VALDEF24TEL", "PRINOFEN: Valori default F24 telemat", _
                                         SAPbobsCOM.BoUTBTableType.bott_NoObject)


        ' Progressivo is a numeric field of size 8. Every field through DeStampa_Destin passes
        ' True as the last argument, with two exceptions.
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                             "Progressivo", "Progressivo", SAPbobsCOM.BoFieldTypes.db_Numeric, 8, True)
        ' Both SIA code fields are five-character alpha fields.
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                         "Int_CodSiaMittente", "Intest.: codice SIA mittente", SAPbobsCOM.BoFieldTypes.db_Alpha, 5, True)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                         "Int_CodSiaVeicolat", "Intest. codice SIA veicolatore", SAPbobsCOM.BoFieldTypes.db_Alpha, 5, True)
        ' These two taxpayer fields pass False as the last argument, unlike their neighbours.
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                       "Contr_SecCodFisc", "Contrib.: secondo c.f.", SAPbobsCOM.BoFieldTypes.db_Alpha, 16, False)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "Contr_CodIdentific", "Contrib.: cod. identificativo", SAPbobsCOM.BoFieldTypes.db_Alpha, 2, False)
        ' A numeric field of size 1 holds a single digit.
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "Contr_PerAnnoSol", "Contrib.: periodo anno solare", SAPbobsCOM.BoFieldTypes.db_Numeric, 1, True)

        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "DomFisc_Comune", "Domicilio fiscale: comune", SAPbobsCOM.BoFieldTypes.db_Alpha, 25, True)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "DomFisc_Provincia", "Domicilio fiscale: provincia", SAPbobsCOM.BoFieldTypes.db_Alpha, 2, True)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "DomFisc_Indirizzo", "Domicilio fiscale: indirizzo", SAPbobsCOM.BoFieldTypes.db_Alpha, 35, True)

        ' The bank id is numeric of size 8, like Progressivo. The firmatario and titolare fields
        ' take one character each.
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "Pag_IdBancaIntPass", "Pagamento: id banca passiva", SAPbobsCOM.BoFieldTypes.db_Numeric, 8, True)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "Pag_Firmatario", "Pagamento: firmatario", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, True)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "Pag_TitolarePag", "Pagamento: titolare pagamento", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, True)
        ' The c.f. fields, here and in AttPag_CFMittente and Contr_SecCodFisc, are all 16
        ' characters long.
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "Pag_CFTitolare", "Pagamento: c.f. titolare", SAPbobsCOM.BoFieldTypes.db_Alpha, 16, True)

        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "AttPag_CFMittente", "Attestazione pag.: c.f. mitt.", SAPbobsCOM.BoFieldTypes.db_Alpha, 16, True)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "AttPag_AbiMitt", "Attestazione pag.: ABI mitt.", SAPbobsCOM.BoFieldTypes.db_Alpha, 5, True)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "AttPag_CabMitt", "Attestazione pag.: CAB mitt.", SAPbobsCOM.BoFieldTypes.db_Alpha, 5, True)

        ' DeStampa_Destin is the only print-destination field given the trailing True. The other
        ' five are added without the last argument, so they use whatever the helper applies when
        ' it is omitted.
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "DeStampa_Destin", "Dest. stampa: destinatario", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, True)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "DeStampa_Denominaz", "Dest. stampa: denominazione", SAPbobsCOM.BoFieldTypes.db_Alpha, 45)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "DeStampa_CAP", "Dest. stampa: CAP", SAPbobsCOM.BoFieldTypes.db_Alpha, 5)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "DeStampa_Comune", "Dest. stampa: comune", SAPbobsCOM.BoFieldTypes.db_Alpha, 25)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "DeStampa_Provincia", "Dest. stampa: provincia", SAPbobsCOM.BoFieldTypes.db_Alpha, 2)
        Common.DbUtil.AddUserField("@BRABENEX_VALDEF24TEL", _
                                   "DeStampa_Indirizzo", "Dest. stampa: indirizzo", SAPbobsCOM.BoFieldTypes.db_Alpha, 34)
    End Sub

#End Region

End Class
