Imports VELLANIA.Ring.BO

Partial Public Class frmLiquidazioneIvaDiGruppo

    ' The UDO of the group VAT settlement, its tables and fields (005 LiquidazioneIvaDiGruppoDM); the totals are the
    ' settlement's own (LiquidazioneIvaDiGruppo.Somma*, Totale*).
    Private Const CODICE_UDO As String = LiquidazioneIvaDiGruppo.CODICE_UDO
    ''' <summary>
    ''' Both table names start with "@", the mark of user-defined tables, and they differ only by
    ''' the trailing S.
    ''' </summary>
    Private Const TABLE_NAME As String = "@BRABENEX_LIQIVAGRP"
    Private Const TABLE_NAME_SOCIETA As String = "@BRABENEX_LIQIVAGRPS"
    ''' <summary>
    ''' Each value carries the U_ prefix of user-defined fields, so these strings are the stored
    ''' column names and not display labels.
    ''' </summary>
    Private Const UDF_Anno As String = "U_Anno"
    Private Const UDF_Periodo As String = "U_Periodo"
    Private Const UDF_PaginaInizio As String = "U_PaginaInizio"
    Private Const UDF_PaginaFine As String = "U_PaginaFine"
    ''' <summary>
    ''' Stored names are often shorter than the constant names (U_PeriodoPrecC, U_TotSommaDebito),
    ''' so a search for a field must use the string value and not the constant's name.
    ''' </summary>
    Private Const UDF_PeriodoPrecCredito As String = "U_PeriodoPrecC"
    Private Const UDF_AnnoPrecCredito As String = "U_AnnoPrecC"
    Private Const UDF_SommaDebitoSocieta As String = "U_SommaDebitoSoc"
    Private Const UDF_SommaCreditoSocieta As String = "U_SommaCreditoSoc"
    Private Const UDF_TotaleSommaDebito As String = "U_TotSommaDebito"
    Private Const UDF_TotaleSommaCredito As String = "U_TotSommaCredito"
    Private Const UDF_TotaleImpostaDebito As String = "U_TotImpostaDebito"
    Private Const UDF_TotaleImpostaCredito As String = "U_TotImpostaCredito"
    Private Const UDF_ImportoPagato As String = "U_ImportoPagato"
    Private Const UDF_DataPagamento As String = "U_DataPagamento"
    Private Const UDF_MotivoPagamento As String = "U_MotivoPagamento"
    Private Const UDF_UfficioImposte As String = "U_UfficioImposte"
    Private Const UDF_ModalitaPagamento As String = "U_ModalitaPagamento"
    ''' <summary>
    ''' U_NomeDB is the same stored name that frmParametriLiquidazioneIvaDiGruppo uses for
    ''' UDF_NomeDbSocieta.
    ''' </summary>
    Private Const UDF_SOC_NomeDB As String = "U_NomeDB"
    Private Const UDF_SOC_RagioneSociale As String = "U_RagioneSociale"
    Private Const UDF_SOC_IvaDebito As String = "U_IvaDebito"
    Private Const UDF_SOC_IvaCredito As String = "U_IvaCredito"

    ' The items of the form XML (Resources/LiquidazioneIvaDiGruppo.srf) and the columns of its matrix.
    Private Const UID_txtCode As String = "txtCode"
    ''' <summary>
    ''' Every UID here fits in ten characters, and most abbreviate the constant's name, e.g.
    ''' txtSomDeSo for UID_txtSommaDebitoSocieta. Each value must match the item's UID in the .srf
    ''' exactly.
    ''' </summary>
    Private Const UID_lblInvisibili As String = "lblInvis"
    Private Const UID_lblPeriodo As String = "lblPeriodo"
    Private Const UID_cboAnno As String = "cboAnno"
    Private Const UID_cboPeriodo As String = "cboPeriodo"
    Private Const UID_lblPagine As String = "lblPagine"
    Private Const UID_txtPaginaIniziale As String = "txtPagIni"
    Private Const UID_txtPaginaFinale As String = "txtPagFin"
    Private Const UID_lblSocieta As String = "lblSocieta"
    Private Const UID_mtxSocieta As String = "mtxSocieta"
    ''' <summary>
    ''' The col* values are column UIDs inside mtxSocieta, not form items, so they are looked up
    ''' through the matrix's Columns and not through the form's Items.
    ''' </summary>
    Private Const UID_colNomeDb As String = "colNomeDb"
    Private Const UID_colRagioneSociale As String = "colRagSoc"
    Private Const UID_colIvaDebito As String = "colIvaDeb"
    Private Const UID_colIvaCredito As String = "colIvaCre"
    Private Const UID_lblDebito As String = "lblDebito"
    Private Const UID_lblCredito As String = "lblCredito"
    Private Const UID_txtSommaDebitoSocieta As String = "txtSomDeSo"
    Private Const UID_txtCreditoPeriodoPrec As String = "txtCrePePr"
    Private Const UID_txtCreditoAnnoPrec As String = "txtCreAnPr"
    Private Const UID_txtSommaCreditoSocieta As String = "txtSomCrSo"
    Private Const UID_txtTotSommaDebito As String = "txtTotSoDe"
    Private Const UID_txtTotSommaCredito As String = "txtTotSoCr"
    Private Const UID_txtTotaleImpostaDebito As String = "txtTotImDe"
    Private Const UID_txtTotaleImpostaCredito As String = "txtTotImCr"
    Private Const UID_lblInfoPagamento As String = "lblInfoPag"
    Private Const UID_txtImportoPagato As String = "txtImpPag"
    Private Const UID_txtDataPagamento As String = "txtDataPag"
    Private Const UID_txtModalitaPagamento As String = "txtModPag"
    Private Const UID_txtMotivoPagamento As String = "txtMotPag"
    Private Const UID_txtUfficioImposte As String = "txtUffImp"

    ''' <summary>
    ''' These are typed handles for the two combos and the matrix named by UID_cboAnno,
    ''' UID_cboPeriodo and UID_mtxSocieta.
    ''' </summary>
    Private cboAnno As SAPbouiCOM.ComboBox
    Private cboPeriodo As SAPbouiCOM.ComboBox
    Private mtxSocieta As SAPbouiCOM.Matrix
    ''' <summary>
    ''' A DBDataSource addresses a table's rows by column name, so the stored U_* names above apply
    ''' to it, not the item UIDs.
    ''' </summary>
    Private DbDsSocieta As SAPbouiCOM.DBDataSource
    ''' <summary>
    ''' This is the settlement object whose CODICE_UDO this form's own CODICE_UDO copies.
    ''' </summary>
    Private LiqIvaGrp As LiquidazioneIvaDiGruppo

End Class
