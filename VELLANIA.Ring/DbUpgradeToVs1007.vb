' Sets up storage for per-user business partner visibility rules: a table of property flags per
' user, two tables of included and excluded CardCodes per user, and two support tables that list
' form types and the ids of their CardCode columns. It finally adds a permission node bound to the
' parameter form for these rules. Upgrade creates all tables before the permission node. The table
' helpers are independent of each other. A single Hashtable of "N"/"Y" choices is built in the
' property helper and shared by its flag fields, each of which defaults to "N".
Imports VELLANIA.Common
Imports PRINOFEN.Common.AppFX.Utils

Friend Class DbUpgradeToVs1007

    Public Shared Sub Upgrade()

        ' The five table helpers create separate tables, so only the permission node's position at
        ' the end follows a set order.
        CreaUtentiProprietaBpUT()       'Autorizzazioni BP per proprietà per utente
        CreaUtentiBpInclusiUT()         'Autorizzazioni BP incluse per utente
        CreaUtentiBpEsclusiUT()         'Autorizzazioni BP escluse per utente

        CreaRptFormTypesUT()            'Tabella di supporto gestione autorizzazioni elenchi
        CreaCflFormTypesUT()            'Tabella di supporto gestione autorizzazioni ricerca

        CreaAutorizzazioniSupplementari()

    End Sub

    Private Shared Sub CreaUtentiProprietaBpUT()

        '----------------------------------------------------------------
        'Autorizzazioni per proprietà per singolo utente sui Business Partners
        '----------------------------------------------------------------

        Call DbUtil.AddUserTable("BRABENEX_USRBPPROP", _
                                 "PRINOFEN: Autor. prop. Bp per utente", _
                                 SAPbobsCOM.BoUTBTableType.bott_NoObject)

        ' The user id is numeric and passes no size, unlike the other numeric fields in these
        ' steps that pass 8 or 10.
        Call DbUtil.AddUserField("@BRABENEX_USRBPPROP", _
                                 "IdUtente", _
                                 "ID utente", _
                                 SAPbobsCOM.BoFieldTypes.db_Numeric)

        ' Keys are the stored one-character values and the entries are their labels; the same
        ' table serves the two flags below and all 64 property fields.
        Dim vals As Hashtable

        vals = New Hashtable
        vals.Add("N", "No")
        vals.Add("Y", "Si")

        ' The default "N" means restrictions start switched off for every user row.
        Call DbUtil.AddUserField("@BRABENEX_USRBPPROP", _
                                 "AbilitaRestrizioni", _
                                 "Abilita restrizioni", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 1, _
                                 vals, _
                                 "N")

        ' Also defaults to "N", so partners without properties stay out unless this flag is set.
        Call DbUtil.AddUserField("@BRABENEX_USRBPPROP", _
                                 "IncludiBpNoProp", _
                                 "Includi BP senza proprietà", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 1, _
                                 vals, _
                                 "N")

        ' Adds one flag per property, named QryGroup1 to QryGroup64; for example, i = 5 gives the
        ' field "QryGroup5", labelled "Proprietà 5". Each flag is one character with values N/Y
        ' and default "N".
        For i As Integer = 1 To 64
            Call DbUtil.AddUserField("@BRABENEX_USRBPPROP", _
                                     "QryGroup" & i.ToString, _
                                     "Proprietà " & i.ToString, _
                                     SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                     1, _
                                     vals, _
                                     "N")
        Next

    End Sub

    ''' <summary>
    ''' Same layout as BRABENEX_USRBPESCL: a numeric user id and a 15-character CardCode.
    ''' </summary>
    Private Shared Sub CreaUtentiBpInclusiUT()

        '----------------------------------------------------------
        'Autorizzazioni per singolo utente alla visibilità dei Bp incl.
        '----------------------------------------------------------

        Call DbUtil.AddUserTable("BRABENEX_USRBPINCL", _
                                 "PRINOFEN: Autor. per utente Bp incl.", _
                                 SAPbobsCOM.BoUTBTableType.bott_NoObject)

        ' The numeric user id pairs with a 15-character CardCode. Each row is one included partner
        ' for one user.
        Call DbUtil.AddUserField("@BRABENEX_USRBPINCL", _
                                 "IdUtente", _
                                 "ID utente", _
                                 SAPbobsCOM.BoFieldTypes.db_Numeric)

        Call DbUtil.AddUserField("@BRABENEX_USRBPINCL", _
                                 "CardCode", _
                                 "Codice Bp", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 15)

    End Sub

    ''' <summary>
    ''' Mirrors BRABENEX_USRBPINCL field for field.
    ''' </summary>
    Private Shared Sub CreaUtentiBpEsclusiUT()

        '----------------------------------------------------------
        'Autorizzazioni per singolo utente alla visibilità dei Bp escl.
        '----------------------------------------------------------

        Call DbUtil.AddUserTable("BRABENEX_USRBPESCL", _
                                 "PRINOFEN: Autor. per utente Bp escl.", _
                                 SAPbobsCOM.BoUTBTableType.bott_NoObject)

        Call DbUtil.AddUserField("@BRABENEX_USRBPESCL", _
                                 "IdUtente", _
                                 "ID utente", _
                                 SAPbobsCOM.BoFieldTypes.db_Numeric)

        ' The excluded list keeps the same 15-character limit, so any CardCode that fits one table
        ' fits the other.
        Call DbUtil.AddUserField("@BRABENEX_USRBPESCL", _
                                 "CardCode", _
                                 "Codice Bp", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 15)

    End Sub

    ''' <summary>
    ''' Each row links a form type to the id of the column that holds the CardCode. Version 1008
    ''' adds GridItemUID to this table and inserts its first rows.
    ''' </summary>
    Private Shared Sub CreaRptFormTypesUT()

        '---------------------------------------------------------
        'Tabella specifica per individuare i tipi form da abilitare
        'a seguito delle autorizzazioni impostate per l'utente sui
        'Business Partners
        '---------------------------------------------------------

        Call DbUtil.AddUserTable("BRABENEX_RPTFRMTYPE", _
                                 "PRINOFEN: form types elenchi report", _
                                 SAPbobsCOM.BoUTBTableType.bott_NoObject)

        ' FormType and CardCodeColId are both stored as 254-character text, so numeric form types
        ' such as the later '20251' are written as strings.
        Call DbUtil.AddUserField("@BRABENEX_RPTFRMTYPE", _
                                 "FormType", _
                                 "FormType", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 254)

        Call DbUtil.AddUserField("@BRABENEX_RPTFRMTYPE", _
                                 "CardCodeColId", _
                                 "Id colonna CardCode", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 254)

    End Sub

    ''' <summary>
    ''' Same two fields as BRABENEX_RPTFRMTYPE but without GridItemUID. Its rows come from versions
    ''' 1008 and 1009.
    ''' </summary>
    Private Shared Sub CreaCflFormTypesUT()

        '---------------------------------------------------------
        'Tabella specifica per individuare i tipi form da abilitare
        'a seguito delle autorizzazioni impostate per l'utente sui
        'Business Partners (voci di ricerca)
        '---------------------------------------------------------

        Call DbUtil.AddUserTable("BRABENEX_CFLFRMTYPE", _
                                 "PRINOFEN: form types elenchi cfl", _
                                 SAPbobsCOM.BoUTBTableType.bott_NoObject)

        ' The field names match BRABENEX_RPTFRMTYPE, so the same FormType and CardCodeColId pair
        ' can be read from either table.
        Call DbUtil.AddUserField("@BRABENEX_CFLFRMTYPE", _
                                 "FormType", _
                                 "FormType", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 254)

        Call DbUtil.AddUserField("@BRABENEX_CFLFRMTYPE", _
                                 "CardCodeColId", _
                                 "Id colonna CardCode", _
                                 SAPbobsCOM.BoFieldTypes.db_Alpha, _
                                 254)

    End Sub

    ''' <summary>
    ''' Adds one permission node, bound to FORM_TYPE_PARAM_AUTORIZ_BP_UTENTE, under the node that
    ''' UID_MY_AUTOR_AMMINISTRAZIONE names.
    ''' </summary>
    Private Shared Sub CreaAutorizzazioniSupplementari()

        Dim prm As SAPbobsCOM.UserPermissionTree

        prm = CType(Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree), SAPbobsCOM.UserPermissionTree)

        Try

        With prm
            .PermissionID = UID_MY_AUTOR_PARAM_BP_UTENTE
            .Name = "Parametriz. autorizzazioni Bp per utente"
            .Options = SAPbobsCOM.BoUPTOptions.bou_FullNone
            ' The parent is given by a constant, not by rebuilding the id as version 1002 does.
            .ParentID = UID_MY_AUTOR_AMMINISTRAZIONE
            .UserPermissionForms.FormType = FORM_TYPE_PARAM_AUTORIZ_BP_UTENTE

            ' A failed Add throws with the company's last error code and description, and the
            ' object is still released in Finally.
            If .Add <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & _
                                                             " " & Company.GetLastErrorDescription)

        End With

        Finally
            ComUtils.Release(prm)
        End Try

    End Sub

End Class
