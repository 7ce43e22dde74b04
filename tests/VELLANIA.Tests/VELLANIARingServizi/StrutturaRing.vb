Imports SAPbobsCOM
Imports VELLANIA.Common

''' <summary>
''' A company database as the add-on's DB upgrade leaves it, for what the VAT jobs read and write: the tables, fields
''' and user-defined objects made through DbUtil as the upgrade steps make them, and the add-on recorded at version 1073.
''' The group VAT settlement's tables and objects (PaLiIvaGr, LiqIvaGrp, the amounts LiqIva transfers to the parent),
''' which no upgrade step of the code makes, have the fields the DAL and the Service Layer clients read.
''' Fields: A text, N number, F amount, D date, M memo.
''' </summary>
Friend Module StrutturaRing

    Private ReadOnly Tabelle As (Nome As String, Tipo As BoUTBTableType, Campi As String)() = {
        ("BRABENEX_ADDONS", BoUTBTableType.bott_NoObject, "Nome:A VersioneDb:N Installazione:A ChiaveLicenza:M NumeroUtenti:N ChiaveLicenzaAPI:M"),
        ("BRABENEX_RINGPARAMS", BoUTBTableType.bott_NoObject, "ValoreStringa:A ValoreIntero:N ValoreDecimale:F ValoreData:D"),
        ("BRABENEX_RINGLICUTE", BoUTBTableType.bott_NoObject, "CodUte:A"),
        ("BRABENEX_REGIVADEF", BoUTBTableType.bott_MasterData, "Report:A UltPagPrec:N Tipo:A CatRevChargeLiqIva:A TestoAggStampa:A Obsoleto:A DataAttivaz:D"),
        ("BRABENEX_REGIVASERIE", BoUTBTableType.bott_MasterDataLines, "Serie:N SelRevCharge:A"),
        ("BRABENEX_REGIVAPROGR", BoUTBTableType.bott_NoObject, "CodRegIva:A Periodo:A Anno:N PaginaInizio:N PaginaFine:N PeriodCategoryId:N"),
        ("BRABENEX_LIQIVA", BoUTBTableType.bott_MasterData, "Periodo:A Anno:N PeriodCategoryId:N PaginaInizio:N PaginaFine:N TipoData:A DataCalcoloPlafond:A " &
            "IvaVenditeD:F IvaVenditeC:F IvaVenditeDiffD:F IvaVenditeDiffC:F IvaCorrispettiviD:F IvaCorrispettiviC:F IvaAcquistiD:F IvaAcquistiC:F " &
            "IvaAcquistiDiffD:F IvaAcquistiDiffC:F IvaAutofattCeeD:F IvaAutofattCeeC:F IvaAutofattD:F IvaAutofattC:F IvaArt74D:F IvaArt74C:F " &
            "IvaRevChaD:F IvaRevChaC:F ScissionePagC:F ErroreMesePrecD:F ErroreMesePrecC:F MesePrecC:F NonPagatoMesePrecD:F AnnoPrecC:F " &
            "AccontoVersatoC:F VariazioniD:F VariazioniC:F DescVariazioni:M RimbCompD:F PercInteresseTrim:F SommaD:F SommaC:F ImpIntTrim:F " &
            "TotImpD:F TotImpC:F Avvisi:M ImportoPagato:F DataPagamento:D MotivoPagamento:A UfficioImposte:A ModalitaPagamento:A " &
            "PlafondIniziale:F PlafondResiduo:F PlafondValAcq:F PlafondValGrp1:F PlafondValGrp2:F TrasfContrD:F TrasfContrC:F"),
        ("BRABENEX_PALIIVAGR", BoUTBTableType.bott_MasterData, "TipoSoc:A CreditoPrec:F UltPagPrec:N"),
        ("BRABENEX_PALIIVAGRS", BoUTBTableType.bott_MasterDataLines, "NomeDB:A CodUtenteB1:A PasswordB1:A DataInizio:D DataFine:D"),
        ("BRABENEX_LIQIVAGRP", BoUTBTableType.bott_MasterData, "Periodo:A Anno:N PaginaInizio:N PaginaFine:N PeriodoPrecC:F AnnoPrecC:F " &
            "ImportoPagato:F DataPagamento:D MotivoPagamento:A UfficioImposte:A ModalitaPagamento:A"),
        ("BRABENEX_LIQIVAGRPS", BoUTBTableType.bott_MasterDataLines, "NomeDB:A RagioneSociale:A IvaDebito:F IvaCredito:F")}

    ''' <summary>Prepares the company the add-on is connected to (Azienda.Nuova).</summary>
    Sub Prepara()
        For Each t In Tabelle
            DbUtil.AddUserTable(t.Nome, t.Nome, t.Tipo)
            AggiungiCampi("@" & t.Nome, t.Campi)
        Next
        AggiungiCampi("OVTG", "BRABENEX_Plafond:A BRABENEX_GrpPlafond:A BRABENEX_EsclLiqIva:A")
        AggiungiUdo("BRABENEX_LiqIva", "BRABENEX_LIQIVA", Nothing)
        AggiungiUdo("BRABENEX_RegIvaDef", "BRABENEX_REGIVADEF", "BRABENEX_REGIVASERIE")
        AggiungiUdo("BRABENEX_PaLiIvaGr", "BRABENEX_PALIIVAGR", "BRABENEX_PALIIVAGRS")
        AggiungiUdo("BRABENEX_LiqIvaGrp", "BRABENEX_LIQIVAGRP", "BRABENEX_LIQIVAGRPS")
        DAL.AddonsDM.UpdateVersion("Ring", 1073)
    End Sub

    Private Sub AggiungiCampi(tabella As String, campi As String)
        For Each campo In campi.Split(" "c)
            Dim parti = campo.Split(":"c)
            Select Case parti(1)
                Case "A" : DbUtil.AddUserField(tabella, parti(0), parti(0), BoFieldTypes.db_Alpha, 254)
                Case "N" : DbUtil.AddUserField(tabella, parti(0), parti(0), BoFieldTypes.db_Numeric, 10)
                Case "F" : DbUtil.AddUserField(tabella, parti(0), parti(0), BoFieldTypes.db_Float, BoFldSubTypes.st_Sum)
                Case "D" : DbUtil.AddUserField(tabella, parti(0), parti(0), BoFieldTypes.db_Date)
                Case "M" : DbUtil.AddUserField(tabella, parti(0), parti(0), BoFieldTypes.db_Memo)
            End Select
        Next
    End Sub

    Private Sub AggiungiUdo(codice As String, tabella As String, tabellaFiglia As String)
        Dim udo As UserObjectsMD = AddOn.GetCompany().GetBusinessObject(BoObjectTypes.oUserObjectsMD)
        udo.Code = codice
        udo.Name = codice
        udo.TableName = tabella
        udo.ObjectType = BoUDOObjType.boud_MasterData
        If tabellaFiglia IsNot Nothing Then udo.ChildTables.TableName = tabellaFiglia
        DbUtil.AddUDO(udo)
    End Sub

    ''' <summary>Writes one setting the way the settings screen saves it (ParametriDM).</summary>
    Sub Parametro(codice As String, Optional stringa As String = Nothing, Optional intero As Integer? = Nothing)
        Azienda.Esegui(String.Format("INSERT INTO ""@BRABENEX_RINGPARAMS"" (""Code"", ""Name"", ""U_ValoreStringa"", ""U_ValoreIntero"") VALUES ('{0}', '{0}', {1}, {2})",
                                     codice, If(stringa Is Nothing, "NULL", "'" & stringa & "'"), If(intero.HasValue, intero.Value.ToString(), "NULL")))
    End Sub

End Module

''' <summary>
''' The documents of a period as the ERP keeps them: VAT groups, invoices and their postings, and manual journal entries,
''' each posting with its VAT line (VatLine 'Y', the VAT group, the taxable amount).
''' </summary>
Friend Module DocumentiIva

    Private _transId As Integer

    Sub GruppoIva(codice As String, categoria As String, aliquota As Decimal)
        Azienda.Esegui(String.Format("INSERT INTO OVTG (Code, Name, Rate, Category, Inactive, IsEC, AcqstnRvrs, SplitPaymt, NonDedct) " &
                                     "VALUES ('{0}', 'IVA {0}', {1}, '{2}', 'N', 'N', 'N', 'N', 0)", codice, aliquota.ToString(Globalization.CultureInfo.InvariantCulture), categoria))
    End Sub

    ''' <summary>An invoice of one line (sales or purchase) and its posting; returns its DocEntry.</summary>
    Function Fattura(tipo As BoObjectTypes, cardCode As String, serie As Integer, data As Date, imponibile As Decimal, gruppo As String, iva As Decimal) As Integer
        Dim doc As Documents = AddOn.GetCompany().GetBusinessObject(tipo)
        doc.CardCode = cardCode
        doc.CardName = "Ragione " & cardCode
        doc.NumAtCard = "RIF-" & cardCode
        doc.Series = serie
        doc.DocDate = data
        doc.TaxDate = data
        doc.DocTotal = imponibile + iva
        doc.VatSum = iva
        doc.Lines.AccountCode = "CONTO"
        doc.Lines.LineTotal = imponibile
        doc.Lines.VatGroup = gruppo
        Xunit.Assert.Equal(0, doc.Add())
        Dim docEntry = CInt(AddOn.GetCompany().GetNewObjectKey())
        Dim vendita = (tipo = BoObjectTypes.oInvoices)
        Registrazione(CInt(tipo).ToString(), docEntry, serie, data, cardCode, vendita, imponibile, gruppo, iva)
        Return docEntry
    End Function

    ''' <summary>
    ''' A posting: the partner (or a balancing account) for the total, the revenue or cost account for the taxable amount,
    ''' and the VAT line. Sales credit revenue and VAT, purchases debit them.
    ''' </summary>
    Sub Registrazione(tipo As String, creataDa As Integer, serie As Integer, data As Date, contropartita As String, vendita As Boolean,
                      imponibile As Decimal, gruppo As String, iva As Decimal)
        _transId += 1
        Dim d = data.ToString("yyyyMMdd")
        Azienda.Esegui(String.Format("INSERT INTO OJDT (TransId, Number, TransType, CreatedBy, RefDate, TaxDate, DueDate, VatDate, Series, DocSeries, " &
                                     "DeferedTax, Corisptivi, AutoVAT) VALUES ({0}, {0}, '{1}', {2}, '{3}', '{3}', '{3}', '{3}', {4}, {4}, 'N', 'N', 'Y')",
                                     _transId, tipo, creataDa, d, serie))
        Dim dare = If(vendita, "Credit", "Debit")
        Dim avere = If(vendita, "Debit", "Credit")
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Riga(1, contropartita, avere, imponibile + iva, "NULL", "N", 0, "", d)
        Riga(2, "CONTO", dare, imponibile, "NULL", "N", 0, "", d)
        Riga(3, "IVA", dare, iva, "'" & gruppo & "'", "Y", imponibile, If(vendita, "C", "D"), d)
    End Sub

    Private Sub Riga(linea As Integer, conto As String, lato As String, importo As Decimal, gruppo As String, rigaIva As String, imponibile As Decimal, dareAvere As String, data As String)
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Azienda.Esegui(String.Format("INSERT INTO JDT1 (TransId, Line_ID, Account, ShortName, {0}, VatGroup, VatLine, BaseSum, DebCred, TaxType, RefDate, TaxDate, VatDate) " &
                                     "VALUES ({1}, {2}, '{3}', '{3}', {4}, {5}, '{6}', {7}, '{8}', 0, '{9}', '{9}', '{9}')",
                                     lato, _transId, linea, conto, importo.ToString(inv), gruppo, rigaIva, imponibile.ToString(inv), dareAvere, data))
    End Sub

End Module
