Imports VELLANIA.Ring.BO

Partial Friend Class frmParametriLiquidazioneIvaDiGruppo

    ' The UDO of the group VAT settlement's settings, its tables and fields (005 ParametriLiquidazioneIvaDiGruppoDM).
    Private Const CODICE_UDO As String = ParametriLiquidazioneIvaDiGruppo.CODICE_UDO
    ''' <summary>
    ''' These follow the same pattern as the group settlement tables: two "@" user tables that
    ''' differ only by the trailing S.
    ''' </summary>
    Private Const TABLE_NAME As String = "@BRABENEX_PALIIVAGR"
    Private Const TABLE_NAME_SOCIETA As String = "@BRABENEX_PALIIVAGRS"
    ''' <summary>
    ''' U_NomeDB is also the stored name of UDF_SOC_NomeDB in frmLiquidazioneIvaDiGruppo, so
    ''' renaming one constant leaves the other unchanged.
    ''' </summary>
    Private Const UDF_NomeDbSocieta As String = "U_NomeDB"
    Private Const UDF_CodiceUtenteB1 As String = "U_CodUtenteB1"
    ''' <summary>
    ''' Stored names are shorter than the constant names, e.g. UDF_DataInizioAdesione is
    ''' U_DataInizio.
    ''' </summary>
    Private Const UDF_PasswordB1 As String = "U_PasswordB1"
    Private Const UDF_DataInizioAdesione As String = "U_DataInizio"
    Private Const UDF_DataFineAdesione As String = "U_DataFine"

    ' The items of the form XML (Resources/ParametriLiquidazioneIvaDiGruppo.srf) and the columns of its matrix.
    Private Const UID_txtCode As String = "txtCode"
    ''' <summary>
    ''' Every UID here fits in ten characters and must match the item in the .srf exactly.
    ''' </summary>
    Private Const UID_cboTipoSocieta As String = "cboTipoSoc"
    Private Const UID_txtCreditoPrecedente As String = "txtCredPre"
    Private Const UID_txtUltimaPaginaPrec As String = "txtUltPag"
    Private Const UID_lblSocietaControllate As String = "lblSocCtr"
    Private Const UID_MtxSocieta As String = "mtxSoc"
    ''' <summary>
    ''' The matrix has two name columns, NomeDbSql and NomeDbHana, and two password columns, PwdB1
    ''' and PwdB1Real, against the single stored fields U_NomeDB and U_PasswordB1.
    ''' </summary>
    Private Const UID_ColNomeDBSocietaSql As String = "NomeDbSql"
    Private Const UID_ColNomeDBSocietaHana As String = "NomeDbHana"
    Private Const UID_ColDataInizioAdesione As String = "DataIni"
    Private Const UID_ColDataFineAdesione As String = "DataFine"
    Private Const UID_ColCodiceUtenteB1 As String = "CodUteB1"
    Private Const UID_ColPasswordB1Fake As String = "PwdB1"
    Private Const UID_ColPasswordB1Reale As String = "PwdB1Real"
    Private Const UID_cmdAggiungiSocieta As String = "cmdAggSoc"
    Private Const UID_cmdRimuoviSocieta As String = "cmdRimSoc"
    Private Const UID_cmdVerificaConfigurazione As String = "cmdVerConf"

    ''' <summary>
    ''' These are typed handles for the items named by UID_txtCode, UID_cboTipoSocieta and
    ''' UID_txtUltimaPaginaPrec.
    ''' </summary>
    Private txtCode As SAPbouiCOM.EditText
    Private cboTipoSocieta As SAPbouiCOM.ComboBox
    Private txtUltimaPaginaPrec As SAPbouiCOM.EditText

End Class
