''' <summary>
''' Routine di aggiornamento.
''' </summary>
Class DbUpgradeToVs1017

    ''' <summary>
    ''' Aggiorna il DB del cliente in base a questa versione.
    ''' </summary>
    Public Shared Sub Upgrade()

        ' The table must exist before the next step, because the UDO there names BRABENEX_LIQIVA
        ' as its TableName. Both are master-data kinds: bott_MasterData here and boud_MasterData
        ' there.
        CreaLiquidazioneIvaUT()

        CreaLiquidazioneIvaUDO()

        ' This step works on the Tipo and SoloAcqRegRetr fields of @BRABENEX_REGIVADEF created by
        ' the 1016 upgrade, so that upgrade must already have run on the database.
        AggiornaRegistriIvaUF()

        CreaCodiciIvaUF()

        CreaRegistriIvaProgressiviUF()

    End Sub

    ''' <summary>
    ''' Crea UT per liquidazione IVA.
    ''' </summary>
    Private Shared Sub CreaLiquidazioneIvaUT()
        ' Unlike the bott_NoObject tables of other upgrades, this is a master-data table, so it
        ' can back the UDO from CreaLiquidazioneIvaUDO. Fields are added under the '@'-prefixed
        ' name, while the table and key calls use the bare name.
        Common.DbUtil.AddUserTable("BRABENEX_LIQIVA", "PRINOFEN: Liquidazione IVA", SAPbobsCOM.BoUTBTableType.bott_MasterData)

        ' Periodo is a 3-character code and Anno a numeric year. Together they are the pair
        ' indexed by IX_0 at the end of this method.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "Periodo", "Periodo", SAPbobsCOM.BoFieldTypes.db_Alpha, 3)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "Anno", "Anno", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "PeriodCategoryId", "Id categoria periodo", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "PaginaInizio", "Pagina iniziale", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "PaginaFine", "Pagina finale", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)

        ' Amounts come in pairs, D for debito and C for credito, with one pair per VAT source:
        ' sales, deferred sales, corrispettivi, purchases, deferred purchases, CEE self-invoices
        ' and self-invoices. All are floats with the st_Sum subtype.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaVenditeD", "IVA vendite debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaVenditeC", "IVA vendite credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaVenditeDiffD", "IVA differita vendite debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaVenditeDiffC", "IVA differita vendite credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaCorrispettiviD", "IVA corrispettivi debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaCorrispettiviC", "IVA corrispettivi credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaAcquistiD", "IVA acquisti debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaAcquistiC", "IVA acquisti credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaAcquistiDiffD", "IVA differita acquisti debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaAcquistiDiffC", "IVA differ. acquisti credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaAutofattCeeD", "IVA autofatture CEE debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaAutofattCeeC", "IVA autofatture CEE credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaAutofattD", "IVA autofatture debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "IvaAutofattC", "IVA autofatture credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

        ' Carry-over amounts follow the same D/C convention, but not all have both sides.
        ' MesePrecC, AnnoPrecC and AccontoVersatoC exist only as credit, and NonPagatoMesePrecD
        ' only as debit.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "ErroreMesePrecD", "Errore mese prec. debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "ErroreMesePrecC", "Errore mese prec. credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "MesePrecC", "Credito mese precedente", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "NonPagatoMesePrecD", "Non pagato mese precedente", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "AnnoPrecC", "Credito anno precedente", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "AccontoVersatoC", "Acconto versato", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "VariazioniD", "Variazioni debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "VariazioniC", "Varazioni credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        ' Memo fields take no size argument, unlike the Alpha and Numeric fields.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "DescVariazioni", "Desc. variazioni", SAPbobsCOM.BoFieldTypes.db_Memo)
        ' This is the only field with the st_Percentage subtype. ImpIntTrim below holds the
        ' quarterly interest as an amount.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "PercInteresseTrim", "Perc. interesse trimestrale", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Percentage)
        ' SommaD/SommaC and TotImpD/TotImpC are totals stored beside the detail amounts. This
        ' method only defines the columns and computes nothing.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "SommaD", "Somma debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "SommaC", "Somma credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "ImpIntTrim", "Tot. interesse trimestrale", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "TotImpD", "Tot. imposta debito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "TotImpC", "Tot. imposta credito", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

        ' These are payment details: a memo for warnings, the amount and date paid, and three
        ' 40-character text fields for reason, tax office and payment method.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "Avvisi", "Avvisi", SAPbobsCOM.BoFieldTypes.db_Memo)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "ImportoPagato", "Importo pagato", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "DataPagamento", "Data pagamento", SAPbobsCOM.BoFieldTypes.db_Date)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "MotivoPagamento", "Motivo pagamento", SAPbobsCOM.BoFieldTypes.db_Alpha, 40)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "UfficioImposte", "Ufficio imposte", SAPbobsCOM.BoFieldTypes.db_Alpha, 40)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "ModalitaPagamento", "Modalita pagamento", SAPbobsCOM.BoFieldTypes.db_Alpha, 40)

        ' Plafond amounts hold the initial and remaining values, the period value and two
        ' per-group values labelled gruppo 1 and gruppo 2.
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "PlafondIniziale", "Plafond iniziale", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "PlafondResiduo", "Plafond residuo", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "PlafondValAcq", "Valore plafond periodo", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "PlafondValGrp1", "Val. plafond gruppo 1", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)
        Common.DbUtil.AddUserField("@BRABENEX_LIQIVA", "PlafondValGrp2", "Val. plafond gruppo 2", SAPbobsCOM.BoFieldTypes.db_Float, SAPbobsCOM.BoFldSubTypes.st_Sum)

        ' The key is added last because it names Anno and Periodo, which must already exist.
        Common.DbUtil.AddUserKey("BRABENEX_LIQIVA", "IX_0", "Anno", "Periodo")
    End Sub

    ''' <summary>
    ''' Crea UDO per liquidazione IVA.
    ''' </summary>
    Private Shared Sub CreaLiquidazioneIvaUDO()

        ' This is a new UserObjectsMD from the company connection. It is filled in here and passed
        ' to DbUtil.AddUDO to be registered.
        Dim oUDO As SAPbobsCOM.UserObjectsMD = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD), SAPbobsCOM.UserObjectsMD)

        ' Code is the UDO identifier, in mixed case. TableName gives the upper-case table created
        ' by CreaLiquidazioneIvaUT.
        oUDO.Code = "BRABENEX_LiqIva"
        oUDO.Name = "Liquidazione IVA"
        oUDO.TableName = "BRABENEX_LIQIVA"
        oUDO.ObjectType = SAPbobsCOM.BoUDOObjType.boud_MasterData
        ' Records can be deleted but not cancelled. They can be searched through the find columns
        ' below and have logging enabled.
        oUDO.CanCancel = SAPbobsCOM.BoYesNoEnum.tNO
        oUDO.CanDelete = SAPbobsCOM.BoYesNoEnum.tYES
        oUDO.CanFind = SAPbobsCOM.BoYesNoEnum.tYES
        oUDO.CanLog = SAPbobsCOM.BoYesNoEnum.tYES

        ' A new UserObjectsMD starts with one find-column line, so the first alias is set before
        ' any Add(). After that, each Add() opens the line for the next alias, the reverse of the
        ' Add-then-alias order used on the loaded object in the 1016 upgrade.
        With oUDO.FindColumns
            .ColumnAlias = "Code"
            .Add()
            ' Only part of the table is searchable: key fields, page range, carry-overs,
            ' variations and tax totals. The per-source VAT amounts and payment fields are not
            ' find columns.
            .ColumnAlias = "U_Periodo"
            .Add()
            .ColumnAlias = "U_Anno"
            .Add()
            .ColumnAlias = "U_PaginaInizio"
            .Add()
            .ColumnAlias = "U_PaginaFine"
            .Add()
            .ColumnAlias = "U_ErroreMesePrecD"
            .Add()
            .ColumnAlias = "U_ErroreMesePrecC"
            .Add()
            .ColumnAlias = "U_NonPagatoMesePrecD"
            .Add()
            .ColumnAlias = "U_AnnoPrecC"
            .Add()
            .ColumnAlias = "U_AccontoVersatoC"
            .Add()
            .ColumnAlias = "U_VariazioniD"
            .Add()
            .ColumnAlias = "U_VariazioniC"
            .Add()
            .ColumnAlias = "U_TotImpD"
            .Add()
            .ColumnAlias = "U_TotImpC"
            .Add()
        End With

        Common.DbUtil.AddUDO(oUDO)

    End Sub

    ''' <summary>
    ''' Aggiorna UF per registri IVA.
    ''' </summary>
    Private Shared Sub AggiornaRegistriIvaUF()
        ' The Tipo field from 1016 already holds V, A and I, and gets two more codes here.
        Dim validValues As New Hashtable

        validValues.Add("S", "Autofatture/reg. retroattiva acquisti")
        validValues.Add("T", "Autofatture/reg. retroattiva vendite")

        Common.DbUtil.AddFieldValidValues("@BRABENEX_REGIVADEF", "Tipo", validValues)

        ' SoloAcqRegRetr was added in 1016, and the 1016 UDO update also registered it as a find
        ' column, so that column is taken off the UDO before the field is removed.
        Dim uDef As SAPbobsCOM.UserObjectsMD = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserObjectsMD), SAPbobsCOM.UserObjectsMD)
        Try
            If uDef.GetByKey("BRABENEX_RegIvaDef") Then
                ' The loop runs from the last index down so that a deletion does not shift the
                ' indexes still to be visited. Every line with the alias U_SoloAcqRegRetr is
                ' removed, duplicates included.
                For i As Integer = uDef.FindColumns.Count - 1 To 0 Step -1
                    uDef.FindColumns.SetCurrentLine(i)
                    If uDef.FindColumns.ColumnAlias = "U_SoloAcqRegRetr" Then uDef.FindColumns.Delete()
                Next
                ' Update runs only when the UDO was found. A nonzero result throws with the DI
                ' error code and text, and the Finally block still releases uDef.
                If uDef.Update() <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
            End If
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(uDef)
        End Try
        ' This runs whether or not the UDO exists, but not if the Update above threw.
        Common.DbUtil.RemoveUserField("@BRABENEX_REGIVADEF", "SoloAcqRegRetr")
    End Sub

    ''' <summary>
    ''' Crea UF sui codici IVA.
    ''' </summary>
    Private Shared Sub CreaCodiciIvaUF()

        Dim validValues As New Hashtable

        validValues.Add("N", "No")
        validValues.Add("Y", "Si")
        ' On the VAT group table OVTG, this adds a Y/N plafond flag that defaults to N.
        Common.DbUtil.AddUserField("OVTG", "BRABENEX_Plafond", "Plafond", SAPbobsCOM.BoFieldTypes.db_Alpha, 1, validValues, "N")

        ' A new Hashtable is needed because the previous one already holds N. Hashtable.Add throws
        ' on a duplicate key, so a group code equal to N, or two equal group codes, would stop the
        ' upgrade here.
        validValues = New Hashtable
        validValues.Add("N", "Nessuno")
        validValues.Add(Servizi.ServiziPlafond.GruppiIva(0).Codice, Servizi.ServiziPlafond.GruppiIva(0).Descrizione)
        validValues.Add(Servizi.ServiziPlafond.GruppiIva(1).Codice, Servizi.ServiziPlafond.GruppiIva(1).Descrizione)
        ' The field is sized 8 instead of 1 so it can hold a group code. N means no group and is
        ' the default.
        Common.DbUtil.AddUserField("OVTG", "BRABENEX_GrpPlafond", "Gruppo plafond", SAPbobsCOM.BoFieldTypes.db_Alpha, 8, validValues, "N")

    End Sub

    ''' <summary>
    ''' Crea UF su registro IVA progressivo.
    ''' </summary>
    Private Shared Sub CreaRegistriIvaProgressiviUF()

        ' This gives the progressive register the same numeric PeriodCategoryId field that the
        ' settlement table gets above.
        Common.DbUtil.AddUserField("@BRABENEX_REGIVAPROGR", "PeriodCategoryId", "Id categoria periodo", SAPbobsCOM.BoFieldTypes.db_Numeric, 10)

    End Sub

End Class
